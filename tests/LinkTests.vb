' Admin > Link and Admin > Update, and the link data they keep in the plan's document properties.
Public Class LinkTests

    ' Text1 has a name, Text2 a formula, Text3 a value list and Text4 data on a task: none is free.
    Private Const UsedFields As String = "<plan revision=""1""><tasks><task name=""A""/><task name=""B"" pjTaskText4=""x""/></tasks><customFields>" &
        "<customField field=""pjTaskText1"" name=""Notes"" formula=""""/><customField field=""pjTaskText2"" name="""" formula=""[Name]""/>" &
        "<customField field=""pjTaskText3"" name="""" formula=""""><value>v</value></customField></customFields></plan>"

    ' Text1 to Text4 and Text6 named for the link data, ID and type the other way round.
    Private Const NamedFields As String = "<plan><tasks><task name=""A""/></tasks><customFields>" &
        "<customField field=""pjTaskText1"" name=""CQ Record Type"" formula=""""/><customField field=""pjTaskText2"" name=""CQ Record ID"" formula=""""/>" &
        "<customField field=""pjTaskText3"" name=""CQ Data"" formula=""""/><customField field=""pjTaskText4"" name=""CQ Data2"" formula=""""/>" &
        "<customField field=""pjTaskText6"" name=""CQ Data3"" formula=""""/></customFields></plan>"

    <Fact>
    Public Sub LinkSetsUpFiveFreeTextFieldsAndWritesTheLinkData()
        Using host As New Host(UsedFields)
            Dim seen = host.Click("ClearQuestLink",
                Function(f)
                    Dim available = CType(DialogDriver.Find(f, "lstAvailable"), ListBox)
                    Dim ok = DialogDriver.Find(f, "btnOK")
                    ' Text1 to Text4 are all taken in this plan, so Text5 heads the available
                    ' list.
                    Assert.Equal("Text5", available.Items(0))
                    ' Setting SelectedIndex to 0 takes the top entry each time, as
                    ' Host.ChooseFiveColumns does; OK stays disabled until the fifth pick.
                    For i = 1 To 4
                        available.SelectedIndex = 0
                    Next
                    Assert.False(ok.Enabled)
                    available.SelectedIndex = 0
                    Assert.True(ok.Enabled)
                    CType(ok, Button).PerformClick()
                    Return True
                End Function, DialogDriver.Answer(DialogResult.OK)).Seen
            ' seen(1) is the message that follows the column dialog.
            Assert.Contains("now linked to the ClearQuest database SAMPL", seen(1))
            ' Linked and connected: a second link is refused.
            seen = host.Click("ClearQuestLink", DialogDriver.Answer(DialogResult.OK)).Seen
            ' The refusal comes before any column dialog, so it is seen(0).
            Assert.Contains("""plan.xml"" is already linked to the ClearQuest database SAMPL", seen(0))
            ' Close shuts the add-in down and saves, so the properties are read back from the
            ' file.
            Dim plan = host.Close()
            Dim p = Props(plan)
            ' The record types are stored space-separated with a trailing space, and ",0" means no
            ' reference field with mapping off.
            Assert.Equal({"2", "SAMPL", "Activity Task ", ",0"}, {p("FileFormatVersion"), p("DB"), p("CQRecordTypes"), p("ParentChildMapping")})
            Assert.StartsWith("plan.xml ", p("CallerID"))
            ' Text5 to Text9 in slot order.
            Assert.Equal({"188743743", "188743746", "188743747", "188743748", "188743749"}, {p("TID"), p("Type"), p("Data"), p("Data2"), p("Data3")})
            ' 22 mappings is 11 for each of the two record types; the Bug check in the update test
            ' shows 11 per type.
            Assert.Equal(22, Host.Mappings(plan).Length)
            Assert.Equal({"Activity", "Task"}, Host.Mappings(plan).Select(Function(m) m.Split("."c)(0)).Distinct().OrderBy(Function(t) t))
            Dim fields = plan...<customField>.ToDictionary(Function(c) c.@field)
            ' Text5 is named for the record ID and Text6 for the type, followed by the three data
            ' fields.
            Assert.Equal({"CQ Record ID", "CQ Record Type", "CQ Data", "CQ Data2", "CQ Data3"}, {5, 6, 7, 8, 9}.Select(Function(n) fields("pjTaskText" & n).@name))
            ' Text6's value list holds the linkable record types.
            Assert.Equal({"Activity", "Task"}, fields("pjTaskText6").<value>.Select(Function(v) v.Value))
        End Using
        ' Fields already named for the link data keep their places; OK takes them as they are.
        Using host As New Host(NamedFields)
            host.Click("ClearQuestLink", DialogDriver.Click("btnOK"), DialogDriver.Answer(DialogResult.OK))
            Dim p = Props(host.Close())
            ' These values differ from the first case because here Text2 holds the ID and Text1
            ' the type, with Text3, Text4 and Text6 holding the data.
            Assert.Equal({"188743734", "188743731", "188743737", "188743740", "188743746"}, {p("TID"), p("Type"), p("Data"), p("Data2"), p("Data3")})
        End Using
        ' Cancel, or a database without the package, leaves the plan unlinked.
        Using host As New Host(Host.Plan("A"))
            host.Click("ClearQuestLink", DialogDriver.Click("btnCancel"))
            Dim plan = host.Close()
            ' Neither properties nor custom fields were written.
            Assert.Empty(plan...<property>)
            Assert.Empty(plan...<customField>)
        End Using
        Dim db = Host.Sample()
        ' Without the package element, no record type counts as linkable.
        db.Root.<package>.Remove()
        Using host As New Host(Host.Plan("A"), db)
            Dim seen = host.Click("ClearQuestLink", DialogDriver.Answer(DialogResult.OK)).Seen
            Assert.Contains("no record types that can be linked", seen(0))
            Assert.Empty(host.Close()...<property>)
        End Using
    End Sub

    <Fact>
    Public Sub UpdateReloadsTheRecordTypesOfTheDatabaseItOpened()
        Dim linked As XDocument
        Using host As New Host(Host.Plan("A"))
            host.Link()
            linked = host.Close()
        End Using
        Dim db = Host.Sample()
        ' Bug is a copy of Activity, so it has the same fields and gets the same 11 default
        ' mappings.
        Dim bug = New XElement(db.Root.<recordType>.First(Function(r) r.@name = "Activity"))
        bug.@name = "Bug"
        db.Root.Add(bug)
        ' Adding Bug as a package member is what makes it linkable.
        db.Root.<package>.First().Add(<member recordType="Bug"/>)
        Using host As New Host(linked.ToString(), db)
            Dim seen = host.Click("ClearQuestUpdate", DialogDriver.Answer(DialogResult.OK)).Seen
            Assert.Equal({"MessageBoxForm: The list of ClearQuest record types has been updated."}, seen)
            Dim plan = host.Close()
            Dim p = Props(plan)
            ' The new type is appended after the existing ones.
            Assert.Equal("Activity Task Bug ", p("CQRecordTypes"))
            Assert.Equal(11, Host.Mappings(plan).Where(Function(m) m.StartsWith("Bug.")).Count())
            ' 33 distinct mappings is 11 for each of three types, with no duplicates.
            Assert.Equal(33, Host.Mappings(plan).Distinct().Count())
            Assert.Equal({"Activity", "Task", "Bug"}, plan...<customField>.First(Function(c) c.@field = "pjTaskText2").<value>.Select(Function(v) v.Value))
        End Using
        ' A database without the package leaves the record types as they were.
        Dim none = Host.Sample()
        none.Root.<package>.Remove()
        Using host As New Host(linked.ToString(), none)
            Assert.Contains("no record types that can be linked", host.Click("ClearQuestUpdate", DialogDriver.Answer(DialogResult.OK)).Seen(0))
            Dim plan = host.Close()
            Assert.Equal({"Activity", "Task"}, plan...<customField>.First(Function(c) c.@field = "pjTaskText2").<value>.Select(Function(v) v.Value))
            Assert.Equal("Activity Task ", Props(plan)("CQRecordTypes"))
        End Using
        ' Linked to another database: No leaves the plan unconnected and ends the job; Yes goes on with SAMPL.
        linked...<property>.First(Function(e) e.@name.EndsWith(":DB")).@value = "OTHER"
        For Each answer In {DialogResult.No, DialogResult.Yes}
            Using host As New Host(linked.ToString(), db)
                ' Yes expects the mismatch question and then the "updated" message; No expects
                ' only the question.
                Dim steps = {DialogDriver.Answer(answer), DialogDriver.Answer(DialogResult.OK)}.Take(If(answer = DialogResult.Yes, 2, 1)).ToArray()
                Dim seen = host.Click("ClearQuestUpdate", steps).Seen
                Assert.Contains("linked to the ClearQuest database OTHER, but you are logged in to the database SAMPL", seen(0))
                Dim p = Props(host.Close())
                Assert.Equal(If(answer = DialogResult.Yes, "SAMPL|Activity Task Bug ", "OTHER|Activity Task "), p("DB") & "|" & p("CQRecordTypes"))
            End Using
        Next
    End Sub

    <Fact>
    Public Sub LinkDataSurvivesTheRoundTripThroughThePlanFile()
        Using host As New Host(Host.Plan("A"))
            Dim p As New CQMSPInt.ProjectProxy(host.Project)
            For Each t In {"Activity", "Task", "Bug"}
                p.AddCQRecordType(t)
            Next
            ' 33 mappings: over 1200 characters, spread over five properties.
            p.CreateDefaultTaskFieldMappings()
            p.CQParentReferenceField = "Parent"
            p.ParentChildMappingEnabled = True
            p.WriteProperties()
            ' Reopen saves the plan, opens it again and builds a fresh proxy, so only what the
            ' file keeps can be compared.
            Dim r = Reopen(host)
            Assert.Equal({"Activity", "Task", "Bug"}, r.CQRecordTypes.Cast(Of String)())
            Assert.Equal(Dump(p), Dump(r))
            Assert.Equal("Parent/True", r.CQParentReferenceField & "/" & r.ParentChildMappingEnabled)
            ' A shorter string leaves none of the longer one's parts behind.
            For Each key In r.TaskFieldMappings.Keys.Cast(Of String)().Where(Function(k) k.StartsWith("Bug.")).ToList()
                r.TaskFieldMappings.Remove(key)
            Next
            r.ParentChildMappingEnabled = False
            r.WriteProperties()
            Dim again = Reopen(host)
            ' With the Bug mappings removed, 22 remain, and the shorter text must not pick up
            ' leftover parts from the earlier write.
            Assert.Equal(22, Dump(again).Count)
            Assert.Equal(Dump(r), Dump(again))
            Assert.Equal("Parent/False", again.CQParentReferenceField & "/" & again.ParentChildMappingEnabled)
            ' Likewise a record type list over 255 characters, then a short one.
            For i = 1 To 30
                ' Thirty more types on top of three gives the 33 counted after reopening.
                again.AddCQRecordType("RecordType" & i)
            Next
            again.WriteProperties()
            Dim longer = Reopen(host)
            Assert.Equal(33, longer.CQRecordTypes.Count)
            longer.ClearCQRecordTypes()
            longer.AddCQRecordType("Activity")
            longer.WriteProperties()
            Assert.Equal({"Activity"}, Reopen(host).CQRecordTypes.Cast(Of String)())
        End Using
    End Sub

    <Fact>
    Public Sub AddTaskFieldMappingRefusesAFieldAlreadyMappedForTheRecordType()
        Dim p As New CQMSPInt.ProjectProxy()
        ' The same field, or the same MSP field, twice for Activity is refused, while Task keeps
        ' its own set, so two mappings remain.
        Assert.True(p.AddTaskFieldMapping("Activity", "Headline", 188743694, 1, 1))
        Assert.False(p.AddTaskFieldMapping("Activity", "Headline", 188743731, 1, 1))
        Assert.False(p.AddTaskFieldMapping("Activity", "Owner", 188743694, 1, 1))
        Assert.True(p.AddTaskFieldMapping("Task", "Headline", 188743694, 1, 1))
        Assert.Equal(2, p.TaskFieldMappings.Count)
    End Sub

    ' The link data by its name after "ClearQuestIntegrationData:".
    Private Shared Function Props(ByVal plan As XDocument) As Dictionary(Of String, String)
        ' The key is the text after the first colon; ToDictionary throws if two properties share
        ' that text.
        Return plan...<property>.ToDictionary(Function(e) e.@name.Split(":"c)(1), Function(e) e.@value)
    End Function

    Private Shared Function Reopen(ByVal host As Host) As CQMSPInt.ProjectProxy
        ' SaveAs writes the open plan to PlanPath, and FileOpen loads it back, discarding anything
        ' held only in memory.
        host.Project.SaveAs()
        host.App.FileOpen(host.PlanPath)
        Return New CQMSPInt.ProjectProxy(host.Project)
    End Function

    Private Shared Function Dump(ByVal p As CQMSPInt.ProjectProxy) As List(Of String)
        ' The strings are sorted, so two dumps compare equal whatever order the collection
        ' enumerates in.
        Return p.TaskFieldMappings.Values.Cast(Of CQMSPInt.FieldMapping)().Select(Function(m) m.CQRecordType & "." & m.CQField & "=" & m.MSPField & "," & m.Precedence & "," & m.DataType).OrderBy(Function(s) s).ToList()
    End Function
End Class
