' ClearQuest > Import: records picked in the record browser become tasks.
Public Class ImportTests

    ' Picks the records with these ids in the record browser and presses OK.
    Private Shared Function Pick(ByVal ParamArray ids() As String) As Func(Of Form, Boolean)
        ' The returned step selects every list entry whose first space-separated word is one of
        ' the IDs; an ID that the browser does not list is simply not selected.
        Return Function(f)
                   Dim list = CType(DialogDriver.Find(f, "lstRecords"), ListBox)
                   For i = 0 To list.Items.Count - 1
                       ' SetSelected adds to the current selection, so several records can be
                       ' picked before OK is pressed.
                       If ids.Contains(CStr(list.Items(i)).Split(" "c)(0)) Then list.SetSelected(i, True)
                   Next
                   CType(DialogDriver.Find(f, "btnOK"), Button).PerformClick()
                   Return True
               End Function
    End Function

    ' A linked plan with parent-child mapping on and task A linked to Activity SAMPL00000004.
    Private Shared Function LinkedHost(ByVal db As XDocument) As Host
        ' A Nothing database makes Host load the sample.
        Dim host As New Host(Host.Plan("A"), db)
        host.Link()
        Dim name = "ClearQuestIntegrationData:ParentChildMapping"
        ' This replaces the mapping property with "Parent,1", the same form used in the export
        ' test, so imported records are placed under their parents.
        host.Project.CustomDocumentProperties(name).Delete()
        host.Project.CustomDocumentProperties.Add(name, False, Office.MsoDocProperties.msoPropertyTypeString, "Parent,1")
        ' A is given record ID SAMPL00000004 and type Activity by hand, so picking that record
        ' again tests the skip for records that are already linked.
        host.Project.Tasks.First().SetField(MSProject.PjField.pjTaskText1, "SAMPL00000004")
        host.Project.Tasks.First().SetField(MSProject.PjField.pjTaskText2, "Activity")
        Return host
    End Function

    <Fact>
    Public Sub ImportMakesTasksFromThePickedRecords()
        ' The child Task SAMPL00000007 comes before its parent SAMPL00000005 in the browser, so it is
        ' imported first; SAMPL00000005's parent is the record task A is linked to.
        Dim db = Host.Sample()
        Dim child = db.Descendants("record").First(Function(r) r.@id = "SAMPL00000007")
        child.Remove()
        ' AddBeforeSelf puts the removed child back directly in front of SAMPL00000005.
        db.Descendants("record").First(Function(r) r.@id = "SAMPL00000005").AddBeforeSelf(child)
        Using host = LinkedHost(db)
            Dim log As String = Nothing
            ' The steps, in order: the record browser, the progress form, the resource form
            ' answered by creating a resource, and the closing message.
            Dim seen = host.Click("ClearQuestImport", Pick("SAMPL00000004", "SAMPL00000005", "SAMPL00000007"),
                DialogDriver.Progress(Sub(f) log = DialogDriver.LogOf(f)),
                DialogDriver.Click("btnCreateResource"), DialogDriver.Answer(DialogResult.OK)).Seen
            Assert.Contains("Record SAMPL00000004 is already linked to task ""A"" and was skipped.", log)
            ' seen(2) is the resource form, which opens because no resource matches the imported
            ' owner.
            Assert.Contains("frmSelectResource: ", seen(2))
            Assert.Contains("New tasks were created in this plan", seen(3))
            Dim tasks = host.Project.Tasks.Cast(Of MSProject.Task)().ToList()
            ' Although the child arrives first, the tasks end up nested under A at levels 2 and 3
            ' through the Parent references.
            Assert.Equal({"A/1", "User documentation/2", "Write installation guide/3"}, tasks.Select(Function(t) t.Name & "/" & t.OutlineLevel))
            ' Replace blanks out A's own ID, so the first row reads empty and only the two new
            ' links remain to compare.
            Assert.Equal({"", "SAMPL00000005", "SAMPL00000007"}, tasks.Select(Function(t) t.GetField(MSProject.PjField.pjTaskText1).Replace("SAMPL00000004", "")))
            Assert.Equal("Task", host.Field("Write installation guide", "pjTaskText2"))
            Assert.Equal("bob", host.Field("Write installation guide", "pjTaskResourceNames"))
            Assert.Equal("bob", host.Field("User documentation", "pjTaskResourceNames"))
            Assert.Equal("2024-03-11 08:00:00", host.Field("User documentation", "pjTaskStart"))
            ' The new task's Text3 packs the owner's checksum and the checksum of its parent
            ' record's ID.
            Assert.StartsWith("owner=" & CQMSPInt.CRC.GenCrc32("bob") & " parent=" & CQMSPInt.CRC.GenCrc32("SAMPL00000005") & " ", host.Field("Write installation guide", "pjTaskText3"))
            Dim plan = XDocument.Load(host.PlanPath)
            ' The plan file on disk already holds three tasks, so the import saved the plan.
            Assert.Equal(3, plan.Descendants("task").Count())
        End Using
    End Sub

    <Fact>
    Public Sub AnOwnerNoResourceMatchesIsMappedCreatedOrCancelled()
        ' Each button runs against its own fresh host, so one choice's resources and tasks cannot
        ' leak into the next.
        For Each choice In {"btnMapResource", "btnCreateResource", "btnCancel"}
            Using host = LinkedHost(Nothing)
                Dim log As String = Nothing
                host.Click("ClearQuestImport", Pick("SAMPL00000007"), DialogDriver.Progress(Sub(f) log = DialogDriver.LogOf(f)),
                    Function(f)
                        ' dave is selected before the button is pressed; only the map choice makes
                        ' use of it.
                        CType(DialogDriver.Find(f, "lbxResources"), ListBox).SelectedItem = "dave"
                        Return DialogDriver.Click(choice)(f)
                    End Function, DialogDriver.Answer(DialogResult.Cancel))
                Dim resources = host.Project.Resources.Cast(Of MSProject.Resource)().Select(Function(r) r.Name)
                Dim task = "Write installation guide"
                Select Case choice
                    Case "btnMapResource"
                        ' Mapping renames dave to bob rather than adding a resource.
                        Assert.Equal({"alice", "bob"}, resources)
                        Assert.Equal("bob", host.Field(task, "pjTaskResourceNames"))
                    Case "btnCreateResource"
                        ' Creating adds bob at the end of the list and leaves dave in place.
                        Assert.Equal({"alice", "dave", "bob"}, resources)
                        Assert.Equal("bob", host.Field(task, "pjTaskResourceNames"))
                    Case Else
                        ' The record's fields are skipped, but the task stays linked.
                        Assert.Equal({"alice", "dave"}, resources)
                        Assert.Contains("The owner could not be imported", log)
                        Dim t = host.Project.Tasks.Cast(Of MSProject.Task)().Last()
                        ' The name is empty because the headline was skipped along with the other
                        ' fields.
                        Assert.Equal({"SAMPL00000007", "Task", ""}, {t.GetField(MSProject.PjField.pjTaskText1), t.GetField(MSProject.PjField.pjTaskText2), t.Name})
                        Assert.Equal(0, t.Assignments.Count)
                End Select
            End Using
        Next
    End Sub
End Class
