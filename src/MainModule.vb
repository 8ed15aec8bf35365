Module MainModule
    Public Structure DownFileStatus '保存下载任务
        Dim CatalogName As String '目录名称
        Dim DownAddress As String '下载地址
        Dim DownFileName As String '下载保存完整路径
        Dim DownFileTAG As String '用于标示的标识符
        Dim DownFilSize As String '下载文件大小
        Dim DownFilSize2 As String '下载总大小
        Dim DownStatusFlag As Integer '下载当前状态标识符 0=下载完成，1=等待，2=暂停，3=失败，4=排队，5=正在下载，6=正在创建连接，7=正在接收数据，8=正在判断文件大小，9=正在开始，10=正在连接，11=完成连接
    End Structure

    Public Structure DownHttpStatus 'HTTP search 状态
        Dim Path As String '搜索字符串
        Dim Header1 As String '保存第一条头文件，用于多线程
        Dim Header2 As String '保存第二条头文件，用于分割下载
        Dim Page As Integer '当前搜索页
        Dim HeaderNum As Integer '发送头类型 0=HTTP1.0，1=HTTP1.1
    End Structure

    Public Structure ProxyStatus
        Dim ProxyIP As String
        Dim Code As String
        Dim ResTime As Single
        Dim AnonyLevel As String
        Dim Type As String
        Dim CheckDate As Date
    End Structure

    Public DownFile(32767) As DownFileStatus '下载任务集合
    Public DFG(255) As Integer '用于标识组
    Public DownNum1 As Integer '0=第一线程，1=第二线程
    Public DownNum2 As Integer '下载
    Public ProxyList(256) As ProxyStatus '代理数据
    Public ProxyNum1 As Integer '检查线程
    Public ProxyFast As Integer '代理服务器更新类型，0=速度、1=最新
    Public FileToPath As String '迁移目录
    Public DownHttp As DownHttpStatus '协议下载
    Public HNum1 As Integer
    Public HNum2 As Integer
    Public MainStatus As Integer '0=form1，1=form2，2=form3a,3=form3b，4=form4，5=form5
    ''' <summary>
    ''' Only single bytes "%0" to "%7" and "%E" sequences are decoded, "%E" as three bytes when two
    ''' "%8" to "%B" bytes follow and else as one; "%C", "%D", lowercase "%e" and any other
    ''' sequence stay as they are.
    ''' </summary>
    Function Url_Decode(ByVal UrlString As String) As String
        Dim hexDigit As String, searchStart As Integer, utf8Value As Double, charCode As Double
        Dim percentAt As Integer
        Dim StrA As String
        StrA = UrlString
        For searchStart = 1 To Len(StrA)
            percentAt = InStr(searchStart, StrA, "%")
            If percentAt <> 0 Then
                hexDigit = Mid(StrA, percentAt + 1, 1)
                Select Case hexDigit
                Case "0" To "7"
                    charCode = Val("&H" & Mid(StrA, percentAt + 1, 2))
                    StrA = Left(StrA, percentAt - 1) _
                        & ChrW(charCode) & Mid(StrA, percentAt + 3, Len(StrA))
                    ' The next search starts just past the new character, so a decoded "%" cannot
                    ' start another sequence.
                    searchStart = percentAt
                Case "C", "D"
                    charCode = 0
                Case "E"
                    If Not Mid(StrA, percentAt + 3, 6) Like "%[89AB]?%[89AB]?" Then
                        ' Without two continuation bytes after it, this is the one byte that
                        ' Url_Encode writes for U+00E0 to U+00EF.
                        charCode = Val("&H" & Mid(StrA, percentAt + 1, 2))
                        StrA = Left(StrA, percentAt - 1) & ChrW(charCode) & Mid(StrA, percentAt + 3, Len(StrA))
                        searchStart = percentAt
                        Continue For
                    End If
                    ' The "%" signs at percentAt+3 and percentAt+6 are skipped.
                    utf8Value = Val("&H" & Mid(StrA, percentAt + 1, 2) _
                        & Mid(StrA, percentAt + 4, 2) & Mid(StrA, percentAt + 7, 2))
                    ' This reverses Url_Encode: &HE4B8AD gives &H4000 + &HE00 + &H2D = U+4E2D.
                    charCode = (utf8Value And 983040) / 16 _
                         + (utf8Value And 16128) / 4 _
                         + (utf8Value And 63)
                    StrA = Left(StrA, percentAt - 1) & ChrW(charCode) _
                        & Mid(StrA, percentAt + 9, Len(StrA))
                    searchStart = percentAt
                Case Else
                    charCode = 0
                End Select
            End If
        Next searchStart
        url_decode = StrA
    End Function
    ''' <summary>
    ''' Characters up to 255 become one %XX byte each, not UTF-8; wider characters become three
    ''' UTF-8 bytes.
    ''' </summary>
    Function Url_Encode(ByVal UrlString As String) As String
        
        Dim i As Integer, dblAsc As Double
        Dim strTemp As String = "", strSix As String, dblSix As Double
        For i = 1 To Len(UrlString)
            dblAsc = AscW(Mid(UrlString, i, 1))
            Select Case dblAsc
                Case 0 To 255
                    ' The "0" pad keeps values below 16 at two digits, so 10 gives "%0A".
                    strTemp = strTemp & "%" & Right("0" & Trim(Hex(dblAsc)), 2)
                Case Is > 255
                    ' 14712960 is &HE08080, the fixed bits of a three-byte UTF-8 sequence; U+4E2D
                    ' gives &HE4B8AD, written "%E4%B8%AD".
                    dblSix = (dblAsc And 61440) * 16 + _
                             (dblAsc And 4032) * 4 + _
                             (dblAsc And 63) + 14712960
                    strSix = Right("000000" & Trim(Hex(dblSix)), 6)
                    strTemp = strTemp & "%" & Mid(strSix, 1, 2) & _
                              "%" & Mid(strSix, 3, 2) & _
                              "%" & Mid(strSix, 5, 2)
                Case Else
            End Select
        Next
        Url_Encode = strTemp
    End Function

End Module
