' Stand-in for Office's office.dll (Microsoft.Office.Core): the ribbon interfaces.
Namespace Microsoft.Office.Core

    Public Interface IRibbonExtensibility
        Function GetCustomUI(RibbonID As String) As String
    End Interface

    Public Interface IRibbonControl
        ReadOnly Property Id As String
    End Interface

    Public Interface IRibbonUI
    End Interface

End Namespace
