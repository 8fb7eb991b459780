' Supplies the Word ribbon's markup and button callbacks for a dictionary task pane. GetCustomUI
' returns ribbon XML stored as an embedded resource, found by GetResourceText. ShowInfo loads five
' dictionary text resources and opens one docked pane whose web view shows a tutorial page.
' CloseInfo releases that pane and empties the five shared dictionaries. Hiding the pane also
' leads to CloseInfo through the VisibleChanged handler. The remaining buttons open bundled Word
' documents from DataDir.
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core

<ComVisible(True)>
Public Class Ribbon1
    Implements IRibbonExtensibility
    ''' <summary>
    ''' Holds the ribbon handed over by Ribbon_Load; nothing else in this class reads it.
    ''' </summary>
    Private ribbon As IRibbonUI

    Public Function GetCustomUI(ByVal ribbonID As String) As String Implements IRibbonExtensibility.GetCustomUI
        Return GetResourceText("CCTD.Ribbon1.xml")
    End Function

    Public Sub ShowInfo(control As IRibbonControl)
        ' All five loads run before the check below, but only this first result decides whether
        ' the pane opens.
        Dim OK As Boolean = ReadTxtFromResources("cctddic.txt")
        Dim YF As Boolean = ReadTxtFromResources("yfdic.txt")
        Dim SF As Boolean = ReadTxtFromResources("sfdic.txt")
        Dim BJ As Boolean = ReadTxtFromResources("bjdic.txt")
        Dim PY As Boolean = ReadTxtFromResources("pydic.txt")

        ' Ctp Is Nothing keeps a second click from adding another pane while one exists.
        If OK And Ctp Is Nothing Then
            Uct = New uctInfo
            Ctp = Globals.ThisAddIn.CustomTaskPanes.Add(Uct, AppName)
            With Ctp
                ' The pane takes the active window's width divided by 1.2, so a 1200-point window
                ' gives 1000.
                .Width = CInt(Globals.ThisAddIn.Application.ActiveWindow.Width / 1.2)
                .DockPosition = MsoCTPDockPosition.msoCTPDockPositionRight
                .Visible = True
            End With
            ' Closing the pane hides it and raises VisibleChanged, which routes to CloseInfo so
            ' the pane is disposed and Ctp reset rather than left hidden.
            AddHandler Ctp.VisibleChanged, AddressOf CustomTaskPane_VisibleChanged
            Uct.MyWebView.Source = New Uri($"{DataDir}\html\tutorial.html")
            Trace.WriteLine($"{Date.Now}打开字典窗口")
        End If
    End Sub

    Public Sub CloseInfo(control As IRibbonControl)
        ' The web view is disposed before its host control and the pane. Ctp and Uct are then set
        ' to Nothing so the next ShowInfo builds a new pane.
        If Not Ctp Is Nothing Then
            Uct.MyWebView.Dispose()
            Uct.Dispose()
            Uct = Nothing
            Ctp.Dispose()
            Ctp = Nothing
        End If

        ' The dictionaries are emptied even when no pane was open.
        If ZiDian.Count > 0 Then
            ZiDian.Clear()
        End If
        If YFZiDian.Count > 0 Then
            YFZiDian.Clear()
        End If
        If SFZiDian.Count > 0 Then
            SFZiDian.Clear()
        End If
        If BJZiDian.Count > 0 Then
            BJZiDian.Clear()
        End If
        If PYZiDian.Count > 0 Then
            PYZiDian.Clear()
        End If
        Trace.WriteLine($"{Date.Now}关闭查询窗口")
    End Sub

    ''' <summary>
    ''' Deletes only the files directly inside HtmlDirectory and leaves subfolders alone. The first
    ''' failing file ends the loop. The completion message is written even after a failure.
    ''' </summary>
    Public Sub DeleteTempFile()
        Dim folderPath As String = HtmlDirectory
        Try
            If Directory.Exists(folderPath) Then
                Dim files As String() = Directory.GetFiles(folderPath)
                For Each filePath As String In files
                    File.Delete(filePath)
                Next
            End If
        Catch ex As Exception
            Trace.WriteLine("无法删除临时文件html/temp")
        End Try
        Trace.WriteLine(Date.Now & "删除temp临时文件")
    End Sub

    Public Sub Readme(control As IRibbonControl)
        Dim objWord As Microsoft.Office.Interop.Word.Application = Globals.ThisAddIn.Application
        Dim objWordDoc As Microsoft.Office.Interop.Word.Document
        ' DataDir is joined with no separator here, so it must end in a path separator.
        Dim filepath As String = DataDir & "对外汉字教学字典软件（CCTD）使用说明.docx"

        ' The document stays open in Word. Only the local references are dropped afterward.
        objWordDoc = objWord.Documents.Open(filepath)
        objWordDoc = Nothing
        objWord = Nothing
    End Sub

    Public Sub OpenExample(control As IRibbonControl)
        Dim objWord As Microsoft.Office.Interop.Word.Application = Globals.ThisAddIn.Application
        Dim objWordDoc As Microsoft.Office.Interop.Word.Document
        Dim filepath As String = DataDir & "示例课文.docx"

        objWordDoc = objWord.Documents.Open(filepath)
        objWordDoc = Nothing
        objWord = Nothing
    End Sub

    Public Sub OpenText(control As IRibbonControl)
        Dim objWord As Microsoft.Office.Interop.Word.Application = Globals.ThisAddIn.Application
        Dim objWordDoc As Microsoft.Office.Interop.Word.Document
        Dim filepath As String = DataDir & "测试文本.docx"

        objWordDoc = objWord.Documents.Open(filepath)
        objWordDoc = Nothing
        objWord = Nothing
    End Sub
    Private Sub CustomTaskPane_VisibleChanged(sender As Object, e As EventArgs)
        ' Fires on both show and hide, but acts only when the pane became hidden.
        If Not Ctp.Visible Then
            CloseInfo(Nothing)
        End If
    End Sub

    Public Sub Ribbon_Load(ribbonUI As IRibbonUI)
        Me.ribbon = ribbonUI
    End Sub

    ''' <summary>
    ''' Compares each manifest resource name without regard to case and returns the whole text of
    ''' the first match, or Nothing when no name matches. For example, "cctd.ribbon1.xml" would
    ''' still find "CCTD.Ribbon1.xml".
    ''' </summary>
    Friend Shared Function GetResourceText(ByVal resourceName As String) As String
        Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim resourceNames() As String = asm.GetManifestResourceNames()
        Dim i As Int32

        For i = 0 To resourceNames.Length - 1
            If String.Compare(resourceName, resourceNames(i), StringComparison.OrdinalIgnoreCase) = 0 Then
                Using resourceReader As IO.StreamReader = New IO.StreamReader(asm.GetManifestResourceStream(resourceNames(i)))
                    If resourceReader IsNot Nothing Then
                        Return resourceReader.ReadToEnd()
                    End If

                End Using

            End If

        Next
        Return Nothing
    End Function

End Class
