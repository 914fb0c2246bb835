Imports Xunit

' Jobs 7 to 9 and 11: the signing product found in the registry, its settings and profiles, About, errors
Public Class ProductTests

    <Theory>
    <InlineData("OnActionSign", "sign")>
    <InlineData("OnActionSignAndTimestamp", "sign and timestamp")>
    <InlineData("OnActionTimestamp", "timestamp")>
    <InlineData("OnActionCertify", "certify")>
    <InlineData("OnActionCertifyAndTimestamp", "certify and timestamp")>
    Sub EachOperationStartsTheProductWithItsDigitAndThePdf(onAction As String, operation As String)
        Assert.Equal("Jalrivel Essential: " & operation & " " & SaveThrough("Essential", onAction).Last() & " (a PDF)", Reported())
    End Sub

    ' Essential, the default, is found in the operations' test
    <Theory>
    <InlineData("Executive", "Jalrivel Executive: sign {0} (a PDF)")>
    <InlineData("Reader", "Jalrivel Reader: started with no document")>
    Sub TheProductIsTheOneFoundInTheRegistry(product As String, report As String)
        Assert.Equal(String.Format(report, SaveThrough(product, "OnActionSign").Last()), Reported())
    End Sub

    ' No install folder: no Jalrivel key, or a product whose only version key has no Install key
    <Theory>
    <InlineData(Nothing, True)>
    <InlineData("Essential", False)>
    Sub WithoutAnInstallFolderTheStartFailsUnderIdsError(product As String, installKey As Boolean)
        Dim dialogs As List(Of String) = SaveThrough(product, "OnActionSign", installKey)
        Assert.StartsWith("Error: ", dialogs(1))
        Assert.True(IO.File.Exists(dialogs.Last()))
        Assert.Null(GetType(Connect).GetField("g_sJalrivelDirectory", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(LastAddIn))
    End Sub

    Private LastAddIn As Connect

    ' Saves Report.docx as a PDF through the button, with the product installed; the dialogs seen, then the PDF
    Function SaveThrough(product As String, onAction As String, Optional installKey As Boolean = True) As List(Of String)
        LastAddIn = Load("Word", product:=product, installKey:=installKey)
        Dim pdf As String = IO.Path.Combine(Documents, "Signed.pdf")
        Dim dialogs As List(Of String) = Answering(Sub() Click(LastAddIn, onAction), pdf, "OK")
        dialogs.Add(pdf)
        Return dialogs
    End Function

    <Theory>
    <InlineData("OnActionSettings", "preferences")>
    <InlineData("OnActionProfiles", "profiles")>
    Sub SettingsAndProfilesOpenTheProductsEntriesThroughRunDll32(onAction As String, entry As String)
        Click(Load("Word"), onAction)
        Assert.Equal("TelvoviaUI: opened its " & entry & " from " & ProductFolder, Reported())
    End Sub

    <Fact>
    Sub AboutShowsTheAddInTheOsAndTheHost()
        Dim addIn As Connect = Load("PowerPoint")
        Dim about As String = Answering(Sub() Click(addIn, "OnActionAbout"), "OK").Single()
        Assert.StartsWith("About...: FenmeRa" & vbNewLine & "Version ", about)
        Assert.EndsWith("Operating system: " & Environment.OSVersion.VersionString & " (x64)" & vbNewLine & "Office: PowerPoint  (x64)", about)
    End Sub

End Class
