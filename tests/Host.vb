' Plays the host's part for a test, as example/ does: a plan file in a fresh folder, a copy of the
' sample database named by CQ_DATABASE, the add-in connected to the stand-in Project, and menu
' buttons clicked by their tags. Dispose shuts the add-in down, as every test must.
Friend Class Host
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "cqmsp-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly PlanPath As String = Path.Combine(Folder, "plan.xml")
    Public ReadOnly DatabasePath As String = Path.Combine(Folder, "db.xml")
    Public ReadOnly App As New MSProject.Application
    Private ReadOnly mvarAddIn As New CQMSPInt.Connect
    Private mvarCustom As Array = New Object() {}
    Private mvarClosed As Boolean

    ' Tasks as (name, level) pairs or a whole plan file; Nothing opens no plan at all.
    Public Sub New(ByVal planXml As String, Optional ByVal database As XDocument = Nothing)
        Directory.CreateDirectory(Folder)
        If database Is Nothing Then database = Sample()
        database.Save(DatabasePath)
        Environment.SetEnvironmentVariable("CQ_DATABASE", DatabasePath)
        If planXml IsNot Nothing Then
            File.WriteAllText(PlanPath, planXml)
            App.FileOpen(PlanPath)
        End If
        mvarAddIn.OnConnection(App, AddInDesignerObjects.ext_ConnectMode.ext_cm_Startup, New AddIn, mvarCustom)
    End Sub

    Public Shared Function Sample() As XDocument
        Return XDocument.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SampleDatabase.xml"))
    End Function

    ' A plan of the named top-level tasks.
    Public Shared Function Plan(ByVal ParamArray tasks() As String) As String
        Return "<plan revision=""1""><resources><resource name=""alice""/><resource name=""dave""/></resources><tasks>" &
            String.Concat(tasks.Select(Function(t) "<task name=""" & t & """/>")) & "</tasks></plan>"
    End Function

    Public Function Button(ByVal tag As String) As Office.CommandBarButton
        Return CType(App.CommandBars.Item("Tools").FindControl(Office.MsoControlType.msoControlButton, , tag), Office.CommandBarButton)
    End Function

    ' Clicks the menu button with this tag while the steps answer its dialogs.
    Public Function Click(ByVal tag As String, ByVal ParamArray steps() As Func(Of Form, Boolean)) As DialogDriver
        Dim target = Button(tag)
        Return DialogDriver.Run(Sub() target.Execute(), steps)
    End Function

    ' Admin > Link choosing Text1 to Text5, then the 'columns added' message.
    Public Function Link() As DialogDriver
        Return Click("ClearQuestLink", AddressOf ChooseFiveColumns, DialogDriver.Answer(DialogResult.OK))
    End Function

    Private Shared Function ChooseFiveColumns(ByVal f As Form) As Boolean
        Dim available = CType(DialogDriver.Find(f, "lstAvailable"), ListBox)
        For i = 1 To 5
            available.SelectedIndex = 0
        Next
        CType(DialogDriver.Find(f, "btnOK"), Button).PerformClick()
        Return True
    End Function

    Public ReadOnly Property Project() As MSProject.Project
        Get
            Return App.ActiveProject
        End Get
    End Property

    ' A task's field by the task's name and the field's PjField name.
    Public Function Field(ByVal task As String, ByVal name As String) As String
        Return Project.Tasks.First(Function(t) t.Name = task).GetField(CType([Enum].Parse(GetType(MSProject.PjField), name), MSProject.PjField))
    End Function

    Public Function Database() As XDocument
        Return XDocument.Load(DatabasePath)
    End Function

    ' The records of one type in the database file, by id.
    Public Function Records(ByVal type As String) As Dictionary(Of String, XElement)
        Return Database().Descendants("record").Where(Function(r) r.@type = type).ToDictionary(Function(r) r.@id)
    End Function

    ' The mapping entries in a plan file, joined from all parts of the mapping property.
    Public Shared Function Mappings(ByVal plan As XDocument) As String()
        Dim parts = plan...<property>.Where(Function(p) p.@name.Contains(":TaskFieldMapping")).
            OrderBy(Function(p) CInt("0" & p.@name.Split(":"c)(1).Substring(16)))
        Return String.Concat(parts.Select(Function(p) p.@value)).Split(" "c)
    End Function

    ' Shuts the add-in down and writes the plan back to its file, which it returns.
    Public Function Close() As XDocument
        Dispose()
        Project.SaveAs()
        Return XDocument.Load(PlanPath)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If mvarClosed Then Return
        mvarClosed = True
        mvarAddIn.OnBeginShutdown(mvarCustom)
    End Sub

    Public Class AddIn
        Public ReadOnly Property ProgId As String = "CQMSPInt.Connect"
    End Class
End Class
