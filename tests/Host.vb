Imports System.Windows.Forms
Imports System.Xml.Linq
Imports OfficeHost

' Does Office's part for the tests: opens a document in a host stand-in, joins the add-in to it as Office does,
' clicks its ribbon buttons, answers the dialogs it opens, and reads what the signing product's stand-in did.
Module Host

    ReadOnly Root As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../.."))
    ReadOnly Registry As String = IO.Path.Combine(IO.Path.GetTempPath(), "FenmeRa.Tests.registry")
    ReadOnly Property ProductFolder As String = IO.Path.Combine(Root, "stubs/Jalrivel/bin/Debug/net48")
    ' Where the product's stand-in writes what it was asked
    ReadOnly Property ProductLog As String = IO.Path.Combine(ProductFolder, "Jalrivel.log")
    ReadOnly Property Documents As String = IO.Path.Combine(IO.Path.GetTempPath(), "FenmeRa.Tests")

    Sub New()
        ' Mono reads its registry from here from the first registry call on: never the machine's
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Registry)
        Environment.SetEnvironmentVariable("PATH", IO.Path.Combine(Root, "stubs/RunDll32") & ":" & Environment.GetEnvironmentVariable("PATH"))
    End Sub

    ''' <summary>
    ''' Installs the product's stand-in (none when product is Nothing; without its Install key when installKey
    ''' is False, as an uninstall can leave it), opens the document in the host's stand-in, creates the add-in
    ''' by its ProgId and calls OnConnection and the ribbon's OnLoad.
    ''' </summary>
    Function Load(host As String, Optional version As String = "15.0", Optional product As String = "Essential",
                  Optional document As String = "Report.docx", Optional installKey As Boolean = True) As Connect
        If product IsNot Nothing Then
            Process.Start("sh", """" & IO.Path.Combine(Root, "stubs/Jalrivel/install") & """ " & product).WaitForExit()
            If Not installKey Then
                IO.Directory.Delete(IO.Path.Combine(Registry, "LocalMachine/software/wow6432node/jalrivel/jalrivel " & product.ToLower(), "1.0/install"), True)
            End If
        ElseIf IO.Directory.Exists(Registry) Then
            IO.Directory.Delete(Registry, True)
        End If
        IO.File.Delete(ProductLog)
        If IO.Directory.Exists(Documents) Then
            IO.Directory.Delete(Documents, True)
        End If
        IO.Directory.CreateDirectory(Documents)
        Dim application As Object = Activator.CreateInstance(
            Type.GetType("Microsoft.Office.Interop." & host & ".Application, Office"), IO.Path.Combine(Documents, document), version)
        Dim addIn As Connect = CreateObject("FenmeRa.Connect")
        addIn.OnConnection(application, Extensibility.ext_ConnectMode.ext_cm_Startup, Nothing, New Object() {})
        addIn.OnLoad(Nothing)
        Return addIn
    End Function

    ' Calls a button's onAction callback with the button's id, as Office does on a click
    Sub Click(addIn As Connect, onAction As String)
        Dim button As XElement = XElement.Parse(addIn.GetCustomUI("")).Descendants().First(Function(e) e.@onAction = onAction)
        CallByName(addIn, onAction, CallType.Method, New RibbonControl(button.@id))
    End Sub

    ''' <summary>
    ''' Runs the action and answers the modal dialogs that it opens, in their order, each by its button of
    ''' that text; a path answers the save dialog with that file name. A dialog beyond the answers is
    ''' cancelled. Returns each dialog as "caption: message", or for the save dialog the name it proposed.
    ''' </summary>
    Function Answering(action As Action, ParamArray answers As String()) As List(Of String)
        Dim dialogs As New List(Of String)
        Dim answered As New HashSet(Of Form)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                For Each form As Form In Application.OpenForms.Cast(Of Form).ToList()
                    If Not form.Modal OrElse Not answered.Add(form) Then Continue For
                    Dim buttons As List(Of Control) = All(form).Where(Function(c) TypeOf c Is Button).ToList()
                    Dim fileName As Control = All(form).FirstOrDefault(Function(c) TypeOf c Is ComboBox AndAlso c.Text.EndsWith(".pdf"))
                    Dim message = form.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                    dialogs.Add(form.Text & ": " & If(message IsNot Nothing, message.GetValue(form), fileName?.Text))
                    Dim answer As String = If(dialogs.Count <= answers.Length, answers(dialogs.Count - 1), "Cancel")
                    If answer.Contains("/") Then
                        fileName.Text = answer
                        answer = "Save"
                    End If
                    Dim chosen As Control = buttons.FirstOrDefault(Function(b) b.Text = answer)
                    Dim clicked As Button = DirectCast(If(chosen, buttons.First(Function(b) {"Cancel", "No", "OK"}.Contains(b.Text))), Button)
                    ' Later, so that a dialog that the click opens is answered in turn
                    form.BeginInvoke(New MethodInvoker(AddressOf clicked.PerformClick))
                Next
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        Return dialogs
    End Function

    Function All(control As Control) As IEnumerable(Of Control)
        Return control.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(All(c)))
    End Function

    ' The line that the product's stand-in wrote, once it has (it runs as a process of its own)
    Function Reported() As String
        For i As Integer = 1 To 100
            If IO.File.Exists(ProductLog) Then
                Return IO.File.ReadAllText(ProductLog).Trim()
            End If
            Threading.Thread.Sleep(100)
        Next
        Return Nothing
    End Function

End Module
