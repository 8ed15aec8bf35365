#!/usr/bin/env bash
# Starts the stand-in server (stubs/BoardStandIn.vb) on a board folder, by default stubs/sample,
# after pointing the hosts it stands in for at this machine. Usage: start.sh [folder] [entries a page]
set -eu
line="127.0.0.1 www.sweetnote.com board.sweetnote.com www.getproxy.jp"
grep -qxF "$line" /etc/hosts || echo "$line" >> /etc/hosts
here="$(cd "$(dirname "$0")" && pwd)"
folder="$(realpath "${1:-$here/sample}")"
dotnet build "$here/BoardStandIn.vbproj" -nologo -v q --disable-build-servers >&2
cd "$here/bin/Debug/net48"
exec env -u MONO_IOMAP mono BoardStandIn.exe "$folder" "${@:2}"
