' Stand-in for Microsoft.Office.Interop.Excel: a running Excel with one open workbook.
Namespace Microsoft.Office.Interop.Excel

    Public Enum XlFixedFormatType
        xlTypePDF = 0
    End Enum

    Public Enum XlFixedFormatQuality
        xlQualityStandard = 0
    End Enum

    Public Class Application
        Inherits OfficeStandIn.OfficeApplication
        Public ReadOnly Property ActiveWorkbook As Workbook

        Public Sub New(documentPath As String, version As String)
            MyBase.New(version)
            ActiveWorkbook = New Workbook(documentPath)
        End Sub
    End Class

    Public Class Workbook
        Inherits OfficeStandIn.OpenFile

        Public Sub New(path As String)
            MyBase.New(path)
        End Sub

        Public Sub ExportAsFixedFormat([Type] As XlFixedFormatType, Filename As String, Quality As XlFixedFormatQuality,
                                       IncludeDocProperties As Boolean, IgnorePrintAreas As Boolean, OpenAfterPublish As Boolean)
            ' Ignores every argument but Filename, always writing a PDF; Excel honours Type,
            ' quality and OpenAfterPublish.
            WritePdf(Filename)
        End Sub
    End Class

End Namespace
