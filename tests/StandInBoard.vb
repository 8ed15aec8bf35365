' Lays out a board folder, starts the stand-in server (stubs/start.sh) on it with two entries a
' page, and opens MainForm with FileToPath pointed at a folder of its own.
Public Class StandInBoard
    Implements IDisposable

    ''' <summary>
    ''' A random name under the temp folder keeps each run's board and output apart, and Dispose
    ''' deletes it.
    ''' </summary>
    Public ReadOnly Work As String = Path.Combine(Path.GetTempPath(), "elenmini-" & Path.GetRandomFileName())
    Public ReadOnly Form As New MainForm
    ReadOnly Server As Process

    Public Sub New()
        Directory.CreateDirectory(Work)
        ' A shell writes the board, since this process maps backslashes in file names to folders.
        Shell("mkdir -p board/ascii2d/anime board/ascii2d/photo board/leaf/game out/sweetnote/anime out/sweetnote/photo" &
              " && printf cat > board/ascii2d/anime/cat.png && printf sakura > board/ascii2d/anime/桜.png" &
              " && printf sky > board/ascii2d/photo/sky.gif && printf wide > board/ascii2d/photo/wide.jpeg" &
              " && printf key > board/leaf/game/key.png && printf tree > board/leaf/game/tree.png" &
              " && printf x > 'board/leaf/game/..\..\x.png' && mkdir 'board/leaf/..\..\up' && printf u > 'board/leaf/..\..\up/u.png'" &
              " && printf old > out/sweetnote/anime/cat.png && : > out/sweetnote/photo/sky.gif")
        Dim start As New ProcessStartInfo("bash", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/start.sh") & """ """ & Work & "/board"" 2") With {.UseShellExecute = False}
        Server = Process.Start(start)
        Do Until Server.HasExited
            Try
                Using client As New Net.Sockets.TcpClient("127.0.0.1", 80)
                End Using
                Exit Do
            Catch ex As Net.Sockets.SocketException
                Threading.Thread.Sleep(250)
            End Try
        Loop
        Form.Show()
        ' Downloads land under Work, where the constructor already placed an older cat.png and an
        ' empty sky.gif.
        FileToPath = Work & "/out/sweetnote"
    End Sub

    Public Sub Shell(command As String)
        ' The command is wrapped in double quotes, so callers quote with single quotes inside it.
        ' It runs in Work, and the call blocks until bash exits.
        Dim info As New ProcessStartInfo("bash", "-c """ & command & """") With {.UseShellExecute = False, .WorkingDirectory = Work}
        Using run As Process = Process.Start(info)
            run.WaitForExit()
        End Using
    End Sub

    ''' <summary>
    ''' Puts the page count in ComboBox2, clicks Button1 and returns the whole log, which the tests
    ''' read as soon as the click returns.
    ''' </summary>
    Public Function Download(maxPage As String) As String
        Form.ComboBox2.Text = maxPage
        Form.Button1.PerformClick()
        Return Form.TextBox1.Text
    End Function

    Public Function Saved(relativePath As String) As String
        Return File.ReadAllText(Path.Combine(Work, "out/sweetnote", relativePath))
    End Function

    ''' <summary>
    ''' The server is killed before its files go. Board and out are removed through bash because
    ''' some names contain backslashes, and only then is Work deleted.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Dispose()
        Server.Kill()
        Server.WaitForExit()
        Shell("rm -rf board out")
        Directory.Delete(Work, True)
    End Sub
End Class
