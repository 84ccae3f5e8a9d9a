' Stand-in for the ClearQuest client library (CCINTSVRLib): the application object that logs in
' sessions, the record browser and the record submit form. The sessions work on the database
' file named by CQ_DATABASE (see ClearQuestDatabase.vb); the two dialogs are in
' ClearQuestDialogs.vb.

Imports System.Windows.Forms
Imports ClearQuestOleServer

Namespace CCINTSVRLib

    Public Interface ICQApplication
        Function Sessions() As List(Of CQSession)
    End Interface

    Public Interface ICQSession
        Sub Logoff()
    End Interface

    Public Class CQApplication
        Implements ICQApplication

        Private ReadOnly mSessions As New List(Of CQSession)

        ' Logs in: reads the database file that CQ_DATABASE names. That file holds the only
        ' database there is, so it is opened whatever databaseName asks for; the caller compares
        ' the names. There are no passwords.
        Public Function GetSession(ByVal sessionName As String, Optional ByVal userName As String = "", Optional ByVal password As String = "", Optional ByVal databaseName As String = "") As CQSession
            Dim s As New CQSession(Me, New Session(DatabaseFile.Open()))
            mSessions.Add(s)
            Return s
        End Function

        ' The sessions logged in, as a copy, so that logging them off while walking it is safe.
        Public Function Sessions() As List(Of CQSession) Implements ICQApplication.Sessions
            Return New List(Of CQSession)(mSessions)
        End Function

        Friend Sub Remove(ByVal s As CQSession)
            mSessions.Remove(s)
        End Sub
    End Class

    Public Class CQSession
        Implements ICQSession

        Private ReadOnly mApplication As CQApplication
        Private ReadOnly mSession As Session

        Friend Sub New(ByVal app As CQApplication, ByVal session As Session)
            mApplication = app
            mSession = session
        End Sub

        Public ReadOnly Property OAdSession() As Session
            Get
                Return mSession
            End Get
        End Property

        Public Function GetCQEntityBrowser() As CQEntityBrowser
            Return New CQEntityBrowser()
        End Function

        Public Function CreateForm(ByVal entityDefName As String) As CQForm
            Return New CQForm(mSession, mSession.GetEntityDef(entityDefName))
        End Function

        Public Sub Logoff() Implements ICQSession.Logoff
            mApplication.Remove(Me)
        End Sub
    End Class

    ' The records picked in the record browser, counted from 0.
    Public Class AssociatedEntities
        Implements IEnumerable

        Private ReadOnly mItems As List(Of OAdEntity)

        Friend Sub New(ByVal items As List(Of OAdEntity))
            mItems = items
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return mItems.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As OAdEntity
            Get
                Return mItems(index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mItems.GetEnumerator()
        End Function
    End Class

    Public Enum CQEntityBrowserResponse
        BrowserResponseOK = 1
        BrowserResponseCancel = 2
    End Enum

    ' Lets the user pick records of a query family's record types.
    Public Class CQEntityBrowser
        Private mSelected As New AssociatedEntities(New List(Of OAdEntity))

        ' 1: several records may be picked; 0: one.
        Public Property SelectionMode() As Integer
        ' 0: the browser has a Cancel button; otherwise it has none.
        Public Property bMustReturnSelection() As Integer
        ' The stand-in's browser has no help.
        Public Property HelpFilePath() As String
        Public Property HelpID() As Integer

        ' Shows the records of the family's record types (filter must be ""). OK keeps the picked
        ' records for GetSelectedEntities.
        Public Function DisplayBrowser(ByVal title As String, ByVal familyName As String, ByVal filter As String, ByVal session As Session) As CQEntityBrowserResponse
            If filter <> "" Then Throw New NotSupportedException("The record browser takes no filter.")
            Dim recordTypes As List(Of String) = Nothing
            If Not session.Database.Families.TryGetValue(familyName, recordTypes) Then
                Throw New InvalidOperationException("There is no query family " & familyName & ".")
            End If
            Dim records As List(Of StoredRecord) = session.Database.Records.Where(Function(r) recordTypes.Contains(r.RecordType)).ToList()
            Using window As New CQEntityBrowserWindow(title, records, session.Database, SelectionMode = 1, bMustReturnSelection = 0)
                If window.ShowDialog() <> DialogResult.OK Then Return CQEntityBrowserResponse.BrowserResponseCancel
                Dim picked As New List(Of OAdEntity)
                For Each i As Integer In window.lstRecords.SelectedIndices
                    picked.Add(session.GetEntity(records(i).RecordType, records(i).Id))
                Next
                mSelected = New AssociatedEntities(picked)
            End Using
            Return CQEntityBrowserResponse.BrowserResponseOK
        End Function

        Public Function GetSelectedEntities() As AssociatedEntities
            Return mSelected
        End Function
    End Class

    ' The submit form for one record type: SetFieldValue fills it in, StartForm shows it.
    Public Class CQForm
        Private ReadOnly mSession As Session
        Private ReadOnly mDef As OAdEntityDef
        Private ReadOnly mValues As New Dictionary(Of String, String)

        Friend Sub New(ByVal session As Session, ByVal def As OAdEntityDef)
            mSession = session
            mDef = def
        End Sub

        ' Fills in a field of the form; an empty field name names no field and is ignored.
        Public Sub SetFieldValue(ByVal fieldName As String, ByVal value As String)
            If String.IsNullOrEmpty(fieldName) Then Exit Sub
            mDef.Field(fieldName)
            mValues(fieldName) = If(value, "")
        End Sub

        ' Shows the form (modal only). OK submits the record and returns its db id; Cancel returns 0.
        Public Function StartForm(ByVal modal As Boolean) As Integer
            If Not modal Then Throw New NotSupportedException("The record form is modal only.")
            Dim entity As OAdEntity = mSession.BuildEntity(mDef.GetName())
            Using window As New CQFormWindow(entity, mValues)
                If window.ShowDialog() = DialogResult.OK Then Return entity.DbId
            End Using
            entity.Revert()
            Return 0
        End Function
    End Class

End Namespace
