Imports Microsoft.Web.WebView2.WinForms

Public Class uctInfo
    Inherits UserControl
    ''' <summary>
    ''' Fill docking makes the browser take up the whole user control.
    ''' </summary>
    Public ReadOnly MyWebView As New WebView2 With {.Dock = DockStyle.Fill}

    Public Sub New()
        Controls.Add(MyWebView)
    End Sub
End Class
