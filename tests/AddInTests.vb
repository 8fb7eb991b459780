' The add-in as Word joins it: a Word stand-in, ThisAddIn started, its ribbon's buttons pressed.
Public Class AddInTests
    Implements IDisposable
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own Word and add-in, but
    ''' Common's module fields are shared by all of them.
    ''' </summary>
    Private ReadOnly word As New Microsoft.Office.Interop.Word.Application
    Private ReadOnly addIn As New ThisAddIn(word)
    Private ReadOnly ribbon As Ribbon1

    Public Sub New()
        addIn.ThisAddIn_Startup()
        ribbon = addIn.CreateRibbonExtensibilityObject()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' CloseInfo after each test clears Ctp, Uct, the panes and all five dictionaries, as
        ' CloseButtonAndCloseBoxDisposeThePane checks, so the next test starts with no pane.
        ribbon.CloseInfo(Nothing)
    End Sub

    Private Function Content() As String
        ' The file is rewritten in HtmlDirectory on every lookup, so this reads the latest entry.
        Return File.ReadAllText(Path.Combine(HtmlDirectory, "content.html"))
    End Function

    <Fact>
    Public Sub RibbonXmlHasOnLoadAndFiveButtons()
        Dim xml As String = ribbon.GetCustomUI("Microsoft.Word.Document")
        Assert.Contains("onLoad=""Ribbon_Load""", xml)
        For Each action In {"ShowInfo", "CloseInfo", "Readme", "OpenExample", "OpenText"}
            Assert.Contains($"onAction=""{action}""", xml)
        Next
    End Sub

    <Fact>
    Public Sub ShowInfoOpensOnePaneWithTutorial()
        ribbon.ShowInfo(Nothing)
        Dim pane = Ctp
        Assert.Equal(AppName, pane.Title)
        Assert.Equal(1000, pane.Width)
        Assert.Equal(Microsoft.Office.Core.MsoCTPDockPosition.msoCTPDockPositionRight, pane.DockPosition)
        Assert.True(pane.Visible)
        Assert.EndsWith("html/tutorial.html", Uct.MyWebView.Source.AbsolutePath)
        ' ShowInfo loads the dictionaries, and the resource used here holds five entries.
        Assert.Equal(5, ZiDian.Count)

        ' A second press reuses the open pane instead of adding one.
        ribbon.ShowInfo(Nothing)
        Assert.Same(pane, Ctp)
        Assert.Single(addIn.CustomTaskPanes)
    End Sub

    <Fact>
    Public Sub SelectionShowsEntryOrApology()
        ribbon.ShowInfo(Nothing)
        word.SelectText("妈")
        Assert.EndsWith("main.html", Uct.MyWebView.Source.AbsolutePath)
        Dim html As String = Content()
        Assert.Contains("一级字", html)
        Assert.Contains("mā", html)
        Assert.Contains("意符：女", html)
        Assert.Contains("声符：马", html)
        Assert.Contains("妈 吗 码 骂", html)
        Assert.Contains("uni=5988'", File.ReadAllText(Path.Combine(HtmlDirectory, "main.html")))

        word.SelectText("字")
        ' Only isFindZi is checked, since any character found sets it.
        Assert.True(isFindZi)

        ' "A" is not a key, so the content shows the apology instead of an entry.
        word.SelectText("A")
        Assert.Contains("对不起，'A' 不在", Content())
    End Sub

    <Fact>
    Public Sub CharacterWithoutShengFuWritesNoShengFuBlock()
        ribbon.ShowInfo(Nothing)
        word.SelectText("一")
        Assert.DoesNotContain("声符", Content())
    End Sub

    <Fact>
    Public Sub VideoGivesBilibiliPlayerOrLocalVideo()
        ribbon.ShowInfo(Nothing)
        word.SelectText("人")
        Assert.Contains("bvid=BV1Ns411x7Ln&", Content())
        Assert.DoesNotContain("<video", Content())

        ' Sets Video directly and rewrites the content without a lookup to reach the local-file
        ' branch. WriteContentHtml reads Common's fields.
        Video = "人.mp4"
        WriteContentHtml()
        Assert.Contains("multimedia\人.mp4' type='video/mp4'", Content())
    End Sub

    <Fact>
    Public Sub CloseButtonAndCloseBoxDisposeThePane()
        ribbon.ShowInfo(Nothing)
        Dim webView = Uct.MyWebView
        Dim control = Uct
        ribbon.CloseInfo(Nothing)
        Assert.Null(Ctp)
        Assert.Null(Uct)
        Assert.True(webView.IsDisposed)
        Assert.True(control.IsDisposed)
        Assert.Empty(addIn.CustomTaskPanes)
        Assert.Equal(0, ZiDian.Count + YFZiDian.Count + SFZiDian.Count + BJZiDian.Count + PYZiDian.Count)

        ribbon.ShowInfo(Nothing)
        Dim pane = Ctp
        Assert.NotSame(control, Uct)
        ' Hiding the pane raises VisibleChanged, which disposes it just as the button does and
        ' clears the dictionaries too.
        pane.Visible = False
        Assert.Null(Ctp)
        Assert.Empty(addIn.CustomTaskPanes)
        Assert.Equal(0, ZiDian.Count)
    End Sub

    <Fact>
    Public Sub HelpButtonsOpenTheirDocuments()
        ribbon.Readme(Nothing)
        ribbon.OpenExample(Nothing)
        ribbon.OpenText(Nothing)
        ' Open appends each document, so the list keeps the order of the three presses.
        Assert.Equal({"对外汉字教学字典软件（CCTD）使用说明.docx", "示例课文.docx", "测试文本.docx"},
                     word.Documents.Select(Function(doc) Path.GetFileName(doc.FullName)))
    End Sub

    <Fact>
    Public Sub ShutdownEmptiesTempFolder()
        ribbon.ShowInfo(Nothing)
        word.SelectText("妈")
        Assert.NotEmpty(Directory.GetFiles(HtmlDirectory))
        ' Shutdown calls DeleteTempFile, which removes the HTML files but leaves the folder.
        addIn.ThisAddIn_Shutdown()
        Assert.Empty(Directory.GetFiles(HtmlDirectory))
    End Sub

    <Fact>
    Public Sub StrToUnicodeGivesFourDigitsPerCodeUnit()
        Assert.Equal("4E00", StrToUnicode("一"))
        ' A character outside the BMP is two UTF-16 code units, giving two groups joined by ";".
        Assert.Equal("D840;DC00", StrToUnicode("𠀀"))
    End Sub

    <Fact>
    Public Sub UnicodeToStrConvertsOnlyFourHexDigits()
        ' Only &#x with four hex digits converts. &#x5B57; becomes 字, while the five-digit
        ' &#x20000; and the decimal &#22920; stay as written.
        Assert.Equal("字&#x20000;&#22920;", UnicodeToStr("&#x5B57;&#x20000;&#22920;"))
    End Sub
End Class
