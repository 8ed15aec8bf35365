Public Class ProxyTests

    <Fact>
    Public Sub ProxyListFillsAndTheChosenProxyCarriesTheEntryPages()
        Using board As New StandInBoard
            board.Form.CheckBox1.Checked = True
            Dim log As String = board.Form.TextBox1.Text
            Assert.StartsWith("Proxy List" & vbCrLf & "127.0.0.2:3128 JP 1.2 anonymous HTTP ", log)
            Assert.Contains("Fast Proxy :127.0.0.1:8080 0.31", log)
            Assert.Equal(New Object() {"127.0.0.2:3128", "127.0.0.1:8080", "127.0.0.3:8000"}, board.Form.ComboBox1.Items.Cast(Of Object)())
            board.Form.CheckBox1.Checked = False
            Assert.Empty(board.Form.ComboBox1.Items)

            board.Form.CheckBox1.Checked = True
            board.Form.ComboBox1.Text = "127.0.0.1:8080"
            Assert.Contains("DownloadFile:tree.png", board.Download("1"))
            Assert.Equal("tree", board.Saved("game/tree.png"))

            ' Nothing listens on this listed address, so no entry page can be read.
            FileToPath = board.Work & "/unsaved/sweetnote"
            ' FileToPath now points at a folder that was never created, so if it is still missing
            ' afterwards, nothing was written.
            board.Form.ComboBox1.Text = "127.0.0.2:3128"
            log = board.Download("1")
            Assert.Contains("Error:桜.png", log)
            Assert.Contains("Error:tree.png", log)
            Assert.DoesNotContain("DownloadFile:", log)
            Assert.False(Directory.Exists(board.Work & "/unsaved"))
        End Using

        ' With the stand-in stopped, the list site cannot be reached.
        Using form As New MainForm
            form.Show()
            form.CheckBox1.Checked = True
            Assert.Equal("GetterProxy 一覧取得エラー", form.ToolStripStatusLabel1.Text)
        End Using
    End Sub
End Class
