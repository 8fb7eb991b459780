' Stand-in for Office's shared types (Microsoft.Office.Core): the ribbon interfaces and the dock
' position that the add-in uses. Office itself can't run here.
Namespace Microsoft.Office.Core
    Public Interface IRibbonExtensibility
        Function GetCustomUI(ribbonID As String) As String
    End Interface

    Public Interface IRibbonUI
    End Interface

    Public Interface IRibbonControl
    End Interface

    Public Enum MsoCTPDockPosition
        msoCTPDockPositionRight = 2
    End Enum
End Namespace
