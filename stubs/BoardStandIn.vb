' Stand-in server for the three hosts the program reads, which cannot be reached from here:
' www.sweetnote.com (the board's list pages), board.sweetnote.com (entry pages and files) and
' www.getproxy.jp (the proxy table). It serves a board from a folder of files laid out as
' <folder>/<section>/<category>/<name>.<ext>, renders the proxy table from proxies.txt, and on a
' second port answers as an HTTP proxy for the same hosts. Each request it answers is logged.
' Started by stubs/start.sh, which points the three host names at this machine.
Module BoardStandIn
    Const BoardPort As Integer = 80
    Const ProxyPort As Integer = 8080
    ReadOnly EucJp As Encoding = Encoding.GetEncoding(51932)
    ReadOnly NotFoundPage As String = "<html><body><h1>File Not Found</h1></body></html>"

    Class Entry
        Public Section, Category, Name, Ext, DiskPath As String
    End Class

    ReadOnly Sections As New Dictionary(Of String, List(Of Entry))
    ReadOnly EntryPages As New Dictionary(Of String, Entry) ' entry page path and query -> entry
    ReadOnly FileAddresses As New Dictionary(Of String, Entry) ' file path -> entry
    Dim EntriesPerPage As Integer

    Sub Main(args As String())
        Dim folder As String = If(args.Length > 0, args(0), "sample")
        EntriesPerPage = If(args.Length > 1, CInt(args(1)), 2)
        For Each sectionFolder In Directory.GetDirectories(folder)
            Dim section As String = Path.GetFileName(sectionFolder)
            Dim entries As New List(Of Entry)
            For Each categoryFolder In Directory.GetDirectories(sectionFolder)
                For Each diskPath In Directory.GetFiles(categoryFolder)
                    Dim fileName As String = Path.GetFileName(diskPath)
                    Dim dot As Integer = fileName.LastIndexOf("."c)
                    If dot > 0 Then
                        entries.Add(New Entry With {.Section = section, .Category = Path.GetFileName(categoryFolder), .Name = fileName.Substring(0, dot),
                                                    .Ext = fileName.Substring(dot + 1), .DiskPath = diskPath})
                    End If
                Next
            Next
            entries.Sort(Function(a, b) String.CompareOrdinal(a.Category & "/" & a.Name, b.Category & "/" & b.Name))
            Sections(section) = entries
            For Each item In entries
                ' Keyed as the program's request arrives, after Uri has escaped and normalized it.
                EntryPages(New Uri(EntryPageAddress(item)).PathAndQuery) = item
                FileAddresses(New Uri(FileAddress(item)).PathAndQuery) = item
            Next
        Next
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://*:" & BoardPort & "/")
        listener.Prefixes.Add("http://*:" & ProxyPort & "/")
        listener.Start()
        Console.WriteLine("Board stand-in on port " & BoardPort & ", proxy on port " & ProxyPort & ", serving " & Path.GetFullPath(folder))
        Do
            Answer(listener.GetContext())
        Loop
    End Sub

    Function EntryPageAddress(item As Entry) As String
        Return "http://board.sweetnote.com/:images/board/" & item.Section & "/" & item.Name & "?t=" & item.Ext
    End Function

    Function FileAddress(item As Entry) As String
        Return "http://board.sweetnote.com/files/" & Uri.EscapeDataString(item.Section) & "/" &
            Uri.EscapeDataString(item.Category) & "/" & Uri.EscapeDataString(item.Name & "." & item.Ext)
    End Function

    ' Every UTF-8 byte as %XX, as Url_Encode writes characters up to U+007F and above U+00FF.
    Function Escape(text As String) As String
        Dim result As New StringBuilder
        For Each b In Encoding.UTF8.GetBytes(text)
            result.Append("%" & b.ToString("X2"))
        Next
        Return result.ToString()
    End Function

    Sub Answer(context As HttpListenerContext)
        Dim request As HttpListenerRequest = context.Request
        Dim address As String = request.Url.PathAndQuery
        Dim proxied As Boolean = request.RawUrl.StartsWith("http://")
        Dim page As String = NotFoundPage
        Dim body As Byte() = Nothing
        Dim item As Entry = Nothing
        If request.Url.Host = "www.getproxy.jp" Then
            page = ProxyTable()
        ElseIf address.StartsWith("/board/") Then
            page = ListPage(address.Substring(7))
        ElseIf EntryPages.TryGetValue(address, item) Then
            page = "<html><body><p>" & item.Name & "</p><img src=""" & FileAddress(item) & """ /></body></html>"
        ElseIf FileAddresses.TryGetValue(address, item) Then
            body = File.ReadAllBytes(item.DiskPath)
        End If
        If body Is Nothing Then
            body = EucJp.GetBytes(page)
            context.Response.ContentType = "text/html; charset=EUC-JP"
            If page = NotFoundPage Then context.Response.StatusCode = 404
        End If
        context.Response.ContentLength64 = body.Length
        context.Response.OutputStream.Write(body, 0, body.Length)
        context.Response.Close()
        Console.WriteLine(request.HttpMethod & " " & If(proxied, request.RawUrl & " (proxied)", request.Url.ToString()) &
            If(page = NotFoundPage AndAlso item Is Nothing, " -> File Not Found", " -> " & body.Length & " bytes"))
    End Sub

    ' "<section>/" is page 0 and "<section>/page<N>.html" page N; a page past the last is not found.
    Function ListPage(request As String) As String
        Dim slash As Integer = request.IndexOf("/"c)
        Dim entries As List(Of Entry) = Nothing
        If slash < 0 OrElse Not Sections.TryGetValue(request.Substring(0, slash), entries) Then Return NotFoundPage
        Dim section As String = request.Substring(0, slash)
        Dim rest As String = request.Substring(slash + 1)
        Dim pageNumber As Integer = 0
        If rest <> "" AndAlso Not (rest.StartsWith("page") AndAlso rest.EndsWith(".html") AndAlso
                                   Integer.TryParse(rest.Substring(4, rest.Length - 9), pageNumber)) Then Return NotFoundPage
        If pageNumber < 0 OrElse (pageNumber > 0 AndAlso pageNumber * EntriesPerPage >= entries.Count) Then Return NotFoundPage
        Dim html As New StringBuilder("<html><head><meta charset=""EUC-JP""></head><body>" & vbLf)
        For Each item In entries.Skip(pageNumber * EntriesPerPage).Take(EntriesPerPage)
            html.Append("<div class=""entry""><span class=""entry-category""><a href=""http://www.sweetnote.com/board/" &
                        section & "/" & item.Category & "/"">" & item.Category & "</a></span>" & vbLf)
            html.Append("<script type=""text/javascript"">var snname1 = '" & Escape(item.Name) & "';" & vbLf)
            html.Append("var snurl_2 = 'http://board.sweetnote.com/:images/board/" & section & "/" & Escape(item.Name) &
                        "?t=" & item.Ext & "';</script></div>" & vbLf)
        Next
        Return html.Append("</body></html>").ToString()
    End Function

    ' One row a line of proxies.txt: address, country, response time, anonymity, two more columns,
    ' type and check date, separated by commas.
    Function ProxyTable() As String
        Dim html As New StringBuilder("<html><body><table class=""proxies"">" & vbLf)
        For Each line In File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "proxies.txt"))
            Dim cells As String() = line.Split(","c)
            If cells.Length = 8 Then
                html.Append("<tr><td style='text-align:left;'>" & cells(0) & "</td>")
                For i As Integer = 1 To 7
                    html.Append("<td style='text-align:center;'>" & cells(i) & "</td>")
                Next
                html.Append("</tr>" & vbLf)
            End If
        Next
        Return html.Append("</table></body></html>").ToString()
    End Function
End Module
