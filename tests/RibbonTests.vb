Imports System.Globalization
Imports System.Threading
Imports System.Xml.Linq
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Jobs 1 to 5: loading, the ribbon XML, OnLoad's rules, the labels in both languages, the images
Public Class RibbonTests

    ''' <summary>
    ''' Checks the ribbon XML against Connect: two groups with their getLabel callbacks in order,
    ''' nine buttons, and each callback attribute naming a method that Connect has.
    ''' </summary>
    <Fact>
    Sub RibbonNamesOnlyCallbacksAndImagesThatConnectHolds()
        Dim addIn As Connect = Load("Word")
        Dim customUI As XElement = XElement.Parse(addIn.GetCustomUI("Microsoft.Word.Document"))
        Dim ns As XNamespace = customUI.Name.Namespace
        Assert.Equal("http://schemas.microsoft.com/office/2006/01/customui", ns.NamespaceName)
        Assert.Equal({"OnActionGroupSignatureLabel", "OnActionGroupSettingsLabel"}, customUI.Descendants(ns + "group").Select(Function(g) g.@getLabel))
        Assert.Equal(9, customUI.Descendants(ns + "button").Count())
        For Each callback As XAttribute In customUI.DescendantsAndSelf().Attributes().Where(
                Function(a) {"onLoad", "loadImage", "getLabel", "onAction"}.Contains(a.Name.LocalName))
            ' GetMethod by name alone looks only at public methods and throws
            ' AmbiguousMatchException on an overloaded name, so each callback must be a single
            ' public method.
            Assert.NotNull(GetType(Connect).GetMethod(callback.Value))
        Next
        ' A known image name reaches its icon, then stops at Mono's missing OLE pictures
        For Each button As XElement In customUI.Descendants(ns + "button")
            Assert.Throws(Of NotImplementedException)(Function() addIn.GetImage(button.@image))
        Next
        ' An image name that GetImage does not know gives Nothing instead of throwing, unlike the
        ' nine known names above.
        Assert.Null(addIn.GetImage("AddInUnknown"))
    End Sub

    <Fact>
    Sub LabelsComeInEnglishAndUnderFrFrInFrench()
        ' Eleven labels in document order: the first group, its six buttons, the second group,
        ' then its three buttons, which is why Settings appears twice.
        Assert.Equal({"Signature tools", "Save as PDF", "Sign", "Sign and timestamp", "Timestamp", "Certify", "Certify and timestamp",
                      "Settings", "Settings", "Profiles", "About"}, Labels(Load("Excel")))
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture
        ' Only CurrentCulture is switched, so the add-in must choose its language by that culture;
        ' Finally restores it for the tests that follow.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("fr-FR")
        Try
            Assert.Equal({"Outils de signature", "Enregistrer en PDF", "Signer", "Signer et horodater", "Horodater", "Certifier",
                          "Certifier et horodater", "Paramètres", "Paramètres", "Profils", "À propos"}, Labels(Load("PowerPoint")))
        Finally
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    ' Every getLabel callback of the ribbon, in its order
    Function Labels(addIn As Connect) As IEnumerable(Of String)
        ' Passes an empty RibbonID, so the XML must not depend on it, and hands each getLabel the
        ' element's own id, as Office would.
        Return XElement.Parse(addIn.GetCustomUI("")).Descendants().Where(Function(e) e.@getLabel IsNot Nothing).Select(
            Function(e) CStr(CallByName(addIn, e.@getLabel, CallType.Method, New RibbonControl(e.@id)))).ToList()
    End Function

    ''' <summary>
    ''' g_currentOffice is set by the OnLoad call inside Load and is read by reflection because it
    ''' is not public; 16.0 falls to OFFICE_NOT_KNOWN.
    ''' </summary>
    <Theory>
    <InlineData("12.0", Connect.OfficeVersions.OFFICE_2007)>
    <InlineData("14.0", Connect.OfficeVersions.OFFICE_2010_X64)>
    <InlineData("15.0", Connect.OfficeVersions.OFFICE_2013_X64)>
    <InlineData("16.0", Connect.OfficeVersions.OFFICE_NOT_KNOWN)>
    Sub OnLoadTellsOfficeFromTheHostsVersion(version As String, office As Connect.OfficeVersions)
        Dim addIn As Connect = Load("Word", version)
        Assert.Equal(office, GetType(Connect).GetField("g_currentOffice", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(addIn))
    End Sub

End Class
