Option Explicit On
Option Strict On

''' <summary>
''' One mapping between a Project task field and a ClearQuest entity field. Checksum holds the CRC
''' of the value at the last sync, and each side's own CRC is compared with it to tell which side
''' changed.
''' </summary>
Public Class FieldProxy
    Private mvarTaskProxy As New TaskProxy ' local copy
    Private mvarMSPFieldID As MSProject.PjField
    Private mvarCQFieldID As String
    Private mvarCQFieldValue As String
    Private mvarDataType As VariantType
    Private mvarProjectProxy As ProjectProxy ' local copy
    Private mvarChecksum As Integer
    ''' <summary>
    ''' Starts at 1, so conflicts take the ClearQuest value unless set otherwise.
    ''' </summary>
    Private mvarPrecedence As Integer = 1

    Public Sub New()

    End Sub

    Public Sub New(ByVal TP As TaskProxy)
        TaskProxy = TP
    End Sub

    Public Property TaskProxy() As TaskProxy
        Get
            TaskProxy = mvarTaskProxy
        End Get
        Set(ByVal Value As TaskProxy)
            mvarTaskProxy = Value
        End Set
    End Property

    Public Property MSPFieldID() As MSProject.PjField
        Get
            MSPFieldID = mvarMSPFieldID
        End Get
        Set(ByVal Value As MSProject.PjField)
            mvarMSPFieldID = Value
        End Set
    End Property

    Public Property CQFieldID() As String
        Get
            CQFieldID = mvarCQFieldID
        End Get
        Set(ByVal Value As String)
            mvarCQFieldID = Value
        End Set
    End Property

    Public Property DataType() As VariantType
        Get
            DataType = mvarDataType
        End Get
        Set(ByVal Value As VariantType)
            mvarDataType = Value
        End Set
    End Property

    Public Property ProjectProxy() As ProjectProxy
        Get
            ProjectProxy = mvarProjectProxy
        End Get
        Set(ByVal Value As ProjectProxy)
            mvarProjectProxy = Value
        End Set
    End Property

    Public Property Checksum() As Integer
        Get
            Checksum = mvarChecksum
        End Get
        Set(ByVal Value As Integer)
            mvarChecksum = Value
        End Set
    End Property

    ''' <summary>
    ''' Dates are hashed in General Date form, as MSPChecksum does, so that one moment gives the
    ''' same CRC from either side.
    ''' </summary>
    Public ReadOnly Property CQChecksum() As Integer
        Get
            Dim str As String
            If mvarDataType = VariantType.Date Then
                str = Format$(mvarCQFieldValue, "General Date")
                CQChecksum = CRC.GenCrc32(str)
            Else
                CQChecksum = CRC.GenCrc32(mvarCQFieldValue)
            End If
        End Get
    End Property

    Public ReadOnly Property MSPChecksum() As Integer
        Get
            Dim str As String
            If mvarDataType = VariantType.Date Then
                str = Format$(MSPValue, "General Date")
                MSPChecksum = CRC.GenCrc32(str)
            Else
                MSPChecksum = CRC.GenCrc32(MSPValue)
            End If
        End Get
    End Property

    ''' <summary>
    ''' For Date fields, any text that does not convert to a Date reads as "". For UserDefinedType
    ''' only the text before the first "%" is kept, so "text1%value" reads as "text1".
    ''' </summary>
    Public Property MSPValue() As String
        Get
            Dim str As String
            str = mvarTaskProxy.Task.GetField(MSPFieldID)
            If mvarDataType = VariantType.Date Then
                'Microsoft Project returns 'NA' or some other string when the field is empty
                On Error GoTo CauseError
                Dim d As Date
                d = CType(str, Date)
                ' Exit Property keeps a good date from falling into the CauseError handler below.
                MSPValue = str
                Exit Property
