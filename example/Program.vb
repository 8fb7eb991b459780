' Plays Word's part: loads the add-in, asks for its ribbon, then for each argument presses a
' ribbon button (its onAction name), hides the pane as its close box does (close-pane), or
' selects the text in the document; at the end Word shuts the add-in down.
Module Program
    Sub Main(args As String())
        ' Sends the add-in's Trace messages to the console so they appear between the lines this
        ' loop prints.
        Trace.Listeners.Add(New ConsoleTraceListener())
        Dim word As New Microsoft.Office.Interop.Word.Application
        Dim addIn As New ThisAddIn(word)
        addIn.ThisAddIn_Startup()
        ' Declared As Object so that GetCustomUI, Ribbon_Load and the handlers named by the
        ' arguments are reached by late binding.
        Dim ribbon As Object = addIn.CreateRibbonExtensibilityObject()
        Dim xml As String = ribbon.GetCustomUI("Microsoft.Word.Document")
        ' Passes Nothing as the ribbon UI, in the order Word uses: the XML first, then its onLoad
        ' callback.
        ribbon.Ribbon_Load(Nothing)
        Console.WriteLine($"ribbon: {xml.Length} characters of XML")

        For Each arg As String In args
            Console.WriteLine($"> {arg}")
            ' An argument counts as a button only if the XML holds exactly onAction="name", and
            ' Contains is case-sensitive, so "ShowInfo" matches and "showinfo" falls through to a
            ' text selection.
            If xml.Contains($"onAction=""{arg}""") Then
                ' The single Nothing takes the place of the IRibbonControl that Word passes to
                ' each handler.
                CallByName(ribbon, arg, CallType.Method, New Object() {Nothing})
            ElseIf arg = "close-pane" Then
                ' Setting Visible raises VisibleChanged, the same path the pane's close box takes.
                Ctp.Visible = False
            Else
                ' Raises WindowSelectionChange, and the add-in looks the text up only while a pane
                ' is open.
                word.SelectText(arg)
            End If

            If Ctp Is Nothing Then
                Console.WriteLine($"pane: closed, {addIn.CustomTaskPanes.Count} panes, {ZiDian.Count} characters loaded")
            Else
                Console.WriteLine($"pane: '{Ctp.Title}', width {Ctp.Width} of {word.ActiveWindow.Width}, {Ctp.DockPosition}, visible {Ctp.Visible}, {ZiDian.Count} characters loaded")
                Console.WriteLine($"WebView: {Uct.MyWebView.Source.LocalPath}")
            End If
            If Uct IsNot Nothing AndAlso Uct.MyWebView.Source.LocalPath.EndsWith("main.html") Then
                Console.WriteLine(Array.Find(File.ReadAllLines(Path.Combine(HtmlDirectory, "main.html")), Function(line) line.Contains("uni=")))
                Dim content As String = File.ReadAllText(Path.Combine(HtmlDirectory, "content.html"))
                ' Keeps the part from <body> on and turns each tag and whitespace run into one
                ' space, so the entry prints on a single line.
                content = Text.RegularExpressions.Regex.Replace(content.Substring(content.IndexOf("<body>")), "<[^>]*>|\s+", " ")
                Console.WriteLine($"content.html: {Net.WebUtility.HtmlDecode(content).Trim()}")
            End If
            For Each doc In word.Documents
                Console.WriteLine($"open document: {doc.FullName}")
            Next
        Next

        addIn.ThisAddIn_Shutdown()
        If HtmlDirectory IsNot Nothing Then
            Console.WriteLine($"temp folder {HtmlDirectory}: {Directory.GetFiles(HtmlDirectory).Length} files")
        End If
    End Sub
End Module
