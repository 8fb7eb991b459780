Imports System.IO
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Word
Imports Microsoft.Office.Tools

Public Class ThisAddIn
    Public WithEvents Application As Microsoft.Office.Interop.Word.Application
    Public ReadOnly CustomTaskPanes As New CustomTaskPaneCollection
    Private ReadOnly Ribbon As New Ribbon1

    Public Sub New(application As Microsoft.Office.Interop.Word.Application)
        Me.Application = application
        Globals.ThisAddIn = Me
    End Sub

    ' The add-in's own folder: CodeBase, since Location names the shadow copy when there is one.
    Public Sub ThisAddIn_Startup()
        DataDir = Path.GetDirectoryName(New Uri(GetType(ThisAddIn).Assembly.CodeBase).LocalPath) & Path.DirectorySeparatorChar
    End Sub

    Public Sub ThisAddIn_Shutdown()
        Ribbon.DeleteTempFile()
    End Sub

    Public Function CreateRibbonExtensibilityObject() As IRibbonExtensibility
        Return Ribbon
    End Function

    ' While the pane is open, the selected text is looked up and the pane shows its entry.
    Private Sub Application_WindowSelectionChange(Sel As Selection) Handles Application.WindowSelectionChange
        If Ctp IsNot Nothing AndAlso Len(Sel.Text) > 0 Then
            FindZi(Sel.Text)
            WriteMainHtml()
            Uct.MyWebView.Source = New Uri($"{HtmlDirectory}\main.html")
        End If
    End Sub
End Class

Friend NotInheritable Class Globals
    Friend Shared ThisAddIn As ThisAddIn
End Class
