' Drives the modal dialogs that a job opens: a WinForms timer, started before the job, ticks inside
' each dialog's message loop and hands every newly opened form to the next step in order. A step
' returns True when it is done with its form; until then it is called again whenever that form is
' on top. Every form seen is recorded with its text (a message box's message).
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Class DialogDriver
    Private ReadOnly mvarSteps As New Queue(Of Func(Of Form, Boolean))
    Private ReadOnly mvarHandled As New List(Of Form)
    Private ReadOnly mvarPending As New Dictionary(Of Form, Func(Of Form, Boolean))
    Private mvarError As Exception
    Public ReadOnly Seen As New List(Of String)

    ' Runs job while each step answers the next dialog that opens. Fails when a step threw or was
    ' left unused.
    Public Shared Function Run(ByVal job As Action, ByVal ParamArray steps() As Func(Of Form, Boolean)) As DialogDriver
        Dim driver As New DialogDriver
        For Each s In steps
            driver.mvarSteps.Enqueue(s)
        Next
        Dim timer As New Timer With {.Interval = 150}
        AddHandler timer.Tick, AddressOf driver.OnTick
        timer.Start()
        Try
            job()
        Finally
            timer.Stop()
            timer.Dispose()
        End Try
        If driver.mvarError IsNot Nothing Then Throw New Exception("A dialog step failed", driver.mvarError)
        Assert.True(driver.mvarSteps.Count = 0 AndAlso driver.mvarPending.Count = 0, "Dialogs left unanswered; seen: " & String.Join(" | ", driver.Seen))
        Return driver
    End Function

    Private Sub OnTick(ByVal sender As Object, ByVal e As EventArgs)
        Dim forms(Application.OpenForms.Count - 1) As Form
        CType(Application.OpenForms, ICollection).CopyTo(forms, 0)
        If forms.Length = 0 Then Return
        Dim top As Form = forms(forms.Length - 1)
        If mvarPending.ContainsKey(top) Then
            Try
                If mvarPending(top)(top) Then mvarPending.Remove(top)
            Catch ex As Exception
                mvarPending.Remove(top)
                mvarError = If(mvarError, ex)
                top.DialogResult = DialogResult.Cancel
            End Try
            Return
        End If
        If mvarHandled.Contains(top) OrElse Not top.Visible Then Return
        mvarHandled.Add(top)
        Seen.Add(top.GetType().Name & ": " & MessageOf(top))
        If mvarSteps.Count = 0 Then
            ' Nothing expected: close it so the run cannot hang.
            mvarError = If(mvarError, New Exception("Unexpected dialog " & Seen(Seen.Count - 1)))
            top.DialogResult = DialogResult.Cancel
            Return
        End If
        Try
            Dim stepOf = mvarSteps.Dequeue()
            If Not stepOf(top) Then mvarPending(top) = stepOf
        Catch ex As Exception
            mvarError = If(mvarError, ex)
            top.DialogResult = DialogResult.Cancel
        End Try
    End Sub

    ' The message of a message box, otherwise the form's caption.
    Private Shared Function MessageOf(ByVal f As Form) As String
        Dim field = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        If field IsNot Nothing Then Return CStr(field.GetValue(f))
        Return f.Text
    End Function

    ' Steps for the usual answers.
    Public Shared Function Answer(ByVal result As DialogResult) As Func(Of Form, Boolean)
        Return Function(f)
                   f.DialogResult = result
                   Return True
               End Function
    End Function

    Public Shared Function Click(ByVal ParamArray names() As String) As Func(Of Form, Boolean)
        Return Function(f)
                   For Each name In names
                       CType(Find(f, name), Button).PerformClick()
                   Next
                   Return True
               End Function
    End Function

    ' Presses Start in a progress dialog; once the run is over, hands the dialog to check and closes it.
    Public Shared Function Progress(Optional ByVal check As Action(Of Form) = Nothing, Optional ByVal before As Action(Of Form) = Nothing) As Func(Of Form, Boolean)
        Dim started As Boolean = False
        Return Function(f)
                   ' Under Mono a dialog closed by Hide leaves the form that opened it disabled.
                   f.Enabled = True
                   Dim start = CType(Find(f, "btnStartStop"), Button)
                   If Not started Then
                       started = True
                       If before IsNot Nothing Then before(f)
                       start.PerformClick()
                       Return False
                   End If
                   If start.Enabled OrElse Not Find(f, "btnClose").Enabled Then Return False
                   If check IsNot Nothing Then check(f)
                   CType(Find(f, "btnClose"), Button).PerformClick()
                   Return True
               End Function
    End Function

    ' The full log of a progress dialog.
    Public Shared Function LogOf(ByVal f As Form) As String
        Return Find(f, "rtbLogVerbose").Text
    End Function

    Public Shared Function Find(ByVal f As Form, ByVal name As String) As Control
        Dim found = f.Controls.Find(name, True)
        If found.Length = 0 Then Throw New Exception("No control " & name & " on " & f.GetType().Name)
        Return found(0)
    End Function
End Class
