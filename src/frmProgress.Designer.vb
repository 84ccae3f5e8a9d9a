Option Strict Off
Option Explicit On
Partial Class frmProgress
#Region "Windows Form Designer generated code "
    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' If we are shutting down, call OnStop (if we were started at all)
        'to let the importer, exporter or copier clean things up
        If mvarStarted Then
            mvarActor.OnStop(Me)
        End If
        If Disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.btnStartStop = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.btnHelp = New System.Windows.Forms.Button
        Me.rtbLog = New System.Windows.Forms.RichTextBox
        Me.progress = New System.Windows.Forms.ProgressBar
        Me.btnSaveLog = New System.Windows.Forms.Button
        Me.ProgTimer = New System.Windows.Forms.Timer(Me.components)
        Me.cbxVerbose = New System.Windows.Forms.CheckBox
        Me.ProgGroup = New System.Windows.Forms.GroupBox
        Me.rtbLogVerbose = New System.Windows.Forms.RichTextBox
        Me.rbtnBoth = New System.Windows.Forms.RadioButton
        Me.rbtnCQOnly = New System.Windows.Forms.RadioButton
        Me.rbtnMSPOnly = New System.Windows.Forms.RadioButton
        Me.ProgGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnStartStop
        '
        Me.btnStartStop.Location = New System.Drawing.Point(456, 8)
        Me.btnStartStop.Name = "btnStartStop"
        Me.btnStartStop.Size = New System.Drawing.Size(88, 24)
        Me.btnStartStop.TabIndex = 1
        Me.btnStartStop.Text = "Start"
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(456, 40)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(88, 24)
        Me.btnClose.TabIndex = 2
        Me.btnClose.Text = "Close"
        '
        'btnHelp
        '
        Me.btnHelp.Location = New System.Drawing.Point(456, 72)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(88, 24)
        Me.btnHelp.TabIndex = 3
        Me.btnHelp.Text = "Help"
        '
        'rtbLog
        '
        Me.rtbLog.Location = New System.Drawing.Point(16, 40)
        Me.rtbLog.Name = "rtbLog"
        Me.rtbLog.ReadOnly = True
        Me.rtbLog.Size = New System.Drawing.Size(504, 152)
        Me.rtbLog.TabIndex = 4
        Me.rtbLog.Text = ""
        Me.rtbLog.WordWrap = False
        '
        'progress
        '
        Me.progress.Location = New System.Drawing.Point(8, 208)
        Me.progress.Name = "progress"
        Me.progress.Size = New System.Drawing.Size(424, 24)
        Me.progress.TabIndex = 6
        '
        'btnSaveLog
        '
        Me.btnSaveLog.Location = New System.Drawing.Point(440, 208)
        Me.btnSaveLog.Name = "btnSaveLog"
        Me.btnSaveLog.Size = New System.Drawing.Size(88, 24)
        Me.btnSaveLog.TabIndex = 7
        Me.btnSaveLog.Text = "Save Log"
        '
        'ProgTimer
        '
        '
        'cbxVerbose
        '
        Me.cbxVerbose.Location = New System.Drawing.Point(16, 16)
        Me.cbxVerbose.Name = "cbxVerbose"
        Me.cbxVerbose.Size = New System.Drawing.Size(504, 16)
        Me.cbxVerbose.TabIndex = 8
        '
        'ProgGroup
        '
        Me.ProgGroup.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnSaveLog, Me.progress, Me.rtbLog, Me.cbxVerbose, Me.rtbLogVerbose})
        Me.ProgGroup.Location = New System.Drawing.Point(8, 112)
        Me.ProgGroup.Name = "ProgGroup"
        Me.ProgGroup.Size = New System.Drawing.Size(536, 240)
        Me.ProgGroup.TabIndex = 9
        Me.ProgGroup.TabStop = False
        Me.ProgGroup.Text = "Progress"
        '
        'rtbLogVerbose
        '
        Me.rtbLogVerbose.Location = New System.Drawing.Point(16, 40)
        Me.rtbLogVerbose.Name = "rtbLogVerbose"
        Me.rtbLogVerbose.ReadOnly = True
        Me.rtbLogVerbose.Size = New System.Drawing.Size(504, 152)
        Me.rtbLogVerbose.TabIndex = 13
        Me.rtbLogVerbose.Text = ""
        Me.rtbLogVerbose.WordWrap = False
        '
        'rbtnBoth
        '
        Me.rbtnBoth.Location = New System.Drawing.Point(16, 16)
        Me.rbtnBoth.Name = "rbtnBoth"
        Me.rbtnBoth.Size = New System.Drawing.Size(424, 16)
        Me.rbtnBoth.TabIndex = 10
        '
        'rbtnCQOnly
        '
        Me.rbtnCQOnly.Location = New System.Drawing.Point(16, 80)
        Me.rbtnCQOnly.Name = "rbtnCQOnly"
        Me.rbtnCQOnly.Size = New System.Drawing.Size(424, 16)
        Me.rbtnCQOnly.TabIndex = 11
        '
        'rbtnMSPOnly
        '
        Me.rbtnMSPOnly.Location = New System.Drawing.Point(16, 48)
        Me.rbtnMSPOnly.Name = "rbtnMSPOnly"
        Me.rbtnMSPOnly.Size = New System.Drawing.Size(424, 16)
        Me.rbtnMSPOnly.TabIndex = 12
        '
        'frmProgress
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(552, 359)
        Me.ControlBox = False
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.rbtnMSPOnly, Me.rbtnCQOnly, Me.rbtnBoth, Me.ProgGroup, Me.btnHelp, Me.btnClose, Me.btnStartStop})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmProgress"
        Me.ProgGroup.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents rtbLog As System.Windows.Forms.RichTextBox
    Friend WithEvents progress As System.Windows.Forms.ProgressBar
    Friend WithEvents btnSaveLog As System.Windows.Forms.Button
    Friend WithEvents ProgTimer As System.Windows.Forms.Timer
    Friend WithEvents cbxVerbose As System.Windows.Forms.CheckBox
    Friend WithEvents btnStartStop As System.Windows.Forms.Button
    Friend WithEvents ProgGroup As System.Windows.Forms.GroupBox
    Friend WithEvents rbtnBoth As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnCQOnly As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnMSPOnly As System.Windows.Forms.RadioButton
    Friend WithEvents rtbLogVerbose As System.Windows.Forms.RichTextBox
#End Region
End Class
