' Stand-in for the add-in runtime's task panes (Microsoft.Office.Tools): a pane holds its control
' and its settings; nothing is put on screen. The Office add-in runtime can't run here.
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Tools
    Public Class CustomTaskPaneCollection
        Inherits List(Of CustomTaskPane)

        Public Overloads Function Add(control As UserControl, title As String) As CustomTaskPane
            Dim pane As New CustomTaskPane With {.Control = control, .Title = title, .Panes = Me}
            Add(pane)
            Return pane
        End Function
    End Class

    Public Class CustomTaskPane
        Implements IDisposable
        Public Property Control As UserControl
        Public Property Title As String
        Public Property Width As Integer
        Public Property DockPosition As MsoCTPDockPosition
        Friend Panes As CustomTaskPaneCollection
        Private shown As Boolean
        Public Event VisibleChanged As EventHandler

        ' Hiding the pane, as its close box does, raises VisibleChanged.
        Public Property Visible As Boolean
            Get
                Return shown
            End Get
            Set(value As Boolean)
                If value <> shown Then
                    shown = value
                    RaiseEvent VisibleChanged(Me, EventArgs.Empty)
                End If
            End Set
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            Panes.Remove(Me)
        End Sub
    End Class
End Namespace
