' ClearQuest > Synchronize: linked tasks and their records exchange what changed since the last run.
Public Class SynchronizeTests

    ' Links a plan (resources alice and bob, tasks given by their attributes), points task i at
    ' record links(i) ("Type:ID") and, with baseline, runs a first synchronization so that every
    ' task holds its record's values and checksums, as after an export.
    Private Shared Function Linked(ByVal tasks() As String, ByVal links() As String, Optional ByVal db As XDocument = Nothing,
                                   Optional ByVal parentChild As Boolean = False, Optional ByVal baseline As Boolean = True) As Host
        ' Each task string is pasted after name=, so extra attributes ride along: 'A'
        ' selected='true' becomes name='A' selected='true'.
        Dim host As New Host("<plan><resources><resource name=""alice""/><resource name=""bob""/></resources><tasks>" &
            String.Concat(tasks.Select(Function(t) "<task name=" & t & "/>")) & "</tasks></plan>", db)
        host.Link()
        ' Task i is linked by writing the type to Text2 and the id to Text1, so
        ' Activity:SAMPL00000004 gives Text2 Activity and Text1 SAMPL00000004.
        For i = 0 To links.Length - 1
            Task(host, i).SetField(MSProject.PjField.pjTaskText2, links(i).Split(":"c)(0))
            Task(host, i).SetField(MSProject.PjField.pjTaskText1, links(i).Split(":"c)(1))
        Next
        If parentChild Then
            ' The parent setting is written to the plan before any run, so the baseline run
            ' already applies it.
            Dim pp As New CQMSPInt.ProjectProxy(host.Project) With {.CQParentReferenceField = "Parent", .ParentChildMappingEnabled = True}
            pp.WriteParentChildMappings()
        End If
        ' Skipping the baseline leaves the tasks as built, which the tests that need placeholder
        ' names or failing records rely on.
        If baseline Then Sync(host, "rbtnBoth")
        Return host
    End Function

    ' Runs Synchronize with that direction button (more answers the dialogs it opens); returns the log.
    Private Shared Function Sync(ByVal host As Host, ByVal direction As String, ByVal ParamArray more() As Func(Of Form, Boolean)) As String
        Dim log As String = Nothing
        ' The progress dialog's log is captured and the direction is chosen; any further handlers
        ' answer the dialogs that the run opens.
        host.Click("ClearQuestSynchronize", {DialogDriver.Progress(Sub(f) log = DialogDriver.LogOf(f),
            Sub(f) CType(DialogDriver.Find(f, direction), RadioButton).Checked = True)}.Concat(more).ToArray())
        Return log
    End Function

    ' The sample database with more records.
    Private Shared Function Db(ByVal ParamArray records() As String) As XDocument
        Dim d = Host.Sample()
        ' Extra records are added to the first records element of a fresh copy of the sample.
        d.Descendants("records").First().Add(records.Select(Function(r) XElement.Parse(r)))
        Return d
    End Function

    Private Shared Function Rec(ByVal d As XDocument, ByVal id As String) As XElement
        Return d.Descendants("record").First(Function(r) r.@id = id)
    End Function

    Private Shared Function Value(ByVal host As Host, ByVal id As String, ByVal field As String) As String
        ' Returns Nothing when the record has no value for the field.
        Return CStr(Rec(host.Database(), id).Elements("value").FirstOrDefault(Function(v) v.@field = field))
    End Function

    ' Changes a record's field in the database file (Nothing empties it), as another user would.
    Private Shared Sub Edit(ByVal host As Host, ByVal id As String, ByVal field As String, ByVal text As String)
        Dim d = host.Database()
        ' Existing values are removed first, so a record holds at most one value per field, and
        ' Nothing leaves none.
        Rec(d, id).Elements("value").Where(Function(v) v.@field = field).Remove()
        If text IsNot Nothing Then Rec(d, id).Add(New XElement("value", New XAttribute("field", field), text))
        ' Saved to the file, where the next run reads it as a change made on the other side.
        d.Save(host.DatabasePath)
    End Sub

    Private Shared Function Task(ByVal host As Host, ByVal index As Integer) As MSProject.Task
        ' Tasks are read again on each call, so later moves in the outline change which task an
        ' index gives.
        Return host.Project.Tasks.ToList()(index)
    End Function

    Private Shared Function Outline(ByVal host As Host) As String()
        Return host.Project.Tasks.Select(Function(t) t.Name & "/" & t.OutlineLevel).ToArray()
    End Function

    <Fact>
    Public Sub SynchronizeFromTheMenuCopiesEachSidesChangesAndThenFindsNoneLeft()
        Using host As Host = Linked({"'A'", "'B'"}, {"Activity:SAMPL00000004", "Task:SAMPL00000006"})
            ' The baseline run has already replaced each placeholder name with its record's
            ' headline.
            Assert.Equal({"Release 1.0/1", "Design review/1"}, Outline(host))
            ' Each side changes different fields, so nothing conflicts: name and resources in
            ' Project, work and owner in ClearQuest.
            Task(host, 0).Name = "Release 1.0 final"
            Task(host, 0).SetField(MSProject.PjField.pjTaskResourceNames, "bob")
            Edit(host, "SAMPL00000006", "am_planned_work", "12h")
            Edit(host, "SAMPL00000006", "Owner", "bob")
            Dim log = Sync(host, "rbtnBoth")
            Assert.Contains("ClearQuest field am_planned_work copied to Project field Work", log)
            Assert.Contains("Project field Name copied to ClearQuest", log)
            Assert.Equal({"Release 1.0 final", "bob"}, {Value(host, "SAMPL00000004", "Headline"), Value(host, "SAMPL00000004", "Owner")})
            Assert.Equal({"12h", "bob"}, {host.Field("Design review", "pjTaskWork"), host.Field("Design review", "pjTaskResourceNames")})
            ' Nothing is left to copy, and no record is committed.
            Dim before = File.ReadAllText(host.DatabasePath)
            ' A second run finds nothing to copy, and the unchanged database file shows that no
            ' record was committed.
            Assert.DoesNotContain("changed to", Sync(host, "rbtnBoth"))
            Assert.Equal(before, File.ReadAllText(host.DatabasePath))
        End Using
    End Sub

    <Fact>
    Public Sub OneWayRunsChangeOnlyTheirTarget()
        Using host As Host = Linked({"'A'", "'B'"}, {"Activity:SAMPL00000004", "Task:SAMPL00000006"})
            Task(host, 0).Name = "Release 1.1"
            Edit(host, "SAMPL00000006", "Headline", "Design review 2")
            ' Copies from Project to ClearQuest only. Task A's new name reaches its record, while
            ' the edit to SAMPL00000006's headline is overwritten by task B's unchanged name
            ' instead of being copied in.
            Sync(host, "rbtnCQOnly")
            Assert.Equal({"Release 1.1", "Design review"}, {Value(host, "SAMPL00000004", "Headline"), Value(host, "SAMPL00000006", "Headline")})
            Assert.Equal({"Release 1.1/1", "Design review/1"}, Outline(host))

            Task(host, 1).Name = "Design review 3"
            Edit(host, "SAMPL00000004", "am_planned_work", "90h")
            Dim before = File.ReadAllText(host.DatabasePath)
            ' Copies from ClearQuest to Project only. The database file stays as it was, the 90h
            ' reaches task A's work, and task B's rename gives way to its record's headline.
            Sync(host, "rbtnMSPOnly")
            Assert.Equal(before, File.ReadAllText(host.DatabasePath))
            Assert.Equal({"90h", "Design review"}, {Task(host, 0).GetField(MSProject.PjField.pjTaskWork), Task(host, 1).Name})
        End Using
    End Sub

    <Fact>
    Public Sub AFieldChangedOnBothSidesFollowsItsPrecedence()
        Using host As Host = Linked({"'A'", "'B'"}, {"Activity:SAMPL00000004", "Task:SAMPL00000006"})
            Dim pp As New CQMSPInt.ProjectProxy(host.Project)
            ' Precedence 2 lets Project win, 1 lets ClearQuest win and 0 asks; the values are
            ' written to the plan before the run.
            pp.GetTaskFieldMapping("Activity.Headline").Precedence = 2 ' Work keeps 1
            pp.GetTaskFieldMapping("Task.Headline").Precedence = 0
            pp.WriteTaskFieldMappings()
            Task(host, 0).Name = "Plan A"
            Task(host, 0).SetField(MSProject.PjField.pjTaskWork, "81h")
            Task(host, 1).Name = "Plan B"
            Edit(host, "SAMPL00000004", "Headline", "Record A")
            Edit(host, "SAMPL00000004", "am_planned_work", "82h")
            Edit(host, "SAMPL00000006", "Headline", "Record B")
            ' Task B's headline, changed on both sides under precedence 0, opens the ask dialog
            ' with Skip preselected, and OK then keeps both values as they are.
            Sync(host, "rbtnBoth", Function(f)
                                       Assert.Equal({"Record B", "Plan B", "True"}, {DialogDriver.Find(f, "tbxCQValue").Text, DialogDriver.Find(f, "tbxMSPValue").Text, CStr(CType(DialogDriver.Find(f, "rbtnSkip"), RadioButton).Checked)})
                                       CType(DialogDriver.Find(f, "btnOK"), Button).PerformClick()
                                       Return True
                                   End Function)
            ' Activity.Headline at 2 carries Project's name onto the record, while Work at 1
            ' carries the record's 82h onto the task.
            Assert.Equal({"Plan A", "Plan A"}, {Task(host, 0).Name, Value(host, "SAMPL00000004", "Headline")})
            Assert.Equal({"82h", "82h"}, {Task(host, 0).GetField(MSProject.PjField.pjTaskWork), Value(host, "SAMPL00000004", "am_planned_work")})
            Assert.Equal({"Plan B", "Record B"}, {Task(host, 1).Name, Value(host, "SAMPL00000006", "Headline")})
        End Using
    End Sub

    <Fact>
    Public Sub ARecordGivenAnotherParentMovesItsTaskUnderThatRecordsTask()
        ' An extra top-level Activity record is added to serve as the new parent.
        Dim d = Db("<record type='Activity' id='SAMPL00000008' dbid='8'><value field='Headline'>Release 2.0</value></record>")
        Using host As Host = Linked({"'A'", "'B'", "'C'"}, {"Activity:SAMPL00000004", "Activity:SAMPL00000005", "Activity:SAMPL00000008"}, d, True)
            ' The first run already put B under A, a top-level task: SAMPL00000005's parent is SAMPL00000004.
            Assert.Equal({"Release 1.0/1", "User documentation/2", "Release 2.0/1"}, Outline(host))
            ' Setting the record's Parent to SAMPL00000008 moves its task under that record's
            ' task, placing it after that task at level 2.
            Edit(host, "SAMPL00000005", "Parent", "SAMPL00000008")
            Sync(host, "rbtnBoth")
            Assert.Equal({"Release 1.0/1", "Release 2.0/1", "User documentation/2"}, Outline(host))
            ' The moved task, now at index 2, keeps its link fields, its start and its resources.
            Assert.Equal({"SAMPL00000005", "Activity", "2024-03-11 08:00:00", "bob"}, {MSProject.PjField.pjTaskText1, MSProject.PjField.pjTaskText2,
                MSProject.PjField.pjTaskStart, MSProject.PjField.pjTaskResourceNames}.Select(Function(f) Task(host, 2).GetField(f)).ToArray())
            ' The move is not echoed back: another run changes nothing, and the record's Parent
            ' stays SAMPL00000008.
            Assert.DoesNotContain("changed to", Sync(host, "rbtnBoth"))
            Assert.Equal("SAMPL00000008", Value(host, "SAMPL00000005", "Parent"))
        End Using
    End Sub

    <Fact>
    Public Sub TasksThatCannotBeSynchronizedAreSkippedAndTheOthersStillRun()
        ' P's record was deleted and its children C1 and C2 moved to SAMPL00000009, which has no
        ' task. Checking their new parent reads P's record, so both fail; D still runs.
        Dim d = Db("<record type='Activity' id='SAMPL00000008' dbid='8'><value field='Parent'>SAMPL00000009</value></record>",
                   "<record type='Activity' id='SAMPL00000009' dbid='9'/>")
        ' Removing SAMPL00000005, the record P links to, makes P's lookup fail.
        Rec(d, "SAMPL00000005").Remove()
        ' Parent-child mapping is on and there is no baseline, so the first run meets the missing
        ' and reparented records.
        Using host As Host = Linked({"'P'", "'C1' level='2'", "'C2' level='2'", "'D'"},
                                    {"Activity:SAMPL00000005", "Activity:SAMPL00000004", "Activity:SAMPL00000008", "Task:SAMPL00000006"}, d, True, False)
            Edit(host, "SAMPL00000004", "Parent", "SAMPL00000009")
            ' D's record loses its parent, yet D still runs.
            Edit(host, "SAMPL00000006", "Parent", Nothing)
            Dim log = Sync(host, "rbtnBoth")
            Assert.Contains("Record SAMPL00000005 could not be found in ClearQuest", log)
            Assert.Contains("Record SAMPL00000004 was not synchronized because of an unexpected error", log)
            Assert.Contains("Record SAMPL00000008 was not synchronized because of an unexpected error", log)
            ' The failed tasks keep their places and names, and only D took its record's headline.
            Assert.Equal({"P/1", "C1/2", "C2/2", "Design review/1"}, Outline(host))
        End Using
        ' A record type the database lacks fails while the record is looked up, whichever task comes first.
        Using host As Host = Linked({"'A'", "'X'"}, {"Activity:SAMPL00000005", "Bogus:SAMPL00000004"}, baseline:=False)
            Assert.Contains("Record SAMPL00000004 was not synchronized because of an unexpected error", Sync(host, "rbtnBoth"))
            Assert.Equal({"User documentation/1", "X/1"}, Outline(host))
        End Using
    End Sub

    <Fact>
    Public Sub OnlyTheSelectedTasksAreSynchronized()
        ' Only A and C are selected, so B keeps its placeholder name even through the baseline
        ' run.
        Using host As Host = Linked({"'A' selected='true'", "'B'", "'C' selected='true'"}, {"Activity:SAMPL00000004", "Activity:SAMPL00000005", "Task:SAMPL00000006"})
            Assert.Equal({"Release 1.0/1", "B/1", "Design review/1"}, Outline(host))
        End Using
    End Sub

    <Fact>
    Public Sub PackedChecksumsUnpackAndSpreadOverTheThreeDataFields()
        Using host As Host = Linked({"'A'"}, {"Activity:SAMPL00000004"}, baseline:=False)
            ' A TaskProxy over the first task, and Init runs before its data is used.
            Dim tp As New CQMSPInt.TaskProxy(Task(host, 0), New CQMSPInt.ProjectProxy(host.Project))
            tp.Init()
            ' Owner and parent CRCs and each mapped field's checksum are read; other ids are skipped.
            tp.CQData = "owner=11 parent=-22 188743694=33 188743999=44"
            tp.UnpackCQData()
            ' The field proxies are private, so reflection reads the Hashtable that holds them
            ' keyed by field id.
            Dim proxies = CType(GetType(CQMSPInt.TaskProxy).GetField("mvarFieldProxies", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(tp), Hashtable)
            Assert.Equal(33, proxies(188743694).Checksum)
            ' An empty value keeps what was read before.
            tp.CQData = ""
            tp.UnpackCQData()
            ' Packing writes owner, parent, then each of the 11 mapped fields with its Project-side CRC.
            tp.PackCQData()
            Dim pairs = tp.CQData.Split(" "c)
            Assert.Equal({"owner=11", "parent=-22"}, pairs.Take(2).ToArray())
            ' The 13 pairs are owner, parent and the 11 mapped fields.
            Assert.Equal(13, pairs.Length)
            ' Headline's checksum comes from the task's name, which is still A because no run has
            ' taken place.
            Assert.Contains("188743694=" & CQMSPInt.CRC.GenCrc32("A"), pairs)

            ' Characters 1-255, 256-510 and 511-765 go to the three data fields; a shorter value clears the tail.
            Dim text = New String("x"c, 500) & New String("y"c, 300)
            ' A function, so each call reads the three fields' current lengths.
            Dim lengths = Function() {188743737, 188743740, 188743743}.Select(Function(f) Task(host, 0).GetField(f).Length).ToArray()
            tp.CQData = text
            Assert.Equal({255, 255, 255}, lengths())
            ' Only the first 765 characters are kept, and the rest is dropped.
            Assert.Equal(Left(text, 765), tp.CQData)
            tp.CQData = Left(text, 300)
            ' 300 characters fill the first field, put 45 in the second and clear the third.
            Assert.Equal({255, 45, 0}, lengths())
            Assert.Equal(Left(text, 300), tp.CQData)
        End Using
    End Sub
End Class
