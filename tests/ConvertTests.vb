' Converting a plan linked by the earlier file format, and saving a progress dialog's log.
Public Class ConvertTests

    ' Linked by the earlier format: Text1 record ID, Text2 record type (value list Activity, Task),
    ' Text3 data; no FileFormatVersion, Data2 or Data3.
    Private Const OldPlan As String = "<plan revision=""1""><resources><resource name=""alice""/></resources><tasks>" &
        "<task name=""Design"" pjTaskText1=""SAMPL00000004"" pjTaskText2=""Activity"" pjTaskText3=""owner=0 parent=0""/>" &
        "<task name=""Build"" pjTaskText1=""SAMPL00000006"" pjTaskText2=""Task"" pjTaskText3=""owner=0 parent=0""/>" &
        "<task name=""Test""/></tasks><properties>" &
        "<property name=""ClearQuestIntegrationData:CallerID"" type=""string"" value=""plan.xml 1/2/2004""/>" &
        "<property name=""ClearQuestIntegrationData:DB"" type=""string"" value=""SAMPL""/>" &
        "<property name=""ClearQuestIntegrationData:TID"" type=""number"" value=""188743731""/>" &
        "<property name=""ClearQuestIntegrationData:Type"" type=""number"" value=""188743734""/>" &
        "<property name=""ClearQuestIntegrationData:Data"" type=""number"" value=""188743737""/></properties><customFields>" &
        "<customField field=""pjTaskText1"" name=""CQ Record ID""/>" &
        "<customField field=""pjTaskText2"" name=""CQ Record Type"" valueList=""true""><value>Activity</value><value>Task</value></customField>" &
        "<customField field=""pjTaskText3"" name=""CQ Data""/></customFields></plan>"

    ' Moves the first two Available fields (Text4, Text5) to Selected and presses the button.
    Private Shared Function ChooseTwo(ByVal button As String) As Func(Of Form, Boolean)
        ' Returning True after one call tells the driver the dialog is finished, so it is never
        ' called again for this form.
        Return Function(f)
                   Dim available = CType(DialogDriver.Find(f, "lstAvailable"), ListBox)
                   ' Text1 to Text3 already carry the old plan's record ID, type and data fields,
                   ' so Text4 is expected to be the first Available field.
                   Assert.Equal("Text4", available.Items(0))
                   available.SelectedIndex = 0
                   ' The same index is set twice because, once Text4 has moved to Selected, Text5
                   ' is the first Available item.
                   available.SelectedIndex = 0
                   CType(DialogDriver.Find(f, button), Button).PerformClick()
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' The steps run in order: Yes to the earlier-version message, choose Text4 and Text5 and press
    ''' OK, then run the progress dialog.
    ''' </summary>
    <Fact>
    Public Sub SynchronizeConvertsTheOldPlanAndGoesOnConnected()
        Using host As New Host(OldPlan)
            Dim log As String = Nothing, packed As String = Nothing
            ' The progress step's before action reads Design's Text3 just before Start is pressed,
            ' so packed shows the conversion result before the job has changed anything.
            Dim seen = host.Click("ClearQuestSynchronize", DialogDriver.Answer(DialogResult.Yes), ChooseTwo("btnOK"),
                DialogDriver.Progress(Sub(f) log = DialogDriver.LogOf(f), Sub(f) packed = host.Field("Design", "pjTaskText3"))).Seen
            Assert.Contains("earlier version", seen(0))
            ' Converted before the job went on: each linked task repacked with the mapped fields.
            Assert.StartsWith("owner=0 parent=0 ", packed)
            ' 188743694 is the same field number that the Headline mappings checked below point
            ' to.
            Assert.Contains("188743694=", packed)
            Assert.Contains("SAMPL00000004", log)
            Assert.Contains("SAMPL00000006", log)
            Dim plan = host.Close()
            ' Property names look like "ClearQuestIntegrationData:DB", so the key is the part
            ' after the last colon; ToDictionary throws if two short names repeat.
            Dim props = plan.Descendants("property").ToDictionary(Function(p) p.@name.Split(":"c).Last(), Function(p) p.@value)
            Assert.Equal("2", props("FileFormatVersion"))
            ' 188743740 and 188743743 continue the step of 3 seen in the old TID, Type and Data
            ' values (188743731, 188743734, 188743737).
            Assert.Equal("188743740", props("Data2"))
            Assert.Equal("188743743", props("Data3"))
            ' Each value of the Text2 value list is followed by a space, so Activity and Task give
            ' "Activity Task ".
            Assert.Equal("Activity Task ", props("CQRecordTypes"))
            Dim mappings = String.Concat(plan.Descendants("property").Where(Function(p) p.@name.Contains("TaskFieldMapping")).Select(Function(p) p.@value))
            Assert.Contains("Activity.Headline=188743694,1,1", mappings)
            Assert.Contains("Task.Headline=188743694,1,1", mappings)
            Dim names = plan.Descendants("customField").ToDictionary(Function(c) c.@field, Function(c) c.@name)
            ' The two fields picked in the chooser (Text4, Text5) are the ones that get the new
            ' names.
            Assert.Equal("CQ Data2", names("pjTaskText4"))
            Assert.Equal("CQ Data3", names("pjTaskText5"))
        End Using
    End Sub

    <Fact>
    Public Sub NoOrCancelStopsTheJobAndLeavesThePlanUnchanged()
        Using host As New Host(OldPlan)
            For Each tag In {"ClearQuestExport", "ClearQuestImport", "ClearQuestMapping"}
                ' Answering No must end each job right after the message box, so exactly one
                ' dialog is seen per tag.
                Assert.Contains("earlier version", Assert.Single(host.Click(tag, DialogDriver.Answer(DialogResult.No)).Seen))
            Next
            ' The two dialogs are the message box and the field chooser; Cancel in the chooser
            ' means no progress dialog opens.
            Dim seen = host.Click("ClearQuestExport", DialogDriver.Answer(DialogResult.Yes), ChooseTwo("btnCancel")).Seen
            Assert.Equal(2, seen.Count)
            ' Saved staying True shows the plan was not marked as changed.
            Assert.True(host.Project.Saved)
            Dim plan = host.Close()
            ' The properties must match the original ones in name, value and order, so no
            ' FileFormatVersion, Data2 or Data3 is added.
            Assert.Equal(XDocument.Parse(OldPlan).Descendants("property").Select(Function(p) p.@name & "=" & p.@value),
                plan.Descendants("property").Select(Function(p) p.@name & "=" & p.@value))
            Assert.Equal(3, plan.Descendants("customField").Count)
            Assert.Equal("owner=0 parent=0", plan.Descendants("task").First().@pjTaskText3)
        End Using
    End Sub

    <Fact>
    Public Sub SaveLogWritesTheVerboseLogWhicheverIsShown()
        Using host As New Host(Host.Plan("Design", "Build"))
            host.Link()
            host.Project.Tasks.First(Function(t) t.Name = "Design").SetField(MSProject.PjField.pjTaskText2, "Activity")
            Dim files = {Path.Combine(host.Folder, "short.rtf"), Path.Combine(host.Folder, "verbose.rtf")}
            Dim verbose As String = Nothing, shown As String = Nothing
            Dim progress = DialogDriver.Progress(Sub(f) verbose = DialogDriver.LogOf(f))
            Dim requested = -1
            ' Starts the run; once it is over, presses Save log with the short log shown, then with
            ' the verbose log shown, then closes.
            Dim run As Func(Of Form, Boolean) =
                Function(f)
                    ' The first call only presses Start through the progress step; every later
                    ' call waits for the run to end.
                    If requested = -1 Then requested = 0 : Return progress(f)
                    If Not DialogDriver.Find(f, "btnClose").Enabled Then Return False
                    ' Each save is waited for until its file exists before the next one is
                    ' requested.
                    If requested > 0 AndAlso Not File.Exists(files(requested - 1)) Then Return False
                    ' After both saves, the progress step captures the verbose log and closes the
                    ' dialog, which returns True.
                    If requested = files.Length Then Return progress(f)
                    ' The first save happens with the verbose box unchecked (short log shown), the
                    ' second with it checked.
                    CType(DialogDriver.Find(f, "cbxVerbose"), CheckBox).Checked = (requested = 1)
                    If requested = 0 Then shown = DialogDriver.Find(f, "rtbLog").Text
                    Dim save = CType(DialogDriver.Find(f, "btnSaveLog"), Button)
                    ' The click is posted rather than made here, so it runs after this tick
                    ' returns, and the save dialog it opens is met as a new form on a later tick.
                    f.BeginInvoke(New MethodInvoker(AddressOf save.PerformClick))
                    requested += 1
                    Return False
                End Function
            ' Answer(Cancel) takes the next dialog that opens after the progress dialog; the two
            ' SaveAs steps take the save dialogs in order.
            host.Click("ClearQuestExport", run, DialogDriver.Answer(DialogResult.Cancel), SaveAs(files(0)), SaveAs(files(1)))
            ' The short log was shown for the first save; the verbose one has more lines.
            Assert.True(shown.Length > 0 AndAlso shown.Length < verbose.Length)
            For Each saved In files
                Assert.StartsWith("{\rtf", File.ReadAllText(saved))
                Dim box As New RichTextBox
                box.LoadFile(saved)
                ' Carriage returns are dropped and the text trimmed, so only the content of the
                ' log is compared, not its line endings.
                Assert.Equal(verbose.Replace(vbCr, "").Trim(), box.Text.Replace(vbCr, "").Trim())
            Next
        End Using
    End Sub

    ' Types the file name into Mono's save dialog and presses Save.
    Private Shared Function SaveAs(ByVal file As String) As Func(Of Form, Boolean)
        Return Function(f)
                   Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
                   ' The form is the window of a FileDialog held in its private owner field; when
                   ' a field is missing, GetField gives Nothing, and the resulting exception is
                   ' recorded by the driver, which then cancels the form.
                   Dim dialog = f.GetType().GetField("owner", flags).GetValue(f)
                   Dim part = Function(name As String) CType(GetType(FileDialog).GetField(name, flags).GetValue(dialog), Control)
                   part("fileNameComboBox").Text = file
                   CType(part("openSaveButton"), Button).PerformClick()
                   Return True
               End Function
    End Function
End Class
