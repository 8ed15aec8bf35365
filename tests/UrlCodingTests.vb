''' <summary>
''' Pins Url_Decode and Url_Encode to fixed inputs, including round trips, escaped percent signs and
''' escapes that are left undecoded.
''' </summary>
Public Class UrlCodingTests

    <Fact>
    Public Sub DecodeFollowsItsRules()
        Assert.Equal("日本語 a.png", Url_Decode(Url_Encode("日本語 a.png")))
        Assert.Equal("A~.", Url_Decode("%41%7E%2E"))
        Assert.Equal("%41", Url_Decode("%2541"))
        ' These percent runs are returned exactly as given instead of being decoded.
        Assert.Equal("%C3%A9 %D0%90 %e4%b8%ad", Url_Decode("%C3%A9 %D0%90 %e4%b8%ad"))
        Assert.Equal("中", Url_Decode("%E4%B8%AD"))
        Assert.Equal("è中é", Url_Decode(Url_Encode("è中é")))
    End Sub

    <Fact>
    Public Sub EncodeFollowsItsRules()
        Assert.Equal("%0A%41", Url_Encode(ChrW(10) & "A"))
        Assert.Equal("%E9%FF", Url_Encode("é" & ChrW(255)))
        Assert.Equal("%E4%B8%AD", Url_Encode("中"))
    End Sub
End Class
