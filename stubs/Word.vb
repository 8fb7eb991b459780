' Stand-in for Word (Microsoft.Office.Interop.Word): its active window, its documents and the
' selection, with the members that the add-in and the example call. Word itself can't run here.
Namespace Microsoft.Office.Interop.Word
    Public Class Application
        Public ReadOnly Property ActiveWindow As New Window
        Public ReadOnly Property Documents As New Documents
        Public ReadOnly Property Selection As New Selection
        Public Event WindowSelectionChange(Sel As Selection)

        ' What the user does in Word: selects text, and Word tells the add-ins.
        Public Sub SelectText(text As String)
            Selection.Text = text
            RaiseEvent WindowSelectionChange(Selection)
        End Sub
    End Class

    Public Class Window
        Public Property Width As Integer = 1200
    End Class

    Public Class Selection
        Public Property Text As String
    End Class

    Public Class Document
        Public Property FullName As String
    End Class

    Public Class Documents
        Inherits List(Of Document)

        ' Fails for a missing file, as Word does, and keeps the document it opened.
        Public Function Open(FileName As String) As Document
            If Not File.Exists(FileName) Then Throw New FileNotFoundException("Word can't find the file.", FileName)
            Dim doc As New Document With {.FullName = Path.GetFullPath(FileName)}
            Add(doc)
            Return doc
        End Function
    End Class
End Namespace
