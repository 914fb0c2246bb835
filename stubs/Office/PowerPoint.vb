' Stand-in for Microsoft.Office.Interop.PowerPoint: a running PowerPoint with one open presentation.
Namespace Microsoft.Office.Interop.PowerPoint

    Public Enum PpSaveAsFileType
        ppSaveAsPDF = 32
    End Enum

    Public Class Application
        Inherits OfficeStandIn.OfficeApplication
        Public ReadOnly Property ActivePresentation As Presentation

        Public Sub New(documentPath As String, version As String)
            MyBase.New(version)
            ActivePresentation = New Presentation(documentPath)
        End Sub
    End Class

    Public Class Presentation
        Inherits OfficeStandIn.OpenFile

        Public Sub New(path As String)
            MyBase.New(path)
        End Sub

        Public Sub SaveAs(FileName As String, FileFormat As PpSaveAsFileType)
            ' Ignores FileFormat and always writes a PDF, unlike PowerPoint's SaveAs.
            WritePdf(FileName)
        End Sub
    End Class

End Namespace
