' Stand-in for the ClearQuest client dialogs: the record browser (CQEntityBrowser.DisplayBrowser)
' and the record submit form (CQForm.StartForm), as plain WinForms windows.
' Controls a test can find by name: btnOK, btnCancel, lstRecords (browser: one line per record,
' "<id>  <record type>  <value of the type's first field>"), txt_<field name> (form: one text
' box per field) and lblErrors (form: why OK did not submit).

Imports System.Drawing
Imports System.Windows.Forms
Imports ClearQuestOleServer

Namespace CCINTSVRLib

    Friend Class CQEntityBrowserWindow
        Inherits Form

        Friend ReadOnly lstRecords As New ListBox()

        Friend Sub New(ByVal title As String, ByVal records As List(Of StoredRecord), ByVal db As DatabaseFile, ByVal multiSelect As Boolean, ByVal allowCancel As Boolean)
            Name = "CQEntityBrowserWindow"
            Text = title
            ClientSize = New Size(520, 340)
            StartPosition = FormStartPosition.CenterScreen

            lstRecords.Name = "lstRecords"
            lstRecords.SetBounds(8, 8, 504, 284)
            lstRecords.SelectionMode = If(multiSelect, SelectionMode.MultiExtended, SelectionMode.One)
            For Each r As StoredRecord In records
                Dim def As OAdEntityDef = db.FindEntityDef(r.RecordType)
                Dim first As String = If(def.Fields.Count > 0, r.GetValue(def.Fields(0).Name), "")
                lstRecords.Items.Add(r.Id & "  " & r.RecordType & "  " & first)
            Next

            Dim ok As New Button()
            ok.Name = "btnOK"
            ok.Text = "OK"
            ok.SetBounds(344, 304, 80, 26)
            ok.DialogResult = DialogResult.OK
            Dim cancel As New Button()
            cancel.Name = "btnCancel"
            cancel.Text = "Cancel"
            cancel.SetBounds(432, 304, 80, 26)
            cancel.DialogResult = DialogResult.Cancel
            cancel.Visible = allowCancel

            Controls.AddRange(New Control() {lstRecords, ok, cancel})
            AcceptButton = ok
            If allowCancel Then CancelButton = cancel
        End Sub
    End Class

    Friend Class CQFormWindow
        Inherits Form

        Private ReadOnly mEntity As OAdEntity
        Private ReadOnly mBoxes As New Dictionary(Of String, TextBox)
        Private ReadOnly lblErrors As New Label()

        Friend Sub New(ByVal entity As OAdEntity, ByVal values As Dictionary(Of String, String))
            mEntity = entity
            Name = "CQFormWindow"
            Text = "Submit " & entity.GetEntityDefName() & " " & entity.GetDisplayName()
            ClientSize = New Size(560, 480)
            StartPosition = FormStartPosition.CenterScreen

            Dim fields As New Panel()
            fields.SetBounds(0, 0, 560, 360)
            fields.AutoScroll = True
            Dim y As Integer = 8
            ' The stub builds one labelled text box per field, in definition order, and reference
            ' lists are typed one name per line; ClearQuest instead shows the submit form that the
            ' schema designs for the record type.
            For Each f As FieldDef In entity.Def.Fields
                Dim caption As String = f.Name
                If f.Required Then caption &= " *"
                If f.Reference <> "" Then caption &= " (" & f.Reference & ")"
                If f.Choices IsNot Nothing Then caption &= " (" & String.Join(", ", f.Choices) & ")"
                Dim label As New Label()
                label.Name = "lbl_" & f.Name
                label.Text = caption
                label.SetBounds(8, y + 3, 250, 20)
                Dim box As New TextBox()
                box.Name = "txt_" & f.Name
                box.Multiline = (f.Type = 6)
                box.SetBounds(264, y, 270, If(f.Type = 6, 44, 22))
                Dim v As String = Nothing
                If values.TryGetValue(f.Name, v) Then box.Text = v
                fields.Controls.Add(label)
                fields.Controls.Add(box)
                mBoxes(f.Name) = box
                y += box.Height + 6
            Next

            lblErrors.Name = "lblErrors"
            lblErrors.ForeColor = Color.DarkRed
            lblErrors.SetBounds(8, 366, 544, 72)
            Dim ok As New Button()
            ok.Name = "btnOK"
            ok.Text = "OK"
            ok.SetBounds(384, 446, 80, 26)
            AddHandler ok.Click, AddressOf OK_Click
            Dim cancel As New Button()
            cancel.Name = "btnCancel"
            cancel.Text = "Cancel"
            cancel.SetBounds(472, 446, 80, 26)
            cancel.DialogResult = DialogResult.Cancel

            Controls.AddRange(New Control() {fields, lblErrors, ok, cancel})
            CancelButton = cancel
        End Sub

        ' Submits the record; on any problem the form stays open and shows why.
        Private Sub OK_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim problems As New List(Of String)
            For Each kv As KeyValuePair(Of String, TextBox) In mBoxes
                Dim problem As String = mEntity.SetFieldValue(kv.Key, kv.Value.Text)
                If problem <> "" Then problems.Add(problem)
            Next
            If problems.Count = 0 Then
                Dim missing As String = mEntity.Validate()
                If missing <> "" Then problems.Add(missing)
            End If
            If problems.Count = 0 Then
                Try
                    mEntity.Commit()
                Catch ex As Exception
                    problems.Add(ex.Message)
                End Try
            End If
            If problems.Count > 0 Then
                lblErrors.Text = String.Join(Environment.NewLine, problems)
                Exit Sub
            End If
            DialogResult = DialogResult.OK
        End Sub
    End Class

End Namespace
