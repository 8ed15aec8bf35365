Public Class DownloadRunTests

    <Fact>
    Public Sub DownloadSavesEachEntryOfBothSections()
        Using board As New StandInBoard
            Dim log As String = board.Download("1")

            Assert.Contains("ascii2d/" & vbCrLf & "anime -> cat.png", log)
            Assert.Contains("leaf/" & vbCrLf & "..\..\up -> u.png", log)
            Assert.Contains("anime -> 桜.png" & vbCrLf & " DownAddress:http://board.sweetnote.com/files/ascii2d/anime/%E6%A1%9C.png", log)
            Assert.Contains("DownloadFile:桜.png", log)
            Assert.Equal("sakura", board.Saved("anime/桜.png"))
            ' Page 1 of each section is read.
            Assert.Equal("tree", board.Saved("game/tree.png"))
            Assert.Contains("PassFile:cat.png", log)
            Assert.Equal("old", board.Saved("anime/cat.png"))
            ' A zero-length file is fetched again.
            Assert.Contains("DownloadFile:sky.gif", log)
            Assert.Equal("sky", board.Saved("photo/sky.gif"))
            ' The tag is three letters, so "wide.jpeg" is asked for as "?t=jpe", which the board answers with 404 just after sky.gif.
            Assert.Contains("Error:wide.jpe", log)
            Assert.False(File.Exists(Path.Combine(board.Work, "out/sweetnote/photo/wide.jpe")))
            Assert.Contains("Error:..\..\x.png", log)
            Assert.False(File.Exists(Path.Combine(board.Work, "out/x.png")))
            Assert.Contains("Error:u.png", log)
            Assert.False(Directory.Exists(Path.Combine(board.Work, "up")))
            Assert.True(board.Form.Button1.Enabled)

            Assert.Contains("PassFile:桜.png", board.Download("1"))
        End Using
    End Sub
End Class
