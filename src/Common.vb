Imports Microsoft.Office.Tools

Public Module Common
    ''' <summary>
    ''' The tests expect this as the pane's title.
    ''' </summary>
    Public Const AppName As String = "对外汉字教学字典"
    ''' <summary>
    ''' Ctp and Uct are Nothing while no pane is open, and the selection handler and the example
    ''' test Ctp for that.
    ''' </summary>
    Public Ctp As CustomTaskPane
    Public Uct As uctInfo
    Public DataDir As String
    Public HtmlDirectory As String
    Public HtmlFileName As String

    ' Each dictionary maps the first field of a line to the rest of it.
    Public ReadOnly ZiDian As New Dictionary(Of String, String)
    Public ReadOnly YFZiDian As New Dictionary(Of String, String)
    Public ReadOnly SFZiDian As New Dictionary(Of String, String)
    Public ReadOnly BJZiDian As New Dictionary(Of String, String)
    Public ReadOnly PYZiDian As New Dictionary(Of String, String)

    ''' <summary>
    ''' FindZi sets these. A failed lookup returns before touching them, so they keep the previous
    ''' entry's values.
    ''' </summary>
    Public Zi, ZiFu As String
    Public isFindZi As Boolean
    Public DengJi, FanTiZi, ZaoZiFa, BenYi, BeiZhu, PinYin, YiFu, ShengFu, BuJian, Picture, Video As String
    Public SamePYZi, SameYFZi, SameSFZi, SameBJZi As String
    Public words1, words2, words3, words4, words5, words6, words79 As String

    ''' <summary>
    ''' Only the five listed names are accepted. It returns False for any other name or when the
    ''' resource text is Nothing, and a key seen again overwrites the earlier value.
    ''' </summary>
    Public Function ReadTxtFromResources(name As String) As Boolean
        Dim dic As Dictionary(Of String, String)
        Select Case name
            Case "cctddic.txt" : dic = ZiDian
            Case "yfdic.txt" : dic = YFZiDian
            Case "sfdic.txt" : dic = SFZiDian
            Case "bjdic.txt" : dic = BJZiDian
            Case "pydic.txt" : dic = PYZiDian
            Case Else : Return False
        End Select
        Dim text As String = Ribbon1.GetResourceText(name)
        If text Is Nothing Then Return False
        ' CR and LF split separately, so a CRLF ending leaves an empty line, which has no tab and
        ' is skipped. UnicodeToStr runs first, and the tests show it converts only four-digit &#x
        ' references.
        For Each line As String In UnicodeToStr(text).Split(New Char() {vbCr, vbLf})
            ' A limit of 2 keeps the value's own tabs. For example, "妈<tab>a<tab>b" stores key 妈
            ' with value "a<tab>b".
            Dim parts As String() = line.Split(New Char() {vbTab}, 2)
            If parts.Length = 2 Then dic(parts(0)) = parts(1)
        Next
        Return True
    End Function

    ' Fills the entry's fields from cctddic.txt and the characters that share its 拼音, 意符,
    ' 声符 and 部件 from the other four dictionaries.
    Public Sub FindZi(text As String)
        ZiFu = text
        Zi = text
        isFindZi = ZiDian.ContainsKey(text)
        If Not isFindZi Then Return
        ' The value needs at least 18 tab-separated fields. With fewer, the first missing index
        ' throws IndexOutOfRangeException.
        Dim f As String() = ZiDian(text).Split(vbTab)
        DengJi = f(0) : FanTiZi = f(1) : ZaoZiFa = f(2) : BenYi = f(3) : BeiZhu = f(4) : PinYin = f(5)
        YiFu = f(6) : ShengFu = f(7) : BuJian = f(8) : Picture = f(9) : Video = f(10)
        words1 = f(11) : words2 = f(12) : words3 = f(13) : words4 = f(14) : words5 = f(15) : words6 = f(16) : words79 = f(17)
        ' TryGetValue sets its output to Nothing when the key is absent, so these four never keep
        ' an earlier entry's list.
        PYZiDian.TryGetValue(PinYin, SamePYZi)
        YFZiDian.TryGetValue(YiFu, SameYFZi)
        SFZiDian.TryGetValue(ShengFu, SameSFZi)
        BJZiDian.TryGetValue(BuJian, SameBJZi)
    End Sub
End Module
