' Scrapes listing pages of two boards on one website, takes a category, name and tag for each
' entry, follows each entry's viewer page to find an image address, and saves each found file
' under the user's Pictures folder. Button1_Click drives a run: it resets the counters, calls
' DocuComp for each listing page, and each call appends entries to the shared DownFile array and
' advances DownNum1. It then walks those entries by their status flag. Ticking CheckBox1 runs
' GetterProxy, which fills ProxyList and ComboBox1 from a proxy-list page, and DocuComp then sends
' each entry request through the ComboBox1 text. Every request goes through the single WebClient
' wc.
Imports System.Net
Imports System.IO
Imports System.Text
Public Class MainForm
    ''' <summary>
    ''' Shared by every request in the form, so its Proxy setting carries from one call to the next;
    ''' DocuComp clears it before each listing request and sets it again per entry when CheckBox1 is
    ''' ticked.
    ''' </summary>
    Public wc As New WebClient
    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Save root; each file is written to FileToPath\CatalogName\DownFileName.DownFileTAG, for
        ' example "<Pictures>\sweetnote\abc\foo.jpg".
        FileToPath = Environment.GetFolderPath(Environment.SpecialFolder.MyPictures) & "\sweetnote"
        TextBox1.Text = ""
        DownNum1 = 0
        ProxyNum1 = 0
        '-----------------------------------------
        ComboBox2.Items.Clear()
        Dim i As Integer
        ' The chosen number is the last page fetched per board, so choosing 2 fetches pages 0, 1
        ' and 2 of each board.
        For i = 0 To 9
            ComboBox2.Items.Add(i)
        Next
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Any failing statement is skipped and the handler carries on; the download step finds
        ' failures by clearing Err and then reading Err.Number.
        On Error Resume Next
        ' These controls stay disabled until every entry has been handled, and they are enabled
        ' again at the end.
        Button1.Enabled = False
        CheckBox1.Enabled = False
        ComboBox1.Enabled = False
        TextBox1.Text = ""
        ' Entries of this run are written from index 0 of DownFile, over those of any earlier run.
        DownNum1 = 0
        ProxyNum1 = 0
        TextBox1.Text &= "SweetNote List" & vbCrLf
        ' The handler blocks the UI thread during network calls, so Refresh is what lets each log
        ' line and status appear as it is written.
        Refresh()
        '------------------------------------------
        DownHttp.Header1 = "ascii2d/"
        TextBox1.Text &= DownHttp.Header1 & vbCrLf
        ' Val of an empty ComboBox2 text is 0, which fetches only the board root. Later pages are
        ' named like "page3.html", and Trim removes the leading space that Str puts before
        ' positive numbers.
        For DownHttp.Page = 0 To Val(ComboBox2.Text)
            If DownHttp.Page = 0 Then
                DownHttp.Path = "http://www.sweetnote.com/board/" & DownHttp.Header1
            Else
                DownHttp.Path = "http://www.sweetnote.com/board/" & DownHttp.Header1 & "page" & Trim(Str(DownHttp.Page)) & ".html"
            End If
            DocuComp(DownHttp.Path)
        Next
        '------------------------------------------
        DownHttp.Header1 = "leaf/"
        TextBox1.Text &= DownHttp.Header1 & vbCrLf
        ' Same page loop for the second board; DownNum1 is not reset, so these entries follow the
        ' first board's in DownFile.
        For DownHttp.Page = 0 To Val(ComboBox2.Text)
            If DownHttp.Page = 0 Then
                DownHttp.Path = "http://www.sweetnote.com/board/" & DownHttp.Header1
            Else
                DownHttp.Path = "http://www.sweetnote.com/board/" & DownHttp.Header1 & "page" & Trim(Str(DownHttp.Page)) & ".html"
            End If
            DocuComp(DownHttp.Path)
        Next
        '-----------------------------------------
        Dim i As Integer
        Dim FilePath As String
        Dim FileInfos As FileInfo
        ' DownNum1 is one past the last entry filled in this run, so that slot, which may hold an
        ' earlier run's entry, is left out. The flag and empty-address test decides what is acted on.
        For i = 0 To DownNum1 - 1
            ' Flags set in this form: 2 means an address was found, 3 means the file is already on
            ' disk, 4 means the lookup or the download failed or the path was rejected.
            If DownFile(i).DownStatusFlag = 2 And (DownFile(i).DownAddress <> "") Then
                ToolStripStatusLabel1.Text = "ファイルチェック中:" & DownFile(i).DownFileName & "." & DownFile(i).DownFileTAG & vbCrLf
                TextBox1.Text &= "CheckFile:" & DownFile(i).DownFileName & "." & DownFile(i).DownFileTAG & vbCrLf
                Refresh()
                FilePath = FileToPath & "\" & DownFile(i).CatalogName & "\" & DownFile(i).DownFileName & "." & DownFile(i).DownFileTAG
                ' Both checks resolve ".." parts, so a scraped category or name that climbs out of
                ' the save root or the category folder is marked with flag 4 and skipped.
                If Not IsInsideFolder(FileToPath, FileToPath & "\" & DownFile(i).CatalogName) OrElse Not IsInsideFolder(FileToPath & "\" & DownFile(i).CatalogName, FilePath) Then
                    ToolStripStatusLabel1.Text = "アドレスエラー:" & DownFile(i).DownFileName & "." & DownFile(i).DownFileTAG & vbCrLf
                    TextBox1.Text &= "Error:" & DownFile(i).DownFileName & "." & DownFile(i).DownFileTAG & vbCrLf
                    Refresh()
                    DownFile(i).DownStatusFlag = 4
                    Continue For
                End If
                FileInfos = New FileInfo(FilePath)
                ' The category folder is created on first use.
                If Not Directory.Exists(FileToPath & "\" & DownFile(i).CatalogName) Then
                    Directory.CreateDirectory(FileToPath & "\" & DownFile(i).CatalogName)
                End If

                ' A zero-length file left by an earlier attempt is deleted so the check below
                ' downloads it again; a non-empty file is passed and gets flag 3.
                If File.Exists(FilePath) = True Then
                    If FileInfos.Length = 0 Then File.Delete(FilePath)
                End If

                If Not File.Exists(FilePath) Then
                    ToolStripStatusLabel1.Text = "ダウンロード開始:" & DownFile(i).DownFileName & "." & DownFile(i).DownFileTAG & vbCrLf
                    TextBox1.Text &= "DownloadFile:" & DownFile(i).DownFileName & "." & DownFile(i).DownFileTAG & vbCrLf
                    Refresh()
                    ' Cleared so that an error left by an earlier skipped statement does not mark
                    ' this download as failed.
                    Err.Clear()
                    wc.DownloadFile(DownFile(i).DownAddress, FilePath)
                    wc.Dispose()
                    ' A failed download is reported and marked like a failed lookup.
                    If Err.Number <> 0 Then
                        TextBox1.Text &= "Error:" & DownFile(i).DownFileName & "." & DownFile(i).DownFileTAG & vbCrLf
                        DownFile(i).DownStatusFlag = 4
                    End If
                Else
                    ToolStripStatusLabel1.Text = "既にファイルが存在しました:" & DownFile(i).DownFileName & "." & DownFile(i).DownFileTAG & vbCrLf
                    TextBox1.Text &= "PassFile:" & DownFile(i).DownFileName & "." & DownFile(i).DownFileTAG & vbCrLf
                    Refresh()
                    DownFile(i).DownStatusFlag = 3
                End If
            Else
                ' Entries whose lookup failed in DocuComp reach here with flag 4 and are only
                ' reported.
                If DownFile(i).DownStatusFlag = 4 Then
                    ToolStripStatusLabel1.Text = "アドレスエラー:" & DownFile(i).DownFileName & "." & DownFile(i).DownFileTAG & vbCrLf
                    TextBox1.Text &= "Error:" & DownFile(i).DownFileName & "." & DownFile(i).DownFileTAG & vbCrLf
                    Refresh()
                End If
            End If
        Next
        ToolStripStatusLabel1.Text = "全ての処理が完了しました。"
        TextBox1.Text &= "全ての処理が完了しました。"
        Refresh()
        Button1.Enabled = True
        CheckBox1.Enabled = True
        ComboBox1.Enabled = True
    End Sub

    'ここからsweetnote
    Sub DocuComp(httppath As String)
        'ドキュメント取得
        On Error Resume Next
        ' Parses one listing page. For each "entry-category"> marker it reads the category, the
        ' URL-decoded name and a three-character tag, then fetches that entry's viewer page and
        ' stores the image address with flag 2, or an empty address with flag 4, in
        ' DownFile(DownNum1). DownNum1 rises by one per marker.
        Dim pageDoc As String
        Dim downPage As String
        Dim substack As Integer
        Dim pagestack As Integer
        Dim DownStream1 As Stream
        Dim ReadStream1 As StreamReader
        '-------------------------
        wc.Proxy = Nothing
        DownStream1 = wc.OpenRead(httppath)
        ReadStream1 = New StreamReader(DownStream1, System.Text.Encoding.GetEncoding(51932))
        pageDoc = ReadStream1.ReadToEnd()
        ' substack is the 1-based position where the next search starts; pagestack is the last
        ' hit, and 0 means none. Starting pagestack at 1 lets the loop run.
        substack = 1
        pagestack = 1
        DownStream1.Close()
        wc.Dispose()
        ToolStripStatusLabel1.Text = "HTTP取得データの解析中 : " & DownNum1
        Refresh()
        ' An error page or nothing read sets pagestack to 0, so no entry is parsed from this page.
        If InStr(pageDoc, "File Not Found") <> 0 Or pageDoc = "" Then
            ToolStripStatusLabel1.Text = "HTTP取得エラー"
            Refresh()
            pagestack = 0
        End If
        While pagestack <> 0
            ' Each search starts past the previous entry, so each marker is read once, and the
            ' loop ends when no marker remains.
            pagestack = InStr(substack, pageDoc, "entry-category"">")
            If pagestack <> 0 Then
                ' With Header1 "leaf/" and text "entry-category"><a href="/board/leaf/abc/">",
                ' headerStart lands on "a" and headerCount is the distance to "/">, which is 3, so
                ' the category is "abc".
                Dim headerStart As Integer = InStr(pagestack, pageDoc, DownHttp.Header1) + Len(DownHttp.Header1)
                Dim headerCount As Integer = InStr(pagestack, pageDoc, "/"">") - headerStart
                DownFile(DownNum1).CatalogName = Mid(pageDoc, headerStart, headerCount)
                substack = headerStart
                TextBox1.Text &= DownFile(DownNum1).CatalogName
                '-----------------
                pagestack = InStr(substack, pageDoc, "<script type=")
                ' Adding 5 skips the five characters of "1 = '", and the value runs to the next
                ' "';".
                headerStart = InStr(pagestack, pageDoc, "1 = '") + 5
                headerCount = InStr(pagestack, pageDoc, "';") - headerStart
                Dim snName As String = Url_Decode(Mid(pageDoc, headerStart, headerCount))
                substack = headerStart
                '-----------------
                pagestack = InStr(substack, pageDoc, "snurl_")
                headerStart = InStr(pagestack, pageDoc, "2 = '") + 5
                headerCount = InStr(pagestack, pageDoc, "';") - headerStart
                substack = headerStart
                ' The three characters after "?t=" become the tag, so "?t=png" gives "png".
                headerStart = InStr(substack, pageDoc, "?t=") + 3
                Dim snTag As String = Mid(pageDoc, headerStart, 3)
                substack = headerStart
                DownFile(DownNum1).DownFileName = snName
                DownFile(DownNum1).DownFileTAG = snTag
                TextBox1.Text &= " -> " & snName & "." & snTag & vbCrLf
                '-----------------------------
                ToolStripStatusLabel1.Text = "ダウンロードパスの解析中:" & DownHttp.Header1 & snName & "?t=" & snTag
                Refresh()
                ' Entry page address built from the board, the decoded name and the tag.
                downPage = "http://board.sweetnote.com/:images/board/" & DownHttp.Header1 & snName & "?t=" & snTag
                If CheckBox1.Checked = True Then
                    ' The proxy is the ComboBox1 text, either typed or picked from the list
                    ' GetterProxy filled.
                    Dim Proxy1 As New WebProxy(ComboBox1.Text)
                    wc.Proxy = Proxy1
                End If
                ' Emptied first: a failed request leaves it unset, and it would keep the previous entry's page.
                Dim pageSubDoc As String = ""
                Dim DownStream2 As Stream = wc.OpenRead(downPage)
                Dim ReadStream2 As New StreamReader(DownStream2, System.Text.Encoding.GetEncoding(51932))
                pageSubDoc = ReadStream2.ReadToEnd()
                DownStream2.Close()
                wc.Dispose()
                ' An error page or a failed request stores an empty address and flag 4, so the
                ' download loop only reports it.
                If InStr(pageSubDoc, "HTTP 403 アクセス不可") <> 0 Or InStr(pageSubDoc, "File Not Found") <> 0 Or pageSubDoc = "" Then
                    ToolStripStatusLabel1.Text = "Page " & DownHttp.Page & ":" & DownNum1 & ": アクセス不可"
                    DownFile(DownNum1).DownAddress = ""
                    DownFile(DownNum1).DownStatusFlag = 4
                    TextBox1.Text &= " DownAddress:Error" & vbCrLf
                    Refresh()
                Else
                    ToolStripStatusLabel1.Text = DownHttp.Header1 & ": Page(" & DownHttp.Page & "/" & DownNum1 & ") アドレス取得完了"
                    ' The address is taken from the last "src=": adding 5 skips `src="`, and the
                    ' count stops two characters before the last "/>". For `src="a.jpg" />`, src=
                    ' starts at 1, so the start is 6, "/>" is at 13, and the count is 13-6-2=5,
                    ' giving "a.jpg".
                    Dim addressStart As Integer = InStrRev(pageSubDoc, "src=") + 5
                    Dim addressCount As Integer = InStrRev(pageSubDoc, "/>") - addressStart - 2
                    DownFile(DownNum1).DownAddress = Mid(pageSubDoc, addressStart, addressCount)
                    DownFile(DownNum1).DownStatusFlag = 2
                    TextBox1.Text &= " DownAddress:" & DownFile(DownNum1).DownAddress & vbCrLf
                    Refresh()
                End If
                ' Advances for every marker, whether the address was found or not.
                DownNum1 += 1
            End If
        End While
    End Sub

    ''' <summary>
    ''' Reads the proxy-list page and walks its rows by their "left;'&gt;" cell, then takes the
    ''' following "center;'&gt;" cells in order: code, response time, anonymity, two cells not kept,
    ''' type and check date. Rows fill ProxyList from ProxyNum1 and ComboBox1. The row with the
    ''' lowest time goes to ProxyFast. Errors are not caught here and reach the Try in
    ''' CheckBox1_CheckedChanged.
    ''' </summary>
    Sub GetterProxy()
        ComboBox1.Items.Clear()
        Dim dataDocument As String
        Dim substack As Integer
        Dim pagestack As Integer
        Dim DownStream1 As Stream
        Dim ReadStream1 As StreamReader
        '--------------------------
        DownStream1 = wc.OpenRead("http://www.getproxy.jp/")
        ReadStream1 = New StreamReader(DownStream1, System.Text.Encoding.GetEncoding(51932))
        dataDocument = ReadStream1.ReadToEnd()
        substack = 1
        pagestack = 1
        DownStream1.Close()
        wc.Dispose()
        ToolStripStatusLabel1.Text = "GetterProxy 一覧取得中"
        Refresh()
        '-----------------------------------------------------------
        pagestack = InStr(substack, dataDocument, "<table class=")
        While pagestack <> 0
            pagestack = InStr(substack, dataDocument, "left;'>")
            If pagestack <> 0 Then
                Dim StackNum As Integer
                Dim StackValue1 As String
                StackNum = InStr(pagestack, dataDocument, "</td>")
                ' Adding 7 skips "left;'>", and the address runs up to the following "</td>".
                ProxyList(ProxyNum1).ProxyIP = Mid(dataDocument, pagestack + 7, StackNum - pagestack - 7)
                substack = StackNum
                ' Adding 9 skips "center;'>". Moving substack to each cell's "</td>" makes the
                ' next search find the following cell.
                pagestack = InStr(substack, dataDocument, "center;'>") + 9
                StackNum = InStr(pagestack, dataDocument, "</td>")
                ProxyList(ProxyNum1).Code = Mid(dataDocument, pagestack, StackNum - pagestack)
                substack = StackNum
                pagestack = InStr(substack, dataDocument, "center;'>") + 9
                StackNum = InStr(pagestack, dataDocument, "</td>")
                StackValue1 = Mid(dataDocument, pagestack, StackNum - pagestack)
                ' A cell such as "0.52s" keeps the text before the first "s", and CSng turns it
                ' into 0.52 under the current culture.
                ProxyList(ProxyNum1).ResTime = CSng(Mid(StackValue1, 1, InStr(StackValue1, "s") - 1))
                substack = StackNum
                pagestack = InStr(substack, dataDocument, "center;'>") + 9
                StackNum = InStr(pagestack, dataDocument, "</td>")
                ProxyList(ProxyNum1).AnonyLevel = Mid(dataDocument, pagestack, StackNum - pagestack)
                substack = StackNum
                ' These two cells are stepped over only to move substack forward.
                pagestack = InStr(substack, dataDocument, "center;'>") + 9
                StackNum = InStr(pagestack, dataDocument, "</td>")
                substack = StackNum
                pagestack = InStr(substack, dataDocument, "center;'>") + 9
                StackNum = InStr(pagestack, dataDocument, "</td>")
                substack = StackNum
                pagestack = InStr(substack, dataDocument, "center;'>") + 9
                StackNum = InStr(pagestack, dataDocument, "</td>")
                ProxyList(ProxyNum1).Type = Mid(dataDocument, pagestack, StackNum - pagestack)
                substack = StackNum
                pagestack = InStr(substack, dataDocument, "center;'>") + 9
                StackNum = InStr(pagestack, dataDocument, "</td>")
                ' CDate parses under the current culture; text it cannot parse throws and ends the
                ' list fetch.
                ProxyList(ProxyNum1).CheckDate = CDate(Mid(dataDocument, pagestack, StackNum - pagestack))
                substack = StackNum
                ComboBox1.Items.Add(ProxyList(ProxyNum1).ProxyIP)
                TextBox1.Text &= ProxyList(ProxyNum1).ProxyIP & " "
                TextBox1.Text &= ProxyList(ProxyNum1).Code & " "
                TextBox1.Text &= ProxyList(ProxyNum1).ResTime & " "
                TextBox1.Text &= ProxyList(ProxyNum1).AnonyLevel & " "
                TextBox1.Text &= ProxyList(ProxyNum1).Type & " "
                TextBox1.Text &= ProxyList(ProxyNum1).CheckDate & " "
                TextBox1.Text &= vbCrLf
                Refresh()
                ProxyNum1 += 1
            End If
        End While
        Dim fastestTime As Single
        Dim fastestIndex As Integer
        Dim i As Integer
        ' Starting at 100 means only times below 100 can win. With times 1.2, 0.4 and 0.9 the
        ' index becomes 1, and with no row under 100 it stays 0.
        fastestTime = 100
        fastestIndex = 0
        For i = 0 To ProxyNum1 - 1
            If ProxyList(i).ResTime < fastestTime Then
                fastestTime = ProxyList(i).ResTime
                fastestIndex = i
            End If
        Next
        ProxyFast = fastestIndex
        TextBox1.Text &= "Fast Proxy :" & ProxyList(ProxyFast).ProxyIP & " " & ProxyList(ProxyFast).ResTime & vbCrLf
        Refresh()
    End Sub

    ''' <summary>
    ''' Both paths are made absolute with GetFullPath, which resolves "..", and the base gets
    ''' exactly one trailing separator so that "C:\p" does not match "C:\pq". A target equal to the
    ''' base counts as inside. Case is ignored, and any exception, such as from invalid path
    ''' characters, returns False. Example: base "C:\p" and target "C:\p\..\q" resolve to "C:\q",
    ''' which gives False.
    ''' </summary>
    Private Function IsInsideFolder(baseFolder As String, targetPath As String) As Boolean
        Try
            Dim baseFull As String = Path.GetFullPath(baseFolder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
            Dim targetFull As String = Path.GetFullPath(targetPath)
            If Not targetFull.EndsWith(Path.DirectorySeparatorChar) AndAlso String.Equals(targetFull & Path.DirectorySeparatorChar, baseFull, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
            Return targetFull.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
        Catch
            Return False
        End Try
    End Function

    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        ' Keeps the log scrolled to its end after every append.
        TextBox1.SelectionStart = TextBox1.Text.Length
        TextBox1.ScrollToCaret()
    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        If CheckBox1.Checked = True Then
            ' Ticking starts a fresh list at index 0 and a fresh log. Unticking only empties
            ' ComboBox1 and leaves ProxyList as it was.
            ProxyNum1 = 0
            TextBox1.Text = "Proxy List" & vbCrLf
            ' An unreachable list site or a cell that does not parse is shown, not left to end the program.
            Try
                GetterProxy()
            Catch ex As Exception
                ToolStripStatusLabel1.Text = "GetterProxy 一覧取得エラー"
            End Try
        Else
            ComboBox1.Items.Clear()
        End If
    End Sub
End Class
