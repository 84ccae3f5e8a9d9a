Option Explicit On 
Option Strict On

Imports System.Windows.Forms

Partial Public Class frmConflictResolution
    ''' <summary>
    ''' Field whose two conflicting values this dialog shows.
    ''' </summary>
    Private mvarFieldProxy As FieldProxy

    ''' <summary>
    ''' Builds the dialog for one conflicting field. Skip is preselected, so confirming without a
    ''' choice keeps both values unchanged.
    ''' </summary>
    Public Sub New(ByVal FP As FieldProxy)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        mvarFieldProxy = FP
        I18N.InternationalizeForm(Me)
        PopulateTextFields()

        ' Default is skip the field.
        rbtnSkip.Checked = True

        btnHelp.Hide()
        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub PopulateTextFields()
        Dim mspfieldName As String
        mspfieldName = mvarFieldProxy.ProjectProxy.Project.Application.CustomFieldGetName(mvarFieldProxy.MSPFieldID)

        'The Custom Field Name may have not been set, so use the PjField if not
        If mspfieldName = "" Then
            mspfieldName = CStr(mvarFieldProxy.ProjectProxy.GetFieldName(mvarFieldProxy.MSPFieldID))
        End If

        'first label is informative of the two fields we are synchronizing
        Me.Text = I18N.ResString("strConflictResolution")
        lblExplanation.Text = I18N.ResStringFormatted("strConflictResolutionExplanation", _
                                                      mvarFieldProxy.TaskProxy.CQEntityID)
        lblCQ.Text = I18N.ResStringFormatted("strConflictResolutionCQField", mvarFieldProxy.CQFieldID)
        lblMSP.Text = I18N.ResStringFormatted("strConflictResolutionMSPField", mspfieldName)

        ' Next are the two values.  We need to be careful to print them in the same format 
        If mvarFieldProxy.DataType = VariantType.Date Then
            ' Both values use General Date, so the user compares like with like.
            tbxCQValue.Text = Format$(mvarFieldProxy.CQValue, "General Date")
            tbxMSPValue.Text = Format$(mvarFieldProxy.MSPValue, "General Date")
        Else
            tbxCQValue.Text = mvarFieldProxy.CQValue
            tbxMSPValue.Text = mvarFieldProxy.MSPValue
        End If

        'now the last three questions
        rbtnCQ.Text = I18N.ResString("strConflictResolutionCQTakesPrecedence")
        rbtnMSP.Text = I18N.ResString("strConflictResolutionMSPTakesPrecedence")
        rbtnSkip.Text = I18N.ResString("strConflictResolutionSkip")
        btnOK.Text = I18N.ResString("strOK")
        btnHelp.Text = I18N.ResString("strHelp")

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Hide ends ShowDialog but keeps the form, so the caller can still read which radio button
        ' is checked. With no control box, this button is the way to close the dialog.
        Me.Hide()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        MsgBox("Help!")
    End Sub
End Class