CauseError:
                MSPValue = ""
            Else
                If mvarDataType = VariantType.UserDefinedType Then
                    ' MSP Project returns "text1%value" or (other-text-field-type)%value
                    ' for this type
                    Dim parts() As String
                    Dim separator() As Char = {"%"c}
                    parts = str.Split(separator)
                    str = parts(0)
                End If
                MSPValue = str
            End If
        End Get
        Set(ByVal Value As String)
            mvarTaskProxy.Task.SetField(MSPFieldID, Value)
        End Set
    End Property

    Public Property CQValue() As String
        Get
            CQValue = mvarCQFieldValue
        End Get
        Set(ByVal Value As String)
            mvarCQFieldValue = Value
        End Set
    End Property

    ''' <summary>
    ''' 0 asks the user, 1 takes ClearQuest, 2 takes Project. Values outside the range are clamped,
    ''' so -3 becomes 0 and 7 becomes 2.
    ''' </summary>
    Public Property Precedence() As Integer
        Get
            Precedence = mvarPrecedence
        End Get
        Set(ByVal Value As Integer)
            If Value < 0 Then
                Value = 0
            ElseIf Value > 2 Then
                Value = 2
            End If
            mvarPrecedence = Value
        End Set
    End Property

    ''' <summary>
    ''' A missing entity loads an empty value. Checksum is reset to 0, which drops the last-synced
    ''' state, so both sides are then compared against 0.
    ''' </summary>
    Public Function PrepareForDataExchange(ByVal ent As ClearQuestOleServer.OAdEntity) As Object
        If Not ent Is Nothing Then
            mvarCQFieldValue = ClearQuestInterface.GetEntityFieldString(ent, mvarCQFieldID)
        Else
            mvarCQFieldValue = ""
        End If
        mvarChecksum = 0
    End Function

    Public Function PullFromCQ(ByVal frm As frmProgress) As Object
        Dim cqv As String               'temporary string used to hold CQValue
        Dim strFieldName As String      'Name of the field
        Dim mspv As String              'MSP value, perhaps updated
        Dim d As Date
        Dim args As Object()

        ' The resource names field is never written from ClearQuest.
        If MSPFieldID = MSProject.PjField.pjTaskResourceNames Then
            Exit Function
        End If

        mspv = MSPValue

        If DataType = VariantType.String Or DataType = VariantType.Integer _
                Or DataType = VariantType.UserDefinedType Then
            If mspv = CQValue Then
                GoTo Nochange
            End If
            On Error GoTo Failure
            MSPValue = CQValue
            ' Stores the value that was just written as the new baseline for change checks.
            Checksum = CRC.GenCrc32(CQValue)
            GoTo Success
        End If

        'Dates are a bit trickier to handle.  First, there is a difference in depth
        'of time stored by the properties.  MSP reports down to the minute while
        'CQ does down to the second.  That means that basically every time this
        'procedure is run, a change to the date would be flagged in one application
        'or the other if a simple string comparison were done.
        '
        'HOWEVER we have to check to make sure the data in those fields
        'still _can_ be compared, because after the initial export, the user is free
        'to mess around with the field values. 
        '
        'We keep track if the previous synch differently depending on whether MSP
        'or CQ changed most recently, so that when we're run a second time in a
        'row, where a different app was most recently changed we don't enter an
        'endless loop.

        If DataType = VariantType.Date Then

            If mspv = CQValue Then
                GoTo Nochange
            End If
            Dim newd As String
            'switch here and pull the newest data
            cqv = CQValue ' make sure CQValue isn't destroyed.
            ' An empty ClearQuest date clears the Project field.
            If (cqv = "") Then
                'empty date field in CQ, set to it empty in MSP
                On Error GoTo Failure
                MSPValue = ""
                Checksum = CRC.GenCrc32(cqv)
                GoTo Success
            Else
                On Error GoTo cqDateError
                ' A ClearQuest date that will not convert leaves the function with nothing written
                ' and nothing logged.
                d = CType(cqv, Date)
                'make sure the CQ date is valid for MSP
                On Error GoTo mspDateError
                ' Both sides are put in seconds form and compared first, so a value that only
                ' differs in format is not rewritten.
                mspv = Format$(d, "yyyy-MM-dd HH:mm:ss")
                'if the changes should not be doen (in seconds), skip.
                If IsDate(MSPValue) AndAlso mspv = Format$(CDate(MSPValue), "yyyy-MM-dd HH:mm:ss") Then GoTo Nochange
                newd = Format$(d, "General Date")
                On Error GoTo Failure
                MSPValue = newd
                Checksum = CRC.GenCrc32(cqv)
                GoTo Success
cqDateError:
                Err.Clear()
                Exit Function
mspDateError:
                Err.Clear()
                Exit Function

            End If
        End If

        'if we're here, then we don't yet synchronize this type of field
        Exit Function
Failure:
        ' Error 1101 gets its own log entry; any other error is logged as it is.
        If Err.Number = 1101 Then
            ' MSP will not let you modify certain fields for a summary task, so don't
            ' even trie
            If CBool(TaskProxy.Task.Summary) Then
                frm.LogMessage(I18N.ResStringFormatted("errUnableToSetParentTaskField"), True)
            Else
                'Something went wrong because the user did not enter a valid date,
                'or project is read-only or something.  Just log and send a
                'message to the user.
                args = New Object() {mvarProjectProxy.GetFieldName(mvarMSPFieldID), mvarTaskProxy.CQEntityID}
                frm.LogMessage(I18N.ResStringFormatted("errUnableToSetField", args), True)
            End If
            'clear whatever error occured because we already handled it
            Err.Clear()
        ElseIf Err.Number <> 0 Then
            frm.LogMessage(I18N.ResStringFormatted("errGeneral", Err.Number, Err.Description) & vbCrLf, False)
        End If

        Exit Function

Success:
        strFieldName = ProjectProxy.Project.Application.CustomFieldGetName(MSPFieldID)
        If strFieldName = "" Then ' not defined, so use the PjField string
            strFieldName = CStr(mvarProjectProxy.GetFieldName(MSPFieldID))
        End If
        ' On the string path mspv still holds the Project value from before the write. On the date
        ' path it holds the reformatted ClearQuest date.
        args = New Object() {CQFieldID, strFieldName, mspv, CQValue}
        frm.LogMessage(I18N.ResStringFormatted("strImportCQChanged", args), True)

        Exit Function
