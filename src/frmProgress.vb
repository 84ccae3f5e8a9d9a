' Shows a progress dialog that hands the actual work to an external Actor object and displays the
' log that work writes back. Start arms a timer, and the tick handler sets the busy state, calls
' Actor.OnStart(Me) and then restores the buttons. While it runs, the Actor reports through
' LogMessage into a brief log and a verbose log, and the checkbox chooses which of the two is
' shown. Actor must be set before Start is pressed. Option Strict Off permits the late-bound
' OnStart and OnStop calls on Actor.
Option Strict Off
Option Explicit On
Public Class frmProgress
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Late-bound worker, which must expose OnStart and OnStop methods that take this form.
  ''' </summary>
  Private mvarActor As Object 'local copy
  Private mvarStarted As Boolean 'local copy

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    InternationalizeForm(Me)
    PopulateTextFields()

    rbtnBoth.Checked = True
    rbtnCQOnly.Checked = False
    rbtnMSPOnly.Checked = False

    cbxVerbose.Checked = False
    rtbLogVerbose.Visible = False
    rtbLog.Visible = True
    mvarStarted = False
    btnHelp.Hide()
  End Sub

  Public Property Actor() As Object
    Get
      Actor = mvarActor
    End Get
    Set(ByVal Value As Object)
      mvarActor = Value
    End Set
  End Property


  Private Sub PopulateTextFields()
    Me.Text = ResString("strImportMenu")
    btnStartStop.Text = ResString("strStart")
    btnClose.Text = ResString("strClose")
    btnHelp.Text = ResString("strHelp")
    btnSaveLog.Text = ResString("strSaveLog")
    cbxVerbose.Text = ResString("strBeVerbose")
    ProgGroup.Text = ResString("strProgress")
    rtbLog.Text = ""

    rbtnBoth.Text = ResString("strUpdateBoth")
    rbtnCQOnly.Text = ResString("strUpdateCQOnly")
    rbtnMSPOnly.Text = ResString("strUpdateMSPOnly")
  End Sub

  ''' <summary>
  ''' When no run is active, the click only arms the timer, so the work starts from the tick after
  ''' this handler returns. Otherwise the same button asks Actor to stop.
  ''' </summary>
  Private Sub btnStartStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStartStop.Click
    If Not mvarStarted Then
      ProgTimer.Enabled = False
      ProgTimer.Interval = 1
      ProgTimer.Enabled = True
    Else
      Actor.OnStop(Me)
    End If
  End Sub

  Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
    Me.Hide()
  End Sub

  Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
    MsgBox("Help!", MsgBoxStyle.OkOnly, ResString("strAppName"))
  End Sub

  Private Sub btnSaveLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveLog.Click
    Dim DlgSave As New SaveFileDialog
    Dim WasVisible As Boolean

    With DlgSave
      .InitialDirectory = "C:\"
      .Filter = ResString("strRichTextFile") + " (*.rtf)|*.rtf"
      .RestoreDirectory = True
      .AddExtension = True
      If .ShowDialog() = Windows.Forms.DialogResult.OK Then
        WasVisible = rtbLogVerbose.Visible
        ' The saved file always holds the verbose log, which has every message and not just the
        ' brief ones. Its visibility is put back afterwards.
        rtbLogVerbose.Visible() = True
        rtbLogVerbose.SaveFile(DlgSave.FileName)
        rtbLogVerbose.Visible() = WasVisible
      End If
    End With
  End Sub

  Private Sub ProgTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProgTimer.Tick
    If Not mvarStarted Then
      Dim OldText As String = Me.Text
      rtbLog.Clear()
      rtbLogVerbose.Clear()
      ' Turning the timer off first keeps it from firing again, and mvarStarted also blocks a
      ' second start.
      ProgTimer.Enabled = False
      ProgTimer.Interval = 1
      Me.Text = Me.Text & " - " & ResString("strWorking")
      mvarStarted = True
      btnSaveLog.Enabled = False
      btnClose.Enabled = False
      btnStartStop.Text = ResString("strStop")
      ' An error that escapes the run is logged, so the dialog can still be saved and closed.
      Try
        ' OnStart runs synchronously on this thread, so Close and Save stay disabled until it
        ' returns or throws.
        Actor.OnStart(Me)
      Catch
        LogMessage(ResStringFormatted("errGeneral", Err.Number, Err.Description) & vbCrLf)
      End Try
      mvarStarted = False
      btnSaveLog.Enabled = True
      btnClose.Enabled = True
      Me.Text = OldText & " - " & ResString("strDone")
      btnStartStop.Text = ResString("strStart")
      btnStartStop.Enabled = False ' can only do it once
    End If
  End Sub

  ''' <summary>
  ''' Every message goes to the verbose log, and the brief log gets it only when VerboseOnly is
  ''' False. Callers add their own line breaks, as the error path does with vbCrLf.
  ''' </summary>
  Public Function LogMessage(ByVal str As String, Optional ByVal VerboseOnly As Boolean = False)
    If Not VerboseOnly Then
      rtbLog.Text = rtbLog.Text & str
    End If
    rtbLogVerbose.Text = Me.rtbLogVerbose.Text & str
  End Function

  ''' <summary>
  ''' Exactly one of the two logs is visible at a time.
  ''' </summary>
  Private Sub cbxVerbose_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxVerbose.CheckedChanged
    If cbxVerbose.Checked = True Then
      rtbLogVerbose.Visible = True
      rtbLog.Visible = False
    Else
      rtbLogVerbose.Visible = False
      rtbLog.Visible = True
    End If
  End Sub
End Class
