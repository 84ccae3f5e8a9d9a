Option Explicit On

''
'' Mapping between a Microsoft Project field and a ClearQuest field
''

Public Class FieldMapping

#Region " Member Declarations "
    ''' <summary>
    ''' The ClearQuest record type this mapping applies to; it is stored as given, with no check for
    ''' an empty string or Nothing.
    ''' </summary>
    Private mvarCQRecordType As String
    ''' <summary>
    ''' The Project field is held as an Integer, and the ClearQuest field by its name.
    ''' </summary>
    Private mvarMSPField As Integer
    Private mvarCQField As String
    ''' <summary>
    ''' Precedence and DataType are plain integers that this class only stores and returns; nothing
    ''' here validates or interprets them.
    ''' </summary>
    Private mvarPrecedence As Integer
    Private mvarDataType As Integer
#End Region

#Region " Constructor "
    ''' <summary>
    ''' Copies all five arguments straight into the fields without validation, so a mapping can hold
    ''' empty names or any integer values; the properties below can change each value afterwards.
    ''' </summary>
    Public Sub New(ByVal CQRecordType As String, ByVal MSPField As Integer, ByVal CQField As String, ByVal Precedence As Integer, ByVal DataType As Integer)
        mvarCQRecordType = CQRecordType
        mvarMSPField = MSPField
        mvarCQField = CQField
        mvarPrecedence = Precedence
        mvarDataType = DataType
    End Sub
#End Region

#Region " Public Properties "
    Public Property CQRecordType() As String
        Get
            ' Each getter returns its value by assigning to the property's own name, which works
            ' like Return.
            CQRecordType = mvarCQRecordType
        End Get
        Set(ByVal Value As String)
            mvarCQRecordType = Value
        End Set
    End Property

    Public Property MSPField() As Integer
        Get
            MSPField = mvarMSPField
        End Get
        Set(ByVal Value As Integer)
            mvarMSPField = Value
        End Set
    End Property

    Public Property CQField() As String
        Get
            CQField = mvarCQField
        End Get
        Set(ByVal Value As String)
            mvarCQField = Value
        End Set
    End Property

    Public Property Precedence() As Integer
        Get
            Precedence = mvarPrecedence
        End Get
        Set(ByVal Value As Integer)
            mvarPrecedence = Value
        End Set
    End Property

    Public Property DataType() As Integer
        Get
            DataType = mvarDataType
        End Get
        Set(ByVal Value As Integer)
            mvarDataType = Value
        End Set
    End Property
#End Region

End Class
