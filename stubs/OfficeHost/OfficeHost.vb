' Stand-in for the Office host program (Word, Excel or PowerPoint): it opens one document, loads the add-in
' by its ProgId as Office does, shows the ribbon XML that the add-in returns as a window, and calls the
' add-in's callbacks by the names that the XML gives.
' Usage: OfficeHost.exe <Word|Excel|PowerPoint> <document path> [version, "15.0" when left out]
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Extensibility
Imports Microsoft.Office.Core

Public Module OfficeHost

    ' The control that Office hands to a ribbon callback
    Public Class RibbonControl
        Implements IRibbonControl

        Public ReadOnly Property Id As String Implements IRibbonControl.Id

        Sub New(id As String)
            Me.Id = id
        End Sub
    End Class

    ' The ribbon that Office hands to the onLoad callback
    Class RibbonUI
        Implements IRibbonUI
    End Class

    Sub Main(args As String())
        Dim sVersion As String = If(args.Length > 2, args(2), "15.0")
        Dim sDocument As String = System.IO.Path.GetFullPath(args(1))
        Dim application As Object
        Select Case args(0)
            Case "Word"
                application = New Microsoft.Office.Interop.Word.Application(sDocument, sVersion)
            Case "Excel"
                application = New Microsoft.Office.Interop.Excel.Application(sDocument, sVersion)
            Case "PowerPoint"
                application = New Microsoft.Office.Interop.PowerPoint.Application(sDocument, sVersion)
            Case Else
                Console.Error.WriteLine("Unknown host: " & args(0) & " (Word, Excel or PowerPoint)")
                Return
        End Select

        Dim custom As Array = New Object() {}
        Dim addIn As Object = CreateObject("FenmeRa.Connect")
        DirectCast(addIn, IDTExtensibility2).OnConnection(application, ext_ConnectMode.ext_cm_Startup, Nothing, custom)
        ' Passes Microsoft.Word, Microsoft.Excel or Microsoft.PowerPoint as the RibbonID, where
        ' Office passes an id such as Microsoft.Word.Document.
        Dim customUI As XElement = XElement.Parse(DirectCast(addIn, IRibbonExtensibility).GetCustomUI("Microsoft." & args(0)))
        Dim ns As XNamespace = customUI.Name.Namespace
        CallByName(addIn, customUI.@onLoad, CallType.Method, New RibbonUI())
        DirectCast(addIn, IDTExtensibility2).OnStartupComplete(custom)

        Dim window As New Form With {.Text = args(0) & " - " & System.IO.Path.GetFileName(sDocument),
            .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink}
        Dim ribbon As New FlowLayoutPanel With {.AutoSize = True, .WrapContents = False}
        window.Controls.Add(ribbon)
        ' Shows only each group's direct buttons, through their getLabel, onAction and image
        ' attributes; Office also shows tabs, other control types and static label attributes.
        For Each group As XElement In customUI.Descendants(ns + "group")
            Dim box As New GroupBox With {.AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink,
                .Text = CallByName(addIn, group.@getLabel, CallType.Method, New RibbonControl(group.@id))}
            Dim buttons As New FlowLayoutPanel With {.AutoSize = True, .WrapContents = False, .Location = New Point(6, 20)}
            box.Controls.Add(buttons)
            ribbon.Controls.Add(box)
            For Each element As XElement In group.Elements(ns + "button")
                Dim control As New RibbonControl(element.@id)
                Dim sOnAction As String = element.@onAction
                Dim button As New Button With {.Size = New Size(120, 64), .TextImageRelation = TextImageRelation.ImageAboveText,
                    .Text = CallByName(addIn, element.@getLabel, CallType.Method, control)}
                Try
                    Dim picture As Object = CallByName(addIn, customUI.@loadImage, CallType.Method, element.@image)
                    button.Image = Image.FromHbitmap(New IntPtr(CLng(picture.Handle)))
                Catch ex As Exception
                    Console.WriteLine("No image for " & element.@id & ": " & ex.Message)
                End Try
                AddHandler button.Click,
                    Sub()
                        Try
                            CallByName(addIn, sOnAction, CallType.Method, control)
                        Catch ex As Exception
                            Console.WriteLine(sOnAction & " failed: " & ex.ToString())
                        End Try
                    End Sub
                buttons.Controls.Add(button)
            Next
        Next
        AddHandler window.FormClosed,
            Sub()
                DirectCast(addIn, IDTExtensibility2).OnBeginShutdown(custom)
                DirectCast(addIn, IDTExtensibility2).OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, custom)
            End Sub
        System.Windows.Forms.Application.Run(window)
    End Sub

End Module
