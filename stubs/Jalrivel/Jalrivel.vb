' Stand-in for the Jalrivel signing product. The same program is built as "Jalrivel Essential.exe",
' "Jalrivel Executive.exe", "Jalrivel Reader.exe" and, for the RunDll32 stand-in, "TelvoviaUI.exe". It signs
' nothing: it reports which product was asked for which operation on which file, on the console and as one
' line appended to Jalrivel.log in its folder.
Module Jalrivel

    ' The digit that the add-in sends before the quoted PDF path
    ReadOnly OPERATIONS As String() = {"save", "sign", "timestamp", "sign and timestamp", "certify", "certify and timestamp"}

    Sub Main(args As String())
        ' Mono keeps the \ of a path that the add-in wrote Windows' way
        Dim sProgram As String = Reflection.Assembly.GetEntryAssembly().Location.Replace("\", "/")
        Dim sArgument As String = String.Join(" ", args)
        Dim sReport As String
        If sArgument.EndsWith(",ManagePrefsEntry") OrElse sArgument.EndsWith(",ManageProfsEntry") Then
            ' RunDll32's form: <folder>\TelvoviaUI.dll,<entry>
            Dim sDll As String = sArgument.Substring(0, sArgument.LastIndexOf(","c)).Replace("\", "/")
            sReport = "opened its " & If(sArgument.EndsWith("ManagePrefsEntry"), "preferences", "profiles") &
                      " from " & IO.Path.GetDirectoryName(sDll)
        ElseIf sArgument = "" Then
            sReport = "started with no document"
        Else
            Dim iOperation As Integer = 0
            If Char.IsDigit(sArgument(0)) Then
                iOperation = Val(sArgument(0))
                sArgument = sArgument.Substring(1)
            End If
            sReport = OPERATIONS(iOperation) & " " & sArgument & If(isPdf(sArgument), " (a PDF)", " (not a PDF)")
        End If
        Dim sLine As String = IO.Path.GetFileNameWithoutExtension(sProgram) & ": " & sReport
        Console.WriteLine(sLine)
        IO.File.AppendAllText(IO.Path.Combine(IO.Path.GetDirectoryName(sProgram), "Jalrivel.log"), sLine & vbLf)
    End Sub

    Function isPdf(sPath As String) As Boolean
        If Not IO.File.Exists(sPath) Then
            Return False
        End If
        Dim header(4) As Byte
        Using file As IO.FileStream = IO.File.OpenRead(sPath)
            file.Read(header, 0, 5)
        End Using
        Return Text.Encoding.ASCII.GetString(header) = "%PDF-"
    End Function

End Module
