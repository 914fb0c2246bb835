Imports Xunit

' Job 6, Save as PDF through each host, and job 10, Office 2007 without Microsoft's Save as PDF add-in
Public Class SaveAsPdfTests

    ''' <summary>
    ''' Save as PDF in each host must show exactly one dialog, the save dialog, write a real PDF to
    ''' the answered path and start the product on it.
    ''' </summary>
    <Theory>
    <InlineData("Word", "Report.docx")>
    <InlineData("Excel", "Budget.xlsx")>
    <InlineData("PowerPoint", "Slides.pptx")>
    Sub SaveWritesThePdfAndOpensItInTheProduct(host As String, document As String)
        Dim addIn As Connect = Load(host, document:=document)
        Dim pdf As String = IO.Path.Combine(Documents, host & ".pdf")
        ' Only the text from the colon on is compared, which leaves out the caption; the proposed
        ' name is the document's with .pdf, so Budget.xlsx gives Budget.pdf.
        Assert.Equal({": " & IO.Path.ChangeExtension(document, ".pdf")}, Answering(Sub() Click(addIn, "OnActionSaveAsPDF"), pdf).Select(Function(d) d.Substring(d.IndexOf(":"))))
        Assert.StartsWith("%PDF-", IO.File.ReadAllText(pdf))
        Assert.Equal("Jalrivel Essential: save " & pdf & " (a PDF)", Reported())
    End Sub

    <Fact>
    Sub CancelWritesNothingAndStartsNothing()
        Dim addIn As Connect = Load("Word")
        ' Cancelling the save dialog must end the action, so no further dialog appears.
        Assert.Single(Answering(Sub() Click(addIn, "OnActionSign"), "Cancel"))
        ' The product runs as a process of its own, so the test waits before checking that it
        ' never wrote its log.
        Threading.Thread.Sleep(1000)
        Assert.False(IO.File.Exists(IO.Path.Combine(Documents, "Report.pdf")))
        Assert.False(IO.File.Exists(ProductLog))
    End Sub

    <Fact>
    Sub AFailedExportShowsItsErrorAndStartsNothing()
        Dim addIn As Connect = Load("Word")
        Dim pdf As String = IO.Path.Combine(Documents, "Report.pdf")
        ' The PDF is open in another program, which keeps it from being written
        Using IO.File.Create(pdf)
            ' The path answers the save dialog and the next two dialogs get OK; the last dialog
            ' seen must be the export's error.
            Assert.StartsWith("Error: Sharing violation", Answering(Sub() Click(addIn, "OnActionSign"), pdf, "OK", "OK").Last())
        End Using
        Threading.Thread.Sleep(1000)
        Assert.False(IO.File.Exists(ProductLog))
    End Sub

    <Fact>
    Sub Office2007WithoutTheAddInAsksToDownloadIt()
        Dim addIn As Connect = Load("Word", "12.0")
        ' The expected message depends on whether the network is up while the test runs; answering
        ' No must leave no PDF behind.
        Dim expected As String = If(My.Computer.Network.IsAvailable,
            "Error: Microsoft's Save as PDF add-in for Office 2007 is not installed. Do you want to download it now?",
            "Error: No Internet connection was detected. Microsoft's Save as PDF add-in for Office 2007 is needed to save as PDF.")
        Assert.Equal({expected}, Answering(Sub() Click(addIn, "OnActionSaveAsPDF"), "No"))
        Assert.Empty(IO.Directory.GetFiles(Documents, "*.pdf"))
    End Sub

End Class
