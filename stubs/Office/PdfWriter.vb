' Stand-in for Office's own PDF export: the parts Word, Excel and PowerPoint share, and the writer of a
' small, valid one-page PDF that names the exported document.
Imports System.Text

Namespace OfficeStandIn

    ''' <summary>
    ''' The running Office program; Version is a string such as "15.0".
    ''' </summary>
    Public MustInherit Class OfficeApplication
        Public ReadOnly Property Version As String

        Protected Sub New(version As String)
            Me.Version = version
        End Sub
    End Class

    ''' <summary>
    ''' The open file: FullName is its path on this machine, Name its file name.
    ''' </summary>
    Public MustInherit Class OpenFile
        Public ReadOnly Property FullName As String

        Protected Sub New(path As String)
            FullName = path
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return System.IO.Path.GetFileName(FullName)
            End Get
        End Property

        Protected Sub WritePdf(pdfPath As String)
            PdfWriter.Write(pdfPath, Name)
        End Sub
    End Class

    Friend Module PdfWriter

        Sub Write(pdfPath As String, sourceName As String)
            Dim text As String = "Exported from " & sourceName
            text = text.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)")
            Dim content As String = "BT /F1 14 Tf 72 720 Td (" & text & ") Tj ET"
            Dim objects As String() = {
                "<< /Type /Catalog /Pages 2 0 R >>",
                "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
                "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 612 792] /Resources << /Font << /F1 4 0 R >> >> /Contents 5 0 R >>",
                "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>",
                "<< /Length " & Encoding.ASCII.GetByteCount(content) & " >>" & vbLf & "stream" & vbLf & content & vbLf & "endstream"}
            Dim pdf As New StringBuilder("%PDF-1.4" & vbLf)
            Dim offsets As New List(Of Integer)
            For i As Integer = 0 To objects.Length - 1
                offsets.Add(Encoding.ASCII.GetByteCount(pdf.ToString()))
                pdf.Append(i + 1).Append(" 0 obj" & vbLf).Append(objects(i)).Append(vbLf & "endobj" & vbLf)
            Next
            Dim xref As Integer = Encoding.ASCII.GetByteCount(pdf.ToString())
            pdf.Append("xref" & vbLf & "0 " & (objects.Length + 1) & vbLf & "0000000000 65535 f " & vbLf)
            For Each offset As Integer In offsets
                pdf.Append(offset.ToString("D10")).Append(" 00000 n " & vbLf)
            Next
            pdf.Append("trailer" & vbLf & "<< /Size " & (objects.Length + 1) & " /Root 1 0 R >>" & vbLf)
            pdf.Append("startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
            System.IO.File.WriteAllText(pdfPath, pdf.ToString(), Encoding.ASCII)
        End Sub

    End Module

End Namespace
