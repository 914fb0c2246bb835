' Loads as a COM add-in into Word, Excel or PowerPoint and supplies a ribbon whose buttons export
' the active document to PDF, then pass that PDF to a separately installed signing program started
' as its own process. OnConnection records which host loaded the add-in. OnLoad then reads the
' host's major version, picks English or French strings, caches the network state and finds the
' product's install directory in the registry. Each signing button calls saveAsPdfMain, which asks
' for a target path through a shared save dialog, stores it in g_sDocFullPath and exports. The
' handler stops if that field is Nothing; otherwise runApplicationWithParameters builds a command
' line from it. On major version 12 without the PDF export DLL, the export is replaced by an offer
' to download and run an installer.
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft.Office.Core
Imports stdole
Imports Word = Microsoft.Office.Interop.Word
Imports Excel = Microsoft.Office.Interop.Excel
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint
''' <summary>
''' The Guid and ProgId are the COM identity under which Office registers and creates this class, so
''' changing either detaches it from an existing registration.
''' </summary>
<Guid("0863970B-5428-46DE-8F5A-FF37E694CB5B"), ProgId("FenmeRa.Connect")> _
Public Class Connect
    Implements Extensibility.IDTExtensibility2, IRibbonExtensibility

    ' ==============================================================================================
    ' Object definitions
    ' ==============================================================================================

    ' Main Data type used by GUI to tell Word/Excel/Powerpoint
    Enum OfficeApps
        NONE = -1
        WORD = 0
        EXCEL = 1
        POWERPOINT = 2
    End Enum

    ''' <summary>
    ''' Set once in OnLoad from the host major version. 15 and 14 choose the X64 or plain member by
    ''' operating system bitness, not by Office bitness. 12 maps to OFFICE_2007, and any other
    ''' version stays OFFICE_NOT_KNOWN.
    ''' </summary>
    Enum OfficeVersions
        NONE = -1
        OFFICE_NOT_KNOWN = 0
        OFFICE_2007 = 1
        OFFICE_2010 = 2
        OFFICE_2010_X64 = 3
        OFFICE_2013 = 4
        OFFICE_2013_X64 = 5
    End Enum

    ''' <summary>
    ''' g_jalrivelAppFound holds one of these values and selects which executable
    ''' runApplicationWithParameters starts. NONE matches no case there, so nothing is launched.
    ''' </summary>
    Enum JalrivelProduct
        NONE = -1
        JALRIVEL_ESSENTIAL = 0
        JALRIVEL_EXECUTIVE = 1
        JALRIVEL_READER = 2
    End Enum

    ' User action
    Enum JalrivelOperation
        ''' <summary>
        ''' Only SAVE_AS_PDF through CERTIFY_AND_TIMESTAMP_DOCUMENT are passed to
        ''' runApplicationWithParameters in this class. Settings and profiles go through their own
        ''' methods.
        ''' </summary>
        NONE = -1
        SAVE_AS_PDF = 0
        SIGN_DOCUMENT = 1
        SIGN_AND_TIMESTAMP_DOCUMENT = 2
        TIMESTAMP_DOCUMENT = 3
        CERTIFY_DOCUMENT = 4
        CERTIFY_AND_TIMESTAMP_DOCUMENT = 5
        OPEN_SETTINGS = 6
        OPEN_PROFILES = 7
    End Enum

    ' Language
    Enum JalrivelLanguages
        ''' <summary>
        ''' OnLoad assigns ENGLISH for every culture except fr-FR, so NONE remains only until OnLoad
        ''' runs. Before that, getResourceString falls back to the English resources.
        ''' </summary>
        NONE = -1
        ENGLISH = 0
        FRENCH = 1

    End Enum

    ' Complex objects

    ' http://www.softwareandfinance.com/MSWindows/CreateProcessVB_NET.html
    Structure SECURITY_ATTRIBUTES
        Public nLength As Integer
        Public lpSecurityDescriptor As IntPtr
        Public bInheritHandle As Integer
    End Structure

    <DllImport("kernel32.dll", CharSet:=CharSet.Auto)> _
    Public Shared Function GetLastError() As Integer
    End Function

    Const ERROR_SUCCESS As UInteger = 0
    Const ERROR_ALREADY_EXISTS As UInteger = 183

    Dim status As UInteger = 0

    ' Global constants
    Dim g_jalrivelCurrentDate As String = DateTime.Now.ToString()
    ''' <summary>
    ''' One dialog instance lives as long as the add-in, and saveAsPdfMain reconfigures it before
    ''' each use.
    ''' </summary>
    Dim g_jalrivelSaveFileDialog As SaveFileDialog = New SaveFileDialog()

    ' Global objects
    Dim g_appWord As Word.Application = Nothing
    ''' <summary>
    ''' After SetApplicationFields, only the field for the current host is non-Nothing, and the
    ''' OnLoad and saveAsPdfMain branches read only that one.
    ''' </summary>
    Dim g_appExcel As Excel.Application = Nothing
    Dim g_appPowerPoint As PowerPoint.Application = Nothing
    ''' <summary>
    ''' Filled by saveAsPdfMain from the host's active document and read by
    ''' saveAsPdfFromCurrentFile. A field stays pointing at the last exported document until the
    ''' next export replaces it.
    ''' </summary>
    Dim g_jalrivelWordCurrentDocument As Word.Document = Nothing
    Dim g_jalrivelExcelCurrentDocument As Excel.Workbook = Nothing
    Dim g_jalrivelPowerPointCurrentDocument As PowerPoint.Presentation = Nothing
    ''' <summary>
    ''' Declared Integer and initialised with Nothing, so it starts at 0 until OnLoad stores the
    ''' host major version, for example 15.
    ''' </summary>
    Dim g_iAppVersion As Integer = Nothing
    ''' <summary>
    ''' Starts True, and only OnLoad sets it False, for major version 12 without the export DLL.
    ''' Every other version therefore goes straight to the export.
    ''' </summary>
    Dim g_bHasPdfPlugin As Boolean = True
    Dim g_bHasInternetConnection As Boolean = False
    ''' <summary>
    ''' Defaults to WORD, so a host object that matches none of the three types in
    ''' SetApplicationFields is treated as Word.
    ''' </summary>
    Dim g_currentApplication As OfficeApps = OfficeApps.WORD
    Dim g_currentOffice As OfficeVersions = OfficeVersions.OFFICE_NOT_KNOWN

    ' Permission
    Dim g_permFileIo As New System.Security.Permissions.FileIOPermission(System.Security.Permissions.PermissionState.Unrestricted)
    ''' <summary>
    ''' These three permission objects are built with the Unrestricted state in their declarations,
    ''' and downloadFileFromLink tests them before it downloads.
    ''' </summary>
    Dim g_permUI As New System.Security.Permissions.UIPermission(System.Security.Permissions.PermissionState.Unrestricted)
    Dim g_permWeb As New System.Net.WebPermission(System.Security.Permissions.PermissionState.Unrestricted)

    ''' <summary>
    ''' Opened in the browser when downloading the installer fails and the user answers Yes.
    ''' </summary>
    Dim REMOTE_LINK As String = "https://www.microsoft.com/download/en/details.aspx?id=9943"
    ''' <summary>
    ''' Installer addresses chosen by saveAsPdfPluginMissingWarning according to g_systemLocale.
    ''' </summary>
    Dim REMOTE_FILE_EN As String = "https://download.microsoft.com/download/b/5/3/b5370004-d59d-493f-b005-2299ffca8596/SaveAsPDF.exe"
    Dim REMOTE_FILE_FR As String = "https://download.microsoft.com/download/a/1/3/a13f9b3c-464e-4777-b8a7-01dc0dbaf51a/SaveAsPDF.exe"
    ''' <summary>
    ''' The download overwrites any file already at this temp path, and this same path is then
    ''' started.
    ''' </summary>
    Dim LOCAL_FILE As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "SaveAsPDF_setup.exe")
    ''' <summary>
    ''' Appended to the common program files folder, the x86 one on a 64-bit OS, to test for the
    ''' export DLL. It starts with a backslash because GetFolderPath returns the folder without a
    ''' trailing separator.
    ''' </summary>
    Dim SAVE_TO_PDF_RELATIVE_PATH_OFFICE12 As String = "\microsoft shared\OFFICE12\EXP_PDF.DLL"

    ''' <summary>
    ''' Keys accepted by GetImage. Any other name yields Nothing.
    ''' </summary>
    Dim BUTTON_SAVE_AS_PDF_IMAGE As String = "AddInSaveAsPDF"
    Dim BUTTON_SIGN_IMAGE As String = "AddInSign"
    Dim BUTTON_SIGN_AND_TIMESTAMP_IMAGE As String = "AddInSignAndTimestamp"
    Dim BUTTON_TIMESTAMP_IMAGE As String = "AddInTimestamp"
    Dim BUTTON_CERTIFY_IMAGE As String = "AddInCertify"
    Dim BUTTON_CERTIFY_AND_TIMESTAMP_IMAGE As String = "AddInCertifyAndTimestamp"
    Dim BUTTON_SETTINGS_IMAGE As String = "AddInSettings"
    Dim BUTTON_PROFILES_IMAGE As String = "AddInProfiles"
    Dim BUTTON_ABOUT_IMAGE As String = "AddInAbout"

    ''' <summary>
    ''' Compared against the subkey names under the registry family key, and then used as the name
    ''' of the subkey to open.
    ''' </summary>
    Dim JALRIVEL_EXECUTIVE_NAME As String = "Jalrivel Executive"
    Dim JALRIVEL_ESSENTIAL_NAME As String = "Jalrivel Essential"
    Dim JALRIVEL_READER_NAME As String = "Jalrivel Reader"

    ''' <summary>
    ''' No code in this class assigns it, so it stays Nothing, and &amp; treats it as an empty
    ''' string when the command lines are built.
    ''' </summary>
    Dim g_sDocHttpLink As String = Nothing
    Dim g_sDocFullPath As String = Nothing
    ''' <summary>
    ''' Filled once in OnLoad. It is Nothing when no install directory was found.
    ''' </summary>
    Dim g_sJalrivelDirectory As String = Nothing
    Dim g_jalrivelAppFound As JalrivelProduct = JalrivelProduct.JALRIVEL_ESSENTIAL

    Dim g_systemLocale As JalrivelLanguages = JalrivelLanguages.NONE
    ''' <summary>
    ''' Never assigned in this class, so it stays Nothing, and ResourceManager.GetString then looks
    ''' strings up under the current UI culture.
    ''' </summary>
    Dim g_resourceCulture As System.Globalization.CultureInfo

    ''' <summary>
    ''' Maps an image key to its icon resource and converts the icon to the IPictureDisp form that
    ''' Office ribbon image callbacks return. The comparison is by exact string equality.
    ''' </summary>
    Public Function GetImage(requiredImage As String) As IPictureDisp
        If requiredImage = BUTTON_SAVE_AS_PDF_IMAGE Then
            Return PictureConverter.IconToPictureDisp(My.Resources.AddInSaveAsPDF)
        ElseIf requiredImage = BUTTON_SIGN_IMAGE Then
            Return PictureConverter.IconToPictureDisp(My.Resources.AddInSign)
        ElseIf requiredImage = BUTTON_SIGN_AND_TIMESTAMP_IMAGE Then
            Return PictureConverter.IconToPictureDisp(My.Resources.AddInSignAndTimestamp)
        ElseIf requiredImage = BUTTON_TIMESTAMP_IMAGE Then
            Return PictureConverter.IconToPictureDisp(My.Resources.AddInTimestamp)
        ElseIf requiredImage = BUTTON_CERTIFY_IMAGE Then
            Return PictureConverter.IconToPictureDisp(My.Resources.AddInCertify)
        ElseIf requiredImage = BUTTON_CERTIFY_AND_TIMESTAMP_IMAGE Then
            Return PictureConverter.IconToPictureDisp(My.Resources.AddInCertifyAndTimestamp)
        ElseIf requiredImage = BUTTON_SETTINGS_IMAGE Then
            Return PictureConverter.IconToPictureDisp(My.Resources.AddInSettings)
        ElseIf requiredImage = BUTTON_PROFILES_IMAGE Then
            Return PictureConverter.IconToPictureDisp(My.Resources.AddInProfiles)
        ElseIf requiredImage = BUTTON_ABOUT_IMAGE Then
            Return PictureConverter.IconToPictureDisp(My.Resources.AddInAbout)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Inherits AxHost only to reach its protected shared picture conversion helpers. The private
    ''' constructor keeps it from being instantiated, and the empty string fills the class id
    ''' argument that the base constructor requires.
    ''' </summary>
    Friend Class PictureConverter
        Inherits System.Windows.Forms.AxHost

        Public Shared Function ImageToPictureDisp(image As System.Drawing.Image) As IPictureDisp
            Return DirectCast(
            System.Windows.Forms.AxHost.GetIPictureDispFromPicture(image),
            IPictureDisp)
        End Function

        Public Shared Function IconToPictureDisp(icon As System.Drawing.Icon) As IPictureDisp
            ' Icons are turned into bitmaps first because the AxHost helper converts an Image, not
            ' an Icon.
            Return ImageToPictureDisp(icon.ToBitmap())
        End Function

        Public Shared Function PictureDispToImage(picture As IPictureDisp) As System.Drawing.Image
            Return System.Windows.Forms.AxHost.GetPictureFromIPicture(picture)
        End Function
        Private Sub New()
            MyBase.New(String.Empty)
        End Sub
    End Class

    ''' <summary>
    ''' Looks under HKLM for one of three known product subkeys and returns the Directory value of
    ''' its first version's Install key. On a 64-bit OS it reads the Wow6432Node view, where 32-bit
    ''' programs keep their keys. Example: with a subkey named JALRIVEL_ESSENTIAL_NAME containing
    ''' version subkey 5.0 whose Install key holds Directory C:\Prog\App, the method returns
    ''' C:\Prog\App and sets ESSENTIAL. A product key that cannot be opened, or that has no version
    ''' subkeys, ends the whole search with Nothing.
    ''' </summary>
    Function getJalrivelProductDirectory() As String
        Dim regJalrivelFamily As Microsoft.Win32.RegistryKey = Nothing
        Dim sProductDirectory As String = Nothing
        Dim iProductFound As Integer = -1
        If System.Environment.Is64BitOperatingSystem Then
            regJalrivelFamily = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\Jalrivel", False)
        Else
            regJalrivelFamily = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\Jalrivel", False)
        End If
        If regJalrivelFamily Is Nothing Then
            Return Nothing
        End If
        ' Subkeys are visited in the order the registry returns them. The first known product
        ' that yields an Install directory wins and decides g_jalrivelAppFound.
        For Each sAppName As String In regJalrivelFamily.GetSubKeyNames()
            Dim sProductVersions As String() = Nothing
            Dim regJalrivelApp As Microsoft.Win32.RegistryKey = Nothing
            Dim regJalrivelAppInfo As Microsoft.Win32.RegistryKey = Nothing
            If JALRIVEL_EXECUTIVE_NAME = sAppName Then
                ' The codes 1, 2 and 3 exist only inside this method and are mapped back to
                ' JalrivelProduct further down. They do not match the enum values.
                iProductFound = 1
                regJalrivelApp = regJalrivelFamily.OpenSubKey(JALRIVEL_EXECUTIVE_NAME, False)
            ElseIf JALRIVEL_ESSENTIAL_NAME = sAppName Then
                iProductFound = 2
                regJalrivelApp = regJalrivelFamily.OpenSubKey(JALRIVEL_ESSENTIAL_NAME, False)
            ElseIf JALRIVEL_READER_NAME = sAppName Then
                iProductFound = 3
                regJalrivelApp = regJalrivelFamily.OpenSubKey(JALRIVEL_READER_NAME, False)
            Else
                iProductFound = -1
                Continue For
            End If
            If regJalrivelApp Is Nothing Then
                regJalrivelFamily.Close()
                Return Nothing
            End If
            sProductVersions = regJalrivelApp.GetSubKeyNames()
            If sProductVersions Is Nothing OrElse sProductVersions.Length = 0 Then
                regJalrivelApp.Close()
                regJalrivelFamily.Close()
                Return Nothing
            End If
            ' Only the first subkey under the product is read, and its Install\Directory value
            ' is used as the install folder. Without an Install key the search moves on.
            regJalrivelAppInfo = regJalrivelApp.OpenSubKey(sProductVersions.GetValue(0) + "\Install", False)
            ' The ?. operator leaves sProductDirectory as Nothing when the Install key is absent,
            ' so the loop continues instead of throwing.
            sProductDirectory = regJalrivelAppInfo?.GetValue("Directory", Nothing, Microsoft.Win32.RegistryValueOptions.None)
            If Not regJalrivelApp Is Nothing Then
                regJalrivelApp.Close()
                regJalrivelApp = Nothing
            End If
            If Not regJalrivelAppInfo Is Nothing Then
                regJalrivelAppInfo.Close()
                regJalrivelAppInfo = Nothing
            End If
            If Not sProductVersions Is Nothing Then
                sProductVersions = Nothing
            End If
            If Not sProductDirectory Is Nothing Then
                Exit For
            End If
        Next
        If Not regJalrivelFamily Is Nothing Then
            regJalrivelFamily.Close()
            regJalrivelFamily = Nothing
        End If
        ' g_jalrivelAppFound changes only when a directory was found. Otherwise it keeps its
        ' previous value, which is Essential by default.
        If sProductDirectory Is Nothing Then
            Return Nothing
        Else
            ' Set the Jalrivel product we want to launch
            Select Case iProductFound
                Case 1
                    g_jalrivelAppFound = JalrivelProduct.JALRIVEL_EXECUTIVE
                Case 2
                    g_jalrivelAppFound = JalrivelProduct.JALRIVEL_ESSENTIAL
                Case 3
                    g_jalrivelAppFound = JalrivelProduct.JALRIVEL_READER
                ' Not reached once a directory is found, because only the three named products get
                ' as far as reading Directory, and they set codes 1 to 3.
                Case Else
                    g_jalrivelAppFound = JalrivelProduct.NONE
            End Select
            Return sProductDirectory
        End If
    End Function

    ' Tells if the Internet connection is available
    Function hasInternetConnection() As Boolean
        ' Reflects only My.Computer.Network.IsAvailable, meaning some network interface is up. No
        ' server is contacted.
        If My.Computer.Network.IsAvailable Then
            Return True
        Else
            Return False
        End If
    End Function

    ' Tells if Microsoft Save as PDF plugin is present
    Function isSaveAsPdfPluginInstalled(iAppVersion As Integer) As Boolean
        ' Returns True only for major version 12 with the export DLL present. Every other version
        ' returns False, which is why saveAsPdfMain also consults g_bHasPdfPlugin.
        If System.Environment.Is64BitOperatingSystem Then
            If iAppVersion = 12 And My.Computer.FileSystem.FileExists(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFilesX86) + SAVE_TO_PDF_RELATIVE_PATH_OFFICE12) Then
                Return True
            End If
        Else
            If iAppVersion = 12 And My.Computer.FileSystem.FileExists(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles) + SAVE_TO_PDF_RELATIVE_PATH_OFFICE12) Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Downloads iLink to LOCAL_FILE and returns True only when DownloadFile returns without
    ''' throwing. Every failure path shows a message box and returns False.
    ''' </summary>
    Function downloadFileFromLink(iLink As String) As Boolean
        Dim downloadFinished As Boolean = False

        Try
            If g_permFileIo.IsUnrestricted() And g_permUI.IsUnrestricted() And g_permWeb.IsUnrestricted() Then
                If My.Computer.Network.IsAvailable Then
                    ' Download and save the file to the user's temp folder
                    My.Computer.Network.DownloadFile(iLink, LOCAL_FILE, "", "", True, 60000, True, FileIO.UICancelOption.ThrowException)
                    downloadFinished = True
                Else
                    MessageBox.Show(getResourceString("IDS_NOT_CONNECTED_TO_NETWORKS"), getResourceString("IDS_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Else
                MessageBox.Show(getResourceString("IDS_NOT_ENOUGH_PERMISSIONS"), getResourceString("IDS_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As System.Exception
            MessageBox.Show(ex.Message, getResourceString("IDS_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        Return downloadFinished
    End Function

    ''' <summary>
    ''' Offers the installer that matches the UI language, then downloads and starts it. If the
    ''' download fails, it offers to open the download page instead.
    ''' </summary>
    Sub saveAsPdfPluginMissingWarning()

        Dim downloadLink As String = Nothing

        ' After OnLoad, g_systemLocale is ENGLISH or FRENCH. The NONE case leaves downloadLink as
        ' Nothing.
        Select Case g_systemLocale
            Case JalrivelLanguages.ENGLISH
                downloadLink = REMOTE_FILE_EN
            Case JalrivelLanguages.FRENCH
                downloadLink = REMOTE_FILE_FR
            Case JalrivelLanguages.NONE
            Case Else
                downloadLink = REMOTE_FILE_EN
        End Select

        ' Is the internet available ?
        If g_bHasInternetConnection Or hasInternetConnection() Then
            If DialogResult.Yes = MessageBox.Show(getResourceString("IDS_MICROSOFT_ADD_IN_MISSING"), getResourceString("IDS_ERROR"), MessageBoxButtons.YesNo, MessageBoxIcon.Warning) Then
                If downloadFileFromLink(downloadLink) Then
                    ' Run the program from temp
                    Try
                        ' Starts the installer without waiting for it. The export is not retried,
                        ' so the user must click the button again after installing.
                        Process.Start(LOCAL_FILE)
                    Catch ex As System.Exception
                        MessageBox.Show(ex.Message, getResourceString("IDS_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End Try
                Else
                    If DialogResult.Yes = MessageBox.Show(getResourceString("IDS_DOWNLOAD_FAILED"), getResourceString("IDS_ERROR"), MessageBoxButtons.YesNo, MessageBoxIcon.Warning) Then
                        ' Open the download page in the browser
                        Process.Start(REMOTE_LINK)
                        Return
                    End If
                End If
            End If
        Else
            MessageBox.Show(getResourceString("IDS_NO_INTERNET_CONNECTION_DETECTED"), getResourceString("IDS_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>
    ''' sPdfFilePath is the full PDF file path chosen in the save dialog. This uses the
    ''' document that saveAsPdfMain stored for the current host, so it must run after that.
    ''' </summary>
    Sub saveAsPdfFromCurrentFile(sPdfFilePath As String)
        ' Each host exports through its own API: Word and PowerPoint use SaveAs with a PDF format,
        ' and Excel uses ExportAsFixedFormat. Only the document field matching
        ' g_currentApplication is used.
        If String.IsNullOrEmpty(sPdfFilePath) = False Then
            Try
                Select Case g_currentApplication
                    Case OfficeApps.WORD
                        g_jalrivelWordCurrentDocument.SaveAs(sPdfFilePath, Word.WdSaveFormat.wdFormatPDF)
                        Exit Select
                    Case OfficeApps.EXCEL
                        ' IgnorePrintAreas set to True exports the sheets regardless of any
                        ' defined print areas. OpenAfterPublish set to False keeps a viewer from
                        ' opening the file.
                        g_jalrivelExcelCurrentDocument.ExportAsFixedFormat(Type:=Excel.XlFixedFormatType.xlTypePDF,
                                Filename:=sPdfFilePath,
                                Quality:=Excel.XlFixedFormatQuality.xlQualityStandard,
                                IncludeDocProperties:=True,
                                IgnorePrintAreas:=True,
                                OpenAfterPublish:=False)
                        Exit Select
                    Case OfficeApps.POWERPOINT
                        g_jalrivelPowerPointCurrentDocument.SaveAs(FileName:=sPdfFilePath,
                                            FileFormat:=PowerPoint.PpSaveAsFileType.ppSaveAsPDF)
                        Exit Select
                End Select
            Catch ex As System.Exception
                ' No PDF was written, so the handlers must not start the signing product
                g_sDocFullPath = Nothing
                MessageBox.Show(ex.Message, getResourceString("IDS_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        Else
            MessageBox.Show(getResourceString("IDS_PLEASE_CHOOSE_A_FILENAME_FOR_THE_PDF"), getResourceString("IDS_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    ' Init add-in instance
    Sub SetApplicationFields(ByVal application As Object)
        ' Clears the other two host fields so that at most one is set. An object of any other type
        ' leaves every field unchanged.
        If TypeOf application Is Word.Application Then
            g_appWord = DirectCast(application, Word.Application)
            g_appExcel = Nothing
            g_appPowerPoint = Nothing
            g_currentApplication = OfficeApps.WORD
        ElseIf TypeOf application Is Excel.Application Then
            g_appWord = Nothing
            g_appExcel = DirectCast(application, Excel.Application)
            g_appPowerPoint = Nothing
            g_currentApplication = OfficeApps.EXCEL
        ElseIf TypeOf application Is PowerPoint.Application Then
            g_appWord = Nothing
            g_appExcel = Nothing
            g_appPowerPoint = DirectCast(application, PowerPoint.Application)
            g_currentApplication = OfficeApps.POWERPOINT
        End If
    End Sub

    ' Entry point where the add-in is loaded
    Sub OnConnection(ByVal application As Object,
                     ByVal connectMode As Extensibility.ext_ConnectMode,
                     ByVal addInInst As Object,
                     ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection
        ' Any exception is swallowed, so a failure here still leaves the add-in loaded, with the
        ' default field values.
        Try
            SetApplicationFields(application)
        Catch e As Exception
        End Try
    End Sub

    Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
    End Sub

    ' Called by the client application just before application shutdown
    Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown
    End Sub

    ' Aimed at add-in's running in COM hosts, that need a programmatic way to force the loading of add-ins
    Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate
    End Sub

    ''' <summary>
    ''' Forces a full collection and then waits for pending finalizers on every disconnect, whatever
    ''' RemoveMode is.
    ''' </summary>
    Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode,
                        ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection

        ' Clean-up unused object
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    Function GetCustomUI(ByVal RibbonID As String) As String Implements Microsoft.Office.Core.IRibbonExtensibility.GetCustomUI
        ' RibbonID is ignored, so every host and ribbon id receives the same XML from the
        ' resources.
        Return My.Resources.Ribbon
    End Function

    ''' <summary>
    ''' Asks with a Yes/No box. On Yes, Environment.FailFast ends the host process at once, without
    ''' running finally blocks or finalizers.
    ''' </summary>
    Function AskCrashApp()
        If DialogResult.Yes = MessageBox.Show("Crash?", getResourceString("IDS_ERROR"), MessageBoxButtons.YesNo, MessageBoxIcon.Warning) Then
            Environment.FailFast("CRASH!")
        End If
    End Function

    ' Triggered when the Ribbon XML is loaded
    Sub OnLoad(ByVal ribbon As Microsoft.Office.Core.IRibbonUI)

        ' Get Office major version
        Select Case g_currentApplication
            ' The Version string is split at its first dot. For 15.0, InStr finds the dot at 3,
            ' Left takes 2 characters, and the result is 15.
            Case OfficeApps.WORD
                g_iAppVersion = CLng(Left(g_appWord.Version, InStr(1, g_appWord.Version, ".") - 1))
                Exit Select
            Case OfficeApps.EXCEL
                g_iAppVersion = CLng(Left(g_appExcel.Version, InStr(1, g_appExcel.Version, ".") - 1))
                Exit Select
            Case OfficeApps.POWERPOINT
                g_iAppVersion = CLng(Left(g_appPowerPoint.Version, InStr(1, g_appPowerPoint.Version, ".") - 1))
                Exit Select
        End Select

        g_currentOffice = OfficeVersions.OFFICE_NOT_KNOWN
        If g_iAppVersion = 15 Then
            If System.Environment.Is64BitOperatingSystem Then
                g_currentOffice = OfficeVersions.OFFICE_2013_X64
            Else
                g_currentOffice = OfficeVersions.OFFICE_2013
            End If
        ElseIf g_iAppVersion = 14 Then
            If System.Environment.Is64BitOperatingSystem Then
                g_currentOffice = OfficeVersions.OFFICE_2010_X64
            Else
                g_currentOffice = OfficeVersions.OFFICE_2010
            End If
        ElseIf g_iAppVersion = 12 Then
            ' Only version 12 probes for the export DLL. For 14 and 15, g_bHasPdfPlugin keeps its
            ' initial True.
            If isSaveAsPdfPluginInstalled(g_iAppVersion) Then
                g_bHasPdfPlugin = True
            Else
                g_bHasPdfPlugin = False
            End If
            g_currentOffice = OfficeVersions.OFFICE_2007
        End If

        ' Only the exact culture names en-US and fr-FR are matched, so fr-CA or fr-BE, for
        ' example, get English.
        Select Case System.Globalization.CultureInfo.CurrentCulture.ToString
            Case "en-US"
                g_systemLocale = JalrivelLanguages.ENGLISH
            Case "fr-FR"
                g_systemLocale = JalrivelLanguages.FRENCH
            Case Else
                g_systemLocale = JalrivelLanguages.ENGLISH
        End Select

        ' Both results are cached for the session. g_sJalrivelDirectory and
        ' g_jalrivelAppFound feed every signing, settings and profiles button.
        g_bHasInternetConnection = hasInternetConnection()
        g_sJalrivelDirectory = getJalrivelProductDirectory()

    End Sub

    ''' <summary>
    ''' Picks the en_US or fr_FR resource class by g_systemLocale and returns the string for the
    ''' key. A key missing from that resource returns Nothing.
    ''' </summary>
    Function getResourceString(ByVal iStringId) As String
        Dim sStringValue As String
        Select Case g_systemLocale
            Case JalrivelLanguages.ENGLISH
                sStringValue = My.Resources.en_US.ResourceManager.GetString(iStringId, g_resourceCulture)
            Case JalrivelLanguages.FRENCH
                sStringValue = My.Resources.fr_FR.ResourceManager.GetString(iStringId, g_resourceCulture)
            Case Else
                sStringValue = My.Resources.en_US.ResourceManager.GetString(iStringId, g_resourceCulture)
        End Select
        Return sStringValue
    End Function

    ''' <summary>
    ''' Captures the active document of the current host into its field, proposes the document's
    ''' name and folder in the save dialog, and exports on OK.
    ''' </summary>
    Sub saveAsPdfMain()

        Dim strFileName As String = "Document"
        Dim strInitialDir As String = ""
        Dim iPos As Integer = -1

        ' Or does not short-circuit, so the DLL check runs on every click even when the flag is
        ' already True.
        If g_bHasPdfPlugin = True Or isSaveAsPdfPluginInstalled(g_iAppVersion) Then
            Select Case g_currentApplication
                Case OfficeApps.WORD
                    g_jalrivelWordCurrentDocument = g_appWord.ActiveDocument
                    strFileName = g_jalrivelWordCurrentDocument.Name
                    ' Keeps everything up to and including the last backslash. For
                    ' C:\Docs\Report.docx, Len is 19 and InStrRev is 8, so Mid returns 8
                    ' characters, C:\Docs\. An unsaved document whose FullName has no backslash
                    ' yields an empty string.
                    strInitialDir = Mid(g_jalrivelWordCurrentDocument.FullName, 1, Len(g_jalrivelWordCurrentDocument.FullName) - (Len(g_jalrivelWordCurrentDocument.FullName) - InStrRev(g_jalrivelWordCurrentDocument.FullName, "\", -1, vbTextCompare)))
                    Exit Select
                Case OfficeApps.EXCEL
                    g_jalrivelExcelCurrentDocument = g_appExcel.ActiveWorkbook
                    strFileName = g_jalrivelExcelCurrentDocument.Name
                    strInitialDir = Mid(g_jalrivelExcelCurrentDocument.FullName, 1, Len(g_jalrivelExcelCurrentDocument.FullName) - (Len(g_jalrivelExcelCurrentDocument.FullName) - InStrRev(g_jalrivelExcelCurrentDocument.FullName, "\", -1, vbTextCompare)))
                    Exit Select
                Case OfficeApps.POWERPOINT
                    g_jalrivelPowerPointCurrentDocument = g_appPowerPoint.ActivePresentation
                    strFileName = g_jalrivelPowerPointCurrentDocument.Name
                    strInitialDir = Mid(g_jalrivelPowerPointCurrentDocument.FullName, 1, Len(g_jalrivelPowerPointCurrentDocument.FullName) - (Len(g_jalrivelPowerPointCurrentDocument.FullName) - InStrRev(g_jalrivelPowerPointCurrentDocument.FullName, "\", -1, vbTextCompare)))
                    Exit Select
            End Select

            ' Because Nothing is 0 for an Integer, the test reads iPos <> 0. For Report.docx, iPos
            ' is 7 and Len is 11, and 11 - (11 - 7) - 1 = 6 gives Report. A name without a dot is
            ' kept as it is.
            iPos = InStrRev(strFileName, ".")
            If iPos <> Nothing Then
                strFileName = Left(strFileName, Len(strFileName) - (Len(strFileName) - iPos) - 1)
            End If

            g_jalrivelSaveFileDialog.InitialDirectory = strInitialDir
            g_jalrivelSaveFileDialog.Filter = "PDF files (*.pdf)|*.pdf"
            g_jalrivelSaveFileDialog.FilterIndex = 1
            ' RestoreDirectory makes the dialog put the process's current directory back after it
            ' closes.
            g_jalrivelSaveFileDialog.RestoreDirectory = True
            g_jalrivelSaveFileDialog.FileName = strFileName + ".pdf"

            ' g_sDocFullPath is the hand-off to the OnAction handlers. It is set on OK before
            ' exporting and set to Nothing on cancel or a failed export so the handlers stop.
            If DialogResult.OK = g_jalrivelSaveFileDialog.ShowDialog() Then
                g_sDocFullPath = g_jalrivelSaveFileDialog.FileName

                ' Export the document to PDF
                saveAsPdfFromCurrentFile(g_jalrivelSaveFileDialog.FileName)
            Else
                ' User pressed cancel in Save As File window
                g_sDocFullPath = Nothing
            End If
        Else
            saveAsPdfPluginMissingWarning()
        End If
    End Sub

    Sub runApplicationSettings()
        Try
            ' Chr(34) quotes the DLL path so a directory with spaces stays one argument, and
            ' the entry point follows the comma. Depends on g_sJalrivelDirectory being found
            ' in OnLoad.
            Process.Start("RunDll32", Chr(34) & g_sJalrivelDirectory & "\TelvoviaUI.dll" & Chr(34) & ",ManagePrefsEntry")
        Catch ex As System.Exception
            MessageBox.Show(ex.Message, getResourceString("IDS_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Same command line as runApplicationSettings, but it calls the ManageProfsEntry entry point.
    ''' </summary>
    Sub runApplicationProfiles()
        Try
            Process.Start("RunDll32", Chr(34) & g_sJalrivelDirectory & "\TelvoviaUI.dll" & Chr(34) & ",ManageProfsEntry")
        Catch ex As System.Exception
            MessageBox.Show(ex.Message, getResourceString("IDS_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the command line as an operation digit, the quoted PDF path, then g_sDocHttpLink.
    ''' Example: TIMESTAMP_DOCUMENT with C:\Docs\Report.pdf gives 2"C:\Docs\Report.pdf". SAVE_AS_PDF
    ''' sends the quoted path with no digit. The path is read from g_sDocFullPath, and each start
    ''' failure shows a message.
    ''' </summary>
    Sub runApplicationWithParameters(iApplication As JalrivelProduct, iOperation As JalrivelOperation, sFilePath As String)
        Select Case iOperation
            Case JalrivelOperation.SAVE_AS_PDF
                Try
                    Select Case iApplication
                        Case JalrivelProduct.JALRIVEL_EXECUTIVE
                            Process.Start(g_sJalrivelDirectory & "\Jalrivel Executive.exe", Chr(34) & g_sDocFullPath & Chr(34) & g_sDocHttpLink)
                        Case JalrivelProduct.JALRIVEL_ESSENTIAL
                            Process.Start(g_sJalrivelDirectory & "\Jalrivel Essential.exe", Chr(34) & g_sDocFullPath & Chr(34) & g_sDocHttpLink)
                        Case JalrivelProduct.JALRIVEL_READER
                            ' The reader executable is started with an empty argument string in
                            ' every operation, so it receives neither the path nor a code.
                            Process.Start(g_sJalrivelDirectory & "\Jalrivel Reader.exe", "")
                    End Select
                Catch ex As System.Exception
                    MessageBox.Show(ex.Message, getResourceString("IDS_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End Try
                Exit Select
            Case JalrivelOperation.SIGN_DOCUMENT
                Try
                    ' 1 for signature
                    Select Case iApplication
                        Case JalrivelProduct.JALRIVEL_EXECUTIVE
                            Process.Start(g_sJalrivelDirectory & "\Jalrivel Executive.exe", "1" & Chr(34) & g_sDocFullPath & Chr(34) & g_sDocHttpLink)
                        Case JalrivelProduct.JALRIVEL_ESSENTIAL
                            Process.Start(g_sJalrivelDirectory & "\Jalrivel Essential.exe", "1" & Chr(34) & g_sDocFullPath & Chr(34) & g_sDocHttpLink)
                        Case JalrivelProduct.JALRIVEL_READER
                            Process.Start(g_sJalrivelDirectory & "\Jalrivel Reader.exe", "")
                    End Select
                Catch ex As System.Exception
                    MessageBox.Show(ex.Message, getResourceString("IDS_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End Try
                Exit Select
            Case JalrivelOperation.SIGN_AND_TIMESTAMP_DOCUMENT
                Try
                    Select Case iApplication
                        Case JalrivelProduct.JALRIVEL_EXECUTIVE
                            Process.Start(g_sJalrivelDirectory & "\Jalrivel Executive.exe", "3" & Chr(34) & g_sDocFullPath & Chr(34) & g_sDocHttpLink)
                        Case JalrivelProduct.JALRIVEL_ESSENTIAL
                            Process.Start(g_sJalrivelDirectory & "\Jalrivel Essential.exe", "3" & Chr(34) & g_sDocFullPath & Chr(34) & g_sDocHttpLink)
                        Case JalrivelProduct.JALRIVEL_READER
                            Process.Start(g_sJalrivelDirectory & "\Jalrivel Reader.exe", "")
                    End Select
                Catch ex As System.Exception
                    MessageBox.Show(ex.Message, getResourceString("IDS_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End Try
                Exit Select
            Case JalrivelOperation.TIMESTAMP_DOCUMENT
                Try
                    Select Case iApplication
                        Case JalrivelProduct.JALRIVEL_EXECUTIVE
                            Process.Start(g_sJalrivelDirectory & "\Jalrivel Executive.exe", "2" & Chr(34) & g_sDocFullPath & Chr(34) & g_sDocHttpLink)
                        Case JalrivelProduct.JALRIVEL_ESSENTIAL
                            Process.Start(g_sJalrivelDirectory & "\Jalrivel Essential.exe", "2" & Chr(34) & g_sDocFullPath & Chr(34) & g_sDocHttpLink)
                        Case JalrivelProduct.JALRIVEL_READER
                            Process.Start(g_sJalrivelDirectory & "\Jalrivel Reader.exe", "")
                    End Select
                Catch ex As System.Exception
                    MessageBox.Show(ex.Message, getResourceString("IDS_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End Try
                Exit Select
            Case JalrivelOperation.CERTIFY_DOCUMENT
                Try
                    Select Case iApplication
                        Case JalrivelProduct.JALRIVEL_EXECUTIVE
                            Process.Start(g_sJalrivelDirectory & "\Jalrivel Executive.exe", "4" & Chr(34) & g_sDocFullPath & Chr(34) & g_sDocHttpLink)
                        Case JalrivelProduct.JALRIVEL_ESSENTIAL
                            Process.Start(g_sJalrivelDirectory & "\Jalrivel Essential.exe", "4" & Chr(34) & g_sDocFullPath & Chr(34) & g_sDocHttpLink)
                        Case JalrivelProduct.JALRIVEL_READER
                            Process.Start(g_sJalrivelDirectory & "\Jalrivel Reader.exe", "")
                    End Select
                Catch ex As System.Exception
                    MessageBox.Show(ex.Message, getResourceString("IDS_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End Try
                Exit Select
            Case JalrivelOperation.CERTIFY_AND_TIMESTAMP_DOCUMENT
                Try
                    Select Case iApplication
                        Case JalrivelProduct.JALRIVEL_EXECUTIVE
                            Process.Start(g_sJalrivelDirectory & "\Jalrivel Executive.exe", "5" & Chr(34) & g_sDocFullPath & Chr(34) & g_sDocHttpLink)
                        Case JalrivelProduct.JALRIVEL_ESSENTIAL
                            Process.Start(g_sJalrivelDirectory & "\Jalrivel Essential.exe", "5" & Chr(34) & g_sDocFullPath & Chr(34) & g_sDocHttpLink)
                        Case JalrivelProduct.JALRIVEL_READER
                            Process.Start(g_sJalrivelDirectory & "\Jalrivel Reader.exe", "")
                    End Select
                Catch ex As System.Exception
                    MessageBox.Show(ex.Message, getResourceString("IDS_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End Try
                Exit Select
        End Select
    End Sub

    Sub OnActionSaveAsPDF(control As Microsoft.Office.Core.IRibbonControl)
        ' The Id test ties this callback to one control, so binding it to any other control does
        ' nothing.
        If control.Id = "JalrivelSaveAsPDFButton" Then
            saveAsPdfMain()

            ' saveAsPdfMain sets g_sDocFullPath to Nothing when the dialog is cancelled or the
            ' export fails, and that stops the handler before the signing product is started.
            If g_sDocFullPath Is Nothing Then
                Return
            End If
            runApplicationWithParameters(g_jalrivelAppFound, JalrivelOperation.SAVE_AS_PDF, g_sDocFullPath)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as OnActionSaveAsPDF, ending with operation code 1 on the command line.
    ''' </summary>
    Sub OnActionSign(control As Microsoft.Office.Core.IRibbonControl)
        If control.Id = "JalrivelSignButton" Then
            saveAsPdfMain()

            If g_sDocFullPath Is Nothing Then
                Return
            End If
            runApplicationWithParameters(g_jalrivelAppFound, JalrivelOperation.SIGN_DOCUMENT, g_sDocFullPath)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as OnActionSaveAsPDF, ending with operation code 3 on the command line.
    ''' </summary>
    Sub OnActionSignAndTimestamp(control As Microsoft.Office.Core.IRibbonControl)
        If control.Id = "JalrivelSignAndTimestampButton" Then
            saveAsPdfMain()

            If g_sDocFullPath Is Nothing Then
                Return
            End If
            runApplicationWithParameters(g_jalrivelAppFound, JalrivelOperation.SIGN_AND_TIMESTAMP_DOCUMENT, g_sDocFullPath)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as OnActionSaveAsPDF, ending with operation code 2 on the command line.
    ''' </summary>
    Sub OnActionTimestamp(control As Microsoft.Office.Core.IRibbonControl)
        If control.Id = "JalrivelTimestampButton" Then
            saveAsPdfMain()

            If g_sDocFullPath Is Nothing Then
                Return
            End If
            runApplicationWithParameters(g_jalrivelAppFound, JalrivelOperation.TIMESTAMP_DOCUMENT, g_sDocFullPath)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as OnActionSaveAsPDF, ending with operation code 4 on the command line.
    ''' </summary>
    Sub OnActionCertify(control As Microsoft.Office.Core.IRibbonControl)
        If control.Id = "JalrivelCertifyButton" Then
            saveAsPdfMain()

            If g_sDocFullPath Is Nothing Then
                Return
            End If
            runApplicationWithParameters(g_jalrivelAppFound, JalrivelOperation.CERTIFY_DOCUMENT, g_sDocFullPath)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as OnActionSaveAsPDF, ending with operation code 5 on the command line.
    ''' </summary>
    Sub OnActionCertifyAndTimestamp(control As Microsoft.Office.Core.IRibbonControl)
        If control.Id = "JalrivelCertifyAndTimestampButton" Then
            saveAsPdfMain()

            If g_sDocFullPath Is Nothing Then
                Return
            End If
            runApplicationWithParameters(g_jalrivelAppFound, JalrivelOperation.CERTIFY_AND_TIMESTAMP_DOCUMENT, g_sDocFullPath)
        End If
    End Sub

    ''' <summary>
    ''' Settings and profiles run no export and do not read g_jalrivelAppFound. They depend only on
    ''' g_sJalrivelDirectory.
    ''' </summary>
    Sub OnActionSettings(control As Microsoft.Office.Core.IRibbonControl)
        If control.Id = "JalrivelSettingsButton" Then
            runApplicationSettings()
        End If
    End Sub

    Sub OnActionProfiles(control As Microsoft.Office.Core.IRibbonControl)
        If control.Id = "JalrivelProfilesButton" Then
            runApplicationProfiles()
        End If
    End Sub

    Sub OnActionAbout(control As Microsoft.Office.Core.IRibbonControl)
        If control.Id = "JalrivelAboutButton" Then

            ' Operating System Version
            Dim osVersionStr As String = Nothing
            ' Architecture
            Dim archString As String = Nothing
            ' Office Architecture
            Dim officeArchString As String = Nothing
            ' Office Host Application
            Dim officeHostString As String = Nothing

            osVersionStr = Environment.OSVersion.VersionString

            ' This is the operating system's bitness. The host's own bitness is measured
            ' separately below.
            If System.Environment.Is64BitOperatingSystem Then
                archString = "x64"
            Else
                archString = "x86"
            End If

            ' IntPtr.Size is 8 in a 64-bit process, and the add-in runs inside the host, so this
            ' gives the host's bitness.
            If System.IntPtr.Size = 8 Then
                officeArchString = "x64"
            Else
                officeArchString = "x86"
            End If

            Select Case g_currentOffice
                Case OfficeVersions.OFFICE_NOT_KNOWN
                Case OfficeVersions.OFFICE_2007
                Case OfficeVersions.OFFICE_2010
                Case OfficeVersions.OFFICE_2010_X64
                Case OfficeVersions.OFFICE_2013
                Case OfficeVersions.OFFICE_2013_X64
            End Select

            Select Case g_currentApplication
                Case OfficeApps.WORD
                    officeHostString = "Word"
                    Exit Select
                Case OfficeApps.EXCEL
                    officeHostString = "Excel"
                    Exit Select
                Case OfficeApps.POWERPOINT
                    officeHostString = "PowerPoint"
                    Exit Select
                Case Else
                    officeHostString = "Unknown"
            End Select

            ' String.Format fills the placeholders in this order: 0 newline, 1 name, 2 add-in
            ' version, 3 description, 4 OS version, 5 OS architecture, 6 host product version, 7
            ' host name, 8 host architecture.
            MessageBox.Show(
                String.Format(getResourceString("IDS_ABOUT_FORMAT"),
                          vbNewLine,
                          getResourceString("IDS_ABOUT_NAME"),
                          My.Application.Info.Version.ToString(),
                          getResourceString("IDS_ABOUT_DESCRIPTION"),
                          osVersionStr,
                          archString,
                          System.Diagnostics.Process.GetCurrentProcess.MainModule.FileVersionInfo.ProductVersion,
                          officeHostString,
                          officeArchString),
                          getResourceString("IDS_ABOUT_BUTTON_LABEL") + "...",
                          MessageBoxButtons.OK,
                          MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Ribbon label callbacks. Each returns the localized text for its key and ignores control, so
    ''' the labels follow g_systemLocale.
    ''' </summary>
    Function OnActionSaveAsPDFLabel(control As Microsoft.Office.Core.IRibbonControl) As String
        Return getResourceString("IDS_SAVE_AS_PDF_LABEL")
    End Function

    Function OnActionSignLabel(control As Microsoft.Office.Core.IRibbonControl) As String
        Return getResourceString("IDS_SIGN_BUTTON_LABEL")
    End Function

    Function OnActionSignAndTimestampLabel(control As Microsoft.Office.Core.IRibbonControl) As String
        Return getResourceString("IDS_SIGN_AND_TIMESTAMP_BUTTON_LABEL")
    End Function

    Function OnActionTimestampLabel(control As Microsoft.Office.Core.IRibbonControl) As String
        Return getResourceString("IDS_TIMESTAMP_BUTTON_LABEL")
    End Function

    Function OnActionCertifyLabel(control As Microsoft.Office.Core.IRibbonControl) As String
        Return getResourceString("IDS_CERTIFY_BUTTON_LABEL")
    End Function

    Function OnActionCertifyAndTimestampLabel(control As Microsoft.Office.Core.IRibbonControl) As String
        Return getResourceString("IDS_CERTIFY_AND_TIMESTAMP_BUTTON_LABEL")
    End Function

    Function OnActionSettingsLabel(control As Microsoft.Office.Core.IRibbonControl) As String
        Return getResourceString("IDS_SETTINGS_BUTTON_LABEL")
    End Function

    Function OnActionProfilesLabel(control As Microsoft.Office.Core.IRibbonControl) As String
        Return getResourceString("IDS_PROFILES_BUTTON_LABEL")
    End Function

    Function OnActionAboutLabel(control As Microsoft.Office.Core.IRibbonControl) As String
        Return getResourceString("IDS_ABOUT_BUTTON_LABEL")
    End Function

    ''' <summary>
    ''' Group labels come from the same resources as the button labels.
    ''' </summary>
    Function OnActionGroupSignatureLabel(control As Microsoft.Office.Core.IRibbonControl) As String
        Return getResourceString("IDS_GROUP_SIGTOOLS")
    End Function

    Function OnActionGroupSettingsLabel(control As Microsoft.Office.Core.IRibbonControl) As String
        Return getResourceString("IDS_GROUP_SETTINGS")
    End Function

End Class
