' The add-in loaded and unloaded by the host, and the menu it builds.
Public Class MenuTests

    ''' <summary>
    ''' Building the host loads the add-in, which adds a ClearQuest popup to the Tools bar holding
    ''' four commands, the last of them an Admin submenu.
    ''' </summary>
    <Fact>
    Public Sub OnConnectionBuildsTheClearQuestMenu()
        Using host As New Host(Host.Plan("Design", "Build", "Test"))
            ' FindControl's third argument is the tag, so the popup is found by its tag rather
            ' than its caption.
            Dim popup = CType(host.App.CommandBars.Item("Tools").FindControl(, , "ClearQuest"), Office.CommandBarPopup)
            Assert.Equal("ClearQuest", popup.Caption)
            Dim captions = popup.Controls.Cast(Of Office.CommandBarControl)().Select(Function(c) c.Caption & "/" & c.Tag).ToList()
            Assert.Equal({"Synchronize/ClearQuestSynchronize", "Export/ClearQuestExport", "Import/ClearQuestImport", "Admin/ClearQuestAdmin"}, captions)
            Dim admin = CType(popup.Controls.Cast(Of Office.CommandBarControl)().Last(), Office.CommandBarPopup)
            Assert.Equal({"Mapping", "Update", "Link"}, admin.Controls.Cast(Of Office.CommandBarControl)().Select(Function(c) c.Caption).ToArray())
            ' An OnAction of !<ProgID> routes the button's clicks to that COM add-in.
            Assert.Equal("!<CQMSPInt.Connect>", host.Button("ClearQuestLink").OnAction)
        End Using
    End Sub

    <Fact>
    Public Sub AJobWithNoPlanOpenSaysSo()
        Using host As New Host(Nothing)
            Dim seen = host.Click("ClearQuestExport", DialogDriver.Answer(DialogResult.OK)).Seen
            Assert.Contains("No project plan is open", seen(0))
        End Using
    End Sub

    <Fact>
    Public Sub ShutdownLogsOffEverySession()
        ' No Using block, because the test closes the host itself and then checks the sessions.
        Dim host As New Host(Host.Plan("Design"))
        host.Link()
        Dim cq = CQMSPInt.ClearQuestInterface.cqint_session
        Dim sessions = CType(cq, CCINTSVRLib.ICQApplication).Sessions()
        Assert.True(sessions.Count > 0)
        host.Close()
        ' Closing logs off every session and clears the shared session field.
        Assert.Equal(0, CType(cq, CCINTSVRLib.ICQApplication).Sessions().Count)
        Assert.Null(CQMSPInt.ClearQuestInterface.cqint_session)
    End Sub
End Class
