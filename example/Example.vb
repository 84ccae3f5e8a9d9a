' The host's part: starts the add-in in the stand-in Microsoft Project, the way Project would.
'   Example.exe PLAN [TAG...]
' PLAN is a plan file (a missing file gives a new empty plan of that name; "-" opens none). With no
' TAG it prints the ClearQuest menu the add-in built; each TAG (ClearQuestSynchronize,
' ClearQuestExport, ClearQuestImport, ClearQuestMapping, ClearQuestUpdate, ClearQuestLink) clicks
' the button with that tag. Then the add-in is shut down and the plan is written back to its file.

''' <summary>What the host passes as the add-in instance; the add-in reads its ProgId (late-bound).</summary>
Public Class AddInInstance
    Public ReadOnly Property ProgId() As String
        Get
            Return "CQMSPInt.Connect"
        End Get
    End Property
End Class

Module Program

    <STAThread>
    Sub Main(ByVal args() As String)
        If args.Length < 1 Then
            Console.Error.WriteLine("usage: Example.exe PLAN [TAG...]   (PLAN - opens no plan)")
            Environment.ExitCode = 2
            Return
        End If

        Dim app As New MSProject.Application()
        If args(0) <> "-" Then
            Try
                app.FileOpen(args(0))
            Catch ex As Exception
                Console.Error.WriteLine(ex.Message)
                Environment.ExitCode = 2
                Return
            End Try
        End If

        ' Under Mono a dialog that closes itself with Hide leaves the window below it disabled; the
        ' host enables the topmost window again, as Windows does.
        Dim enabler As New System.Windows.Forms.Timer With {.Interval = 250}
        AddHandler enabler.Tick, Sub()
                                     Dim forms(System.Windows.Forms.Application.OpenForms.Count - 1) As System.Windows.Forms.Form
                                     CType(System.Windows.Forms.Application.OpenForms, ICollection).CopyTo(forms, 0)
                                     If forms.Length > 0 AndAlso Not forms(forms.Length - 1).Enabled Then forms(forms.Length - 1).Enabled = True
                                 End Sub
        enabler.Start()

        Dim addIn As New CQMSPInt.Connect()
        Dim custom As Array = New Object() {}
        addIn.OnConnection(app, AddInDesignerObjects.ext_ConnectMode.ext_cm_Startup, New AddInInstance(), custom)
        addIn.OnStartupComplete(custom)

        Dim tools As Office.CommandBar = app.CommandBars.Item("Tools")
        If args.Length = 1 Then
            Dim menu As Office.CommandBarControl = tools.FindControl(, , "ClearQuest")
            If menu Is Nothing Then
                Console.WriteLine("(no ClearQuest menu)")
                Environment.ExitCode = 1
            Else
                PrintControl(menu, "")
            End If
        End If
        For i As Integer = 1 To args.Length - 1
            Dim tag As String = args(i)
            Dim button As Office.CommandBarButton = TryCast(tools.FindControl(Office.MsoControlType.msoControlButton, , tag), Office.CommandBarButton)
            If button Is Nothing Then
                Console.Error.WriteLine("no button tagged " & tag)
                Environment.ExitCode = 1
            Else
                button.Execute()
            End If
        Next

        addIn.OnBeginShutdown(custom)
        addIn.OnDisconnection(AddInDesignerObjects.ext_DisconnectMode.ext_dm_HostShutdown, custom)
        If app.ActiveProject IsNot Nothing Then app.ActiveProject.SaveAs()
    End Sub

    ''' <summary>Prints a menu entry and, for a popup, its entries one step further in.</summary>
    Private Sub PrintControl(ByVal ctrl As Office.CommandBarControl, ByVal indent As String)
        Dim button As Office.CommandBarButton = TryCast(ctrl, Office.CommandBarButton)
        If button IsNot Nothing Then
            Console.WriteLine(indent & button.Caption & "  [tag " & button.Tag & ", action " & button.OnAction & "]")
        Else
            Console.WriteLine(indent & ctrl.Caption & "  [tag " & ctrl.Tag & "]")
            For Each child As Office.CommandBarControl In CType(ctrl, Office.CommandBarPopup).Controls
                PrintControl(child, indent & "    ")
            Next
        End If
    End Sub

End Module
