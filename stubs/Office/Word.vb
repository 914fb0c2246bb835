' Stand-in for Microsoft.Office.Interop.Word: a running Word with one open document.
Namespace Microsoft.Office.Interop.Word

    Public Enum WdSaveFormat
        wdFormatPDF = 17
    End Enum

    Public Class Application
        Inherits OfficeStandIn.OfficeApplication
        Public ReadOnly Property ActiveDocument As Document

        Public Sub New(documentPath As String, version As String)
            MyBase.New(version)
            ActiveDocument = New Document(documentPath)
        End Sub
    End Class

    Public Class Document
        Inherits OfficeStandIn.OpenFile

        Public Sub New(path As String)
            MyBase.New(path)
        End Sub

        Public Sub SaveAs(FileName As String, FileFormat As WdSaveFormat)
            ' Ignores FileFormat and always writes a PDF, unlike Word's SaveAs.
            WritePdf(FileName)
        End Sub
    End Class

End Namespace
