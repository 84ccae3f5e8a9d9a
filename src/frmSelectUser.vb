Option Explicit On 
''' <summary>
''' Asks the user to map one plan resource to a tracking-system user. The caller reads Cancelled and
''' CQUser after the form hides.
''' </summary>
Public Class frmSelectUser

    '  private class variables to hold passed values as well as
    '  the user's selection
    Private mvarProjectProxy As ProjectProxy
    Private mvarMSPResource As MSProject.Resource
    ''' <summary>
    ''' Starts as True, so any exit other than Map User reports a cancel.
    ''' </summary>
    Private mvarCancelled As Boolean = True
    Private mvarCQUser As String

    Public Sub New(ByVal proxy As ProjectProxy, ByVal resource As MSProject.Resource)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        '  Push strings into UI
        I18N.InternationalizeForm(Me)

        ' Must be set before PopulateTextFields, which reads the resource name.
        mvarProjectProxy = proxy
        mvarMSPResource = resource

        PopulateTextFields()
        PopulateUserList()

        btnHelp.Hide()
    End Sub

    Public ReadOnly Property CQUser() As String
        Get
            CQUser = mvarCQUser
        End Get
    End Property
    Public ReadOnly Property Cancelled() As Boolean
        Get
            Cancelled = mvarCancelled
        End Get
    End Property


    Private Function PopulateTextFields()
        Me.Text = I18N.ResString("strSelectUser")
        lblExplanation.Text = I18N.ResStringFormatted("strSelectUserExplanation", mvarMSPResource.Name)
        btnMapUser.Text = I18N.ResString("strSelectUserMapUser")
        btnCancel.Text = I18N.ResString("strCancel")
        btnHelp.Text = I18N.ResString("strHelp")
    End Function

    Private Function PopulateUserList()
        Dim c As Collection = Me.mvarProjectProxy.GetValidCQUsers()
        Dim s As String
        For Each s In c
            ' Don't any valid CQ users that are already matched
            If Not Me.mvarProjectProxy.MSPResourceExists(s) Then
                lbxUsers.Items.Add(s)
            End If
        Next s
    End Function


    Private Sub btnMapUser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMapUser.Click
        ' With no selection the form stays open, CQUser stays unset and Cancelled stays True.
        If lbxUsers.SelectedItem Is Nothing Then
            Beep()
            Exit Sub
        End If

        '  Value was selected so get it and hide form (return to caller)
        mvarCancelled = False
        mvarCQUser = CStr(lbxUsers.SelectedItem)
        Me.Hide()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        mvarCancelled = True
        Me.Hide()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        MsgBox("Help!")
    End Sub
End Class