Nochange:
        'The MSP and CQValue did not change.  This is good.
        args = New Object() {CQFieldID}
        frm.LogMessage(I18N.ResStringFormatted("strImportFieldHasNotChanged", args), True)

    End Function

    ''' <summary>
    ''' Writes the Project value into the ClearQuest entity. It does not update Checksum.
    ''' </summary>
    Public Function PushToCQ(ByVal frm As frmProgress) As Object
        Dim prevCQValue As String
        Dim strFieldName As String
        Dim mspv As String
        Dim args As Object()

        'See comments in PullFromCQ
        mspv = MSPValue
        If MSPFieldID = MSProject.PjField.pjTaskName Then
            ' ClearQuest gets at most 125 characters, so a 130-character name is logged and sent
            ' as its first 125.
            If Len(mspv) > 125 Then
                frm.LogMessage(I18N.ResString("errTaskNameTooLong"), True)
                mspv = Left(mspv, 125)
            End If
        End If

        If DataType = VariantType.Date Then
            If mspv Is Nothing Or mspv = "" Then
                mspv = ""
            Else
                On Error GoTo cqDateError
                ' Dates go to ClearQuest as "yyyy-MM-dd HH:mm:ss". Text that will not convert is
                ' sent as "", which empties the ClearQuest field.
                mspv = Format$(CType(mspv, Date), "yyyy-MM-dd HH:mm:ss")
                ' Disarms the handler and jumps past it, so a later error cannot blank a good date.
                On Error GoTo 0
                GoTo ShouldBeOK
cqDateError:
                mspv = ""
            End If
        End If

ShouldBeOK:
        strFieldName = ProjectProxy.Project.Application.CustomFieldGetName(MSPFieldID)
        If strFieldName = "" Then ' not defined, so use the PjField string
            strFieldName = CStr(mvarProjectProxy.GetFieldName(MSPFieldID))
        End If

        If CQValue <> mspv Then
            prevCQValue = CQValue
            ' Note that from now on CQValue should reflect the _current_ value
            mvarCQFieldValue = mspv
            mvarTaskProxy.Entity.SetFieldValue(CQFieldID, mspv)
            args = New Object() {strFieldName, prevCQValue, mspv, CQFieldID}
            frm.LogMessage(I18N.ResStringFormatted("strExportMSPChanged", args), True)
            ' Marks the owning TaskProxy as having a modified entity.
            mvarTaskProxy.CQChanged = True
        Else
            args = New Object() {strFieldName}
            frm.LogMessage(I18N.ResStringFormatted("strExportFieldHasNotChanged", args), True)
        End If
    End Function

    ''' <summary>
    ''' Returns False only when the conflict dialog is left without choosing either side. In that
    ''' case neither side is written.
    ''' </summary>
    Public Function Synchronize(ByVal frm As frmProgress) As Boolean
        If BothChanged() Then
            'never should be called if there's no conflict,
            'Both values have changed from what was last known.  We
            'now need to decide which to use
            'For now, if the Precedence = 0, then we ask the user what to
            'do, if it's 1 use CQ, if it's 2 use MSP
            If Precedence = 0 Then
                Dim frmConflict As New frmConflictResolution(Me)
                ' Skip is preselected in the dialog, so pressing OK without a choice falls through
                ' to Return False.
                frmConflict.ShowDialog()
                If frmConflict.rbtnCQ.Checked Then
                    PullFromCQ(frm)
                ElseIf frmConflict.rbtnMSP.Checked Then
                    PushToCQ(frm)
                Else
                    'pressed Escape button on dialog or something
                    Return (False)
                End If
            ElseIf Precedence = 1 Then
                PullFromCQ(frm)
            ElseIf Precedence = 2 Then
                PushToCQ(frm)
            End If
            Return (True)
        End If

        ' Both flags cannot be set here, because BothChanged was handled above.
        If CQChanged() Then
            PullFromCQ(frm)
        ElseIf MSPChanged() Then
            PushToCQ(frm)
        Else
            Dim strFieldName As String
            Dim args As Object()
            strFieldName = ProjectProxy.Project.Application.CustomFieldGetName(MSPFieldID)
            If strFieldName = "" Then ' not defined, so use the PjField string
                strFieldName = CStr(mvarProjectProxy.GetFieldName(MSPFieldID))
            End If
            args = New Object() {CQFieldID, strFieldName}
            frm.LogMessage(I18N.ResStringFormatted("strSynchronizeFieldHasNotChanged", args), True)
        End If
        Return (True)
    End Function

    Public Function BothChanged() As Boolean
        ' If both were modified since the last time the task was 
        ' synchronized then we return "true", otherwise "false"
        BothChanged = (MSPChanged() And CQChanged())
    End Function

    Public Function MSPChanged() As Boolean
        If (MSPChecksum = Checksum) Then
            MSPChanged = False
        Else
            MSPChanged = True
        End If
    End Function

    Public Function CQChanged() As Boolean
        If (CQChecksum = Checksum) Then
            CQChanged = False
        Else
            CQChanged = True
        End If
    End Function

End Class
