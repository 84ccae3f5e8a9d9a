' Stand-in for Microsoft Project's object model (MSProject), the host of the add-in: it holds one
' plan (tasks in outline order, resources, assignments, custom document properties and custom task
' fields) and lets the add-in's calls act on it. No scheduling: every value is what the plan file
' or a call put there. The plan file is a small XML format of its own (see Project); the example
' opens it with Application.FileOpen and writes it back with Project.SaveAs. Only what src/ and the
' example use.

Namespace MSProject

    ''' <summary>
    ''' Task field ids, named as the add-in's code names them (its 'strpj... comments and resource
    ''' names). GetField and SetField take every member.
    ''' </summary>
    Public Enum PjField
        pjTaskWork = 188743680
        pjTaskBaselineWork = 188743681
        pjTaskActualWork = 188743682
        pjTaskWorkVariance = 188743683
        pjTaskRemainingWork = 188743684
        pjTaskCost = 188743685
        pjTaskBaselineCost = 188743686
        pjTaskActualCost = 188743687
        pjTaskFixedCost = 188743688
        pjTaskCostVariance = 188743689
        pjTaskRemainingCost = 188743690
        pjTaskBCWP = 188743691
        pjTaskBCWS = 188743692
        pjTaskSV = 188743693
        pjTaskName = 188743694
        pjTaskNotes = 188743695
        pjTaskConstraintType = 188743697
        pjTaskConstraintDate = 188743698
        pjTaskCritical = 188743699
        pjTaskDelay = 188743700
        pjTaskLevelDelay = 188743700
        pjTaskFreeSlack = 188743701
        pjTaskTotalSlack = 188743702
        pjTaskID = 188743703
        pjTaskMilestone = 188743704
        pjTaskPriority = 188743705
        pjTaskSubproject = 188743706
        pjTaskBaselineDuration = 188743707
        pjTaskActualDuration = 188743708
        pjTaskDuration = 188743709
        pjTaskDurationVariance = 188743710
        pjTaskRemainingDuration = 188743711
        pjTaskPercentComplete = 188743712
        pjTaskPercentWorkComplete = 188743713
        pjTaskFixedDuration = 188743714
        pjTaskStart = 188743715
        pjTaskFinish = 188743716
        pjTaskEarlyStart = 188743717
        pjTaskEarlyFinish = 188743718
        pjTaskLateStart = 188743719
        pjTaskLateFinish = 188743720
        pjTaskActualStart = 188743721
        pjTaskActualFinish = 188743722
        pjTaskBaselineStart = 188743723
        pjTaskBaselineFinish = 188743724
        pjTaskStartVariance = 188743725
        pjTaskFinishVariance = 188743726
        pjTaskPredecessors = 188743727
        pjTaskSuccessors = 188743728
        pjTaskResourceNames = 188743729
        pjTaskResourceInitials = 188743730
        pjTaskText1 = 188743731
        pjTaskStart1 = 188743732
        pjTaskFinish1 = 188743733
        pjTaskText2 = 188743734
        pjTaskStart2 = 188743735
        pjTaskFinish2 = 188743736
        pjTaskText3 = 188743737
        pjTaskStart3 = 188743738
        pjTaskFinish3 = 188743739
        pjTaskText4 = 188743740
        pjTaskStart4 = 188743741
        pjTaskFinish4 = 188743742
        pjTaskText5 = 188743743
        pjTaskStart5 = 188743744
        pjTaskFinish5 = 188743745
        pjTaskText6 = 188743746
        pjTaskText7 = 188743747
        pjTaskText8 = 188743748
        pjTaskText9 = 188743749
        pjTaskText10 = 188743750
        pjTaskMarked = 188743751
        pjTaskFlag1 = 188743752
        pjTaskFlag2 = 188743753
        pjTaskFlag3 = 188743754
        pjTaskFlag4 = 188743755
        pjTaskFlag5 = 188743756
        pjTaskFlag6 = 188743757
        pjTaskFlag7 = 188743758
        pjTaskFlag8 = 188743759
        pjTaskFlag9 = 188743760
        pjTaskFlag10 = 188743761
        pjTaskRollup = 188743762
        pjTaskCV = 188743763
        pjTaskProject = 188743764
        pjTaskNumber1 = 188743767
        pjTaskNumber2 = 188743768
        pjTaskNumber3 = 188743769
        pjTaskNumber4 = 188743770
        pjTaskNumber5 = 188743771
        pjTaskSummary = 188743772
        pjTaskCreated = 188743773
        pjTaskSheetNotes = 188743774
        pjTaskObjects = 188743777
        pjTaskLinkedFields = 188743778
        pjTaskResume = 188743779
        pjTaskStop = 188743780
        pjTaskResumeNoEarlierThan = 188743781
        pjTaskOutlineNumber = 188743782
        pjTaskDuration1 = 188743783
        pjTaskDuration2 = 188743784
        pjTaskDuration3 = 188743785
        pjTaskCost1 = 188743786
        pjTaskCost2 = 188743787
        pjTaskCost3 = 188743788
        pjTaskHideBar = 188743789
        pjTaskConfirmed = 188743790
        pjTaskContact = 188743792
        pjTaskResourceGroup = 188743793
        pjTaskACWP = 188743800
        pjTaskType = 188743808
        pjTaskRecurring = 188743809
        pjTaskEffortDriven = 188743812
        pjTaskOvertimeWork = 188743843
        pjTaskActualOvertimeWork = 188743844
        pjTaskRemainingOvertimeWork = 188743845
        pjTaskRegularWork = 188743846
        pjTaskOvertimeCost = 188743848
        pjTaskActualOvertimeCost = 188743849
        pjTaskRemainingOvertimeCost = 188743850
        pjTaskFixedCostAccrual = 188743880
        pjTaskIndicators = 188743885
        pjTaskHyperlink = 188743897
        pjTaskHyperlinkAddress = 188743898
        pjTaskHyperlinkSubAddress = 188743899
        pjTaskHyperlinkHref = 188743900
        pjTaskIsAssignment = 188743904
        pjTaskOverallocated = 188743905
        pjTaskExternalTask = 188743912
        pjTaskSubprojectReadOnly = 188743926
        pjTaskResponsePending = 188743930
        pjTaskTeamStatusPending = 188743931
        pjTaskLevelCanSplit = 188743932
        pjTaskLevelAssignments = 188743933
        pjTaskWorkContour = 188743936
        pjTaskCost4 = 188743938
        pjTaskCost5 = 188743939
        pjTaskCost6 = 188743940
        pjTaskCost7 = 188743941
        pjTaskCost8 = 188743942
        pjTaskCost9 = 188743943
        pjTaskCost10 = 188743944
        pjTaskDate1 = 188743945
        pjTaskDate2 = 188743946
        pjTaskDate3 = 188743947
        pjTaskDate4 = 188743948
        pjTaskDate5 = 188743949
        pjTaskDate6 = 188743950
        pjTaskDate7 = 188743951
        pjTaskDate8 = 188743952
        pjTaskDate9 = 188743953
        pjTaskDate10 = 188743954
        pjTaskDuration4 = 188743955
        pjTaskDuration5 = 188743956
        pjTaskDuration6 = 188743957
        pjTaskDuration7 = 188743958
        pjTaskDuration8 = 188743959
        pjTaskDuration9 = 188743960
        pjTaskDuration10 = 188743961
        pjTaskStart6 = 188743962
        pjTaskFinish6 = 188743963
        pjTaskStart7 = 188743964
        pjTaskFinish7 = 188743965
        pjTaskStart8 = 188743966
        pjTaskFinish8 = 188743967
        pjTaskStart9 = 188743968
        pjTaskFinish9 = 188743969
        pjTaskStart10 = 188743970
        pjTaskFinish10 = 188743971
        pjTaskFlag11 = 188743972
        pjTaskFlag12 = 188743973
        pjTaskFlag13 = 188743974
        pjTaskFlag14 = 188743975
        pjTaskFlag15 = 188743976
        pjTaskFlag16 = 188743977
        pjTaskFlag17 = 188743978
        pjTaskFlag18 = 188743979
        pjTaskFlag19 = 188743980
        pjTaskFlag20 = 188743981
        pjTaskNumber6 = 188743982
        pjTaskNumber7 = 188743983
        pjTaskNumber8 = 188743984
        pjTaskNumber9 = 188743985
        pjTaskNumber10 = 188743986
        pjTaskNumber11 = 188743987
        pjTaskNumber12 = 188743988
        pjTaskNumber13 = 188743989
        pjTaskNumber14 = 188743990
        pjTaskNumber15 = 188743991
        pjTaskNumber16 = 188743992
        pjTaskNumber17 = 188743993
        pjTaskNumber18 = 188743994
        pjTaskNumber19 = 188743995
        pjTaskNumber20 = 188743996
        pjTaskText11 = 188743997
        pjTaskText12 = 188743998
        pjTaskText13 = 188743999
        pjTaskText14 = 188744000
        pjTaskText15 = 188744001
        pjTaskText16 = 188744002
        pjTaskText17 = 188744003
        pjTaskText18 = 188744004
        pjTaskText19 = 188744005
        pjTaskText20 = 188744006
        pjTaskText21 = 188744007
        pjTaskText22 = 188744008
        pjTaskText23 = 188744009
        pjTaskText24 = 188744010
        pjTaskText25 = 188744011
        pjTaskText26 = 188744012
        pjTaskText27 = 188744013
        pjTaskText28 = 188744014
        pjTaskText29 = 188744015
        pjTaskText30 = 188744016
        pjTaskResourcePhonetics = 188744029
        pjTaskIndex = 188744040
        pjTaskAssignmentDelay = 188744046
        pjTaskAssignmentUnits = 188744047
        pjTaskCostRateTable = 188744048
        pjTaskPreleveledStart = 188744049
        pjTaskPreleveledFinish = 188744050
        pjTaskEstimated = 188744076
        pjTaskIgnoreResourceCalendar = 188744079
        pjTaskCalendar = 188744082
        pjTaskDuration1Estimated = 188744083
        pjTaskDuration2Estimated = 188744084
        pjTaskDuration3Estimated = 188744085
        pjTaskDuration4Estimated = 188744086
        pjTaskDuration5Estimated = 188744087
        pjTaskDuration6Estimated = 188744088
        pjTaskDuration7Estimated = 188744089
        pjTaskDuration8Estimated = 188744090
        pjTaskDuration9Estimated = 188744091
        pjTaskDuration10Estimated = 188744092
        pjTaskBaselineDurationEstimated = 188744093
        pjTaskOutlineCode1 = 188744096
        pjTaskOutlineCode2 = 188744098
        pjTaskOutlineCode3 = 188744100
        pjTaskOutlineCode4 = 188744102
        pjTaskOutlineCode5 = 188744104
        pjTaskOutlineCode6 = 188744106
        pjTaskOutlineCode7 = 188744108
        pjTaskOutlineCode8 = 188744110
        pjTaskOutlineCode9 = 188744112
        pjTaskOutlineCode10 = 188744114
        pjTaskDeadline = 188744117
        pjTaskStartSlack = 188744118
        pjTaskFinishSlack = 188744119
        pjTaskVAC = 188744121
        pjTaskGroupBySummary = 188744126
        pjTaskResourceType = 188744131
        pjTaskHyperlinkScreenTip = 188744132
    End Enum

    ''' <summary>
    ''' The custom task fields (Text1 to Text30, see frmSelectTaskColumns); the code passes them as
    ''' numbers. They hold at most 255 characters. The custom-field methods of Application take any
    ''' PjField id.
    ''' </summary>
    Public Enum PjCustomField
        pjTaskText1 = 188743731
    End Enum

    ''' <summary>
    ''' What CustomFieldProperties sets. The code also passes 0 and 2 as bare numbers; every number
    ''' is kept as given.
    ''' </summary>
    Public Enum PjCustomFieldAttribute
        pjFieldAttributeFormula = 1
    End Enum

    ''' <summary>How a custom field rolls up to summary tasks: 10 is the code's "turn off the summation".</summary>
    Public Enum PjSummaryCalc
        pjCalcNone = 10
    End Enum

    ''' <summary>The part of a value-list item CustomFieldValueListGetItem returns: its value.</summary>
    Public Enum PjValueListItem
        pjValueListValue = 0
    End Enum

    ''' <summary>Facts about field ids, and the error numbers the stand-in raises.</summary>
    Friend Module PlanFields
        ''' <summary>Project will not do that (the number the add-in's callers test for).</summary>
        Friend Const ErrNotAllowed As Integer = 1101
        ''' <summary>No such field or task (the add-in reports it as an incomplete task).</summary>
        Friend Const ErrNotFound As Integer = -2147467259
        ''' <summary>No project is open ("object required").</summary>
        Friend Const ErrNoProject As Integer = 424

        Private ReadOnly mIdsByName As New Dictionary(Of String, Integer)
        Private ReadOnly mNamesById As New SortedDictionary(Of Integer, String)

        ''' <summary>The date fields: those the add-in offers as dates (type 4 in FindMappableMSPTaskFields).</summary>
        Private ReadOnly mDateFields As New HashSet(Of PjField)(New PjField() {
            PjField.pjTaskStart, PjField.pjTaskFinish, PjField.pjTaskActualStart, PjField.pjTaskActualFinish,
            PjField.pjTaskBaselineStart, PjField.pjTaskBaselineFinish, PjField.pjTaskEarlyStart, PjField.pjTaskEarlyFinish,
            PjField.pjTaskLateStart, PjField.pjTaskLateFinish, PjField.pjTaskPreleveledStart, PjField.pjTaskPreleveledFinish,
            PjField.pjTaskConstraintDate, PjField.pjTaskCreated, PjField.pjTaskDeadline, PjField.pjTaskResume, PjField.pjTaskStop,
            PjField.pjTaskDate1, PjField.pjTaskDate2, PjField.pjTaskDate3, PjField.pjTaskDate4, PjField.pjTaskDate5,
            PjField.pjTaskDate6, PjField.pjTaskDate7, PjField.pjTaskDate8, PjField.pjTaskDate9, PjField.pjTaskDate10,
            PjField.pjTaskStart1, PjField.pjTaskStart2, PjField.pjTaskStart3, PjField.pjTaskStart4, PjField.pjTaskStart5,
            PjField.pjTaskStart6, PjField.pjTaskStart7, PjField.pjTaskStart8, PjField.pjTaskStart9, PjField.pjTaskStart10,
            PjField.pjTaskFinish1, PjField.pjTaskFinish2, PjField.pjTaskFinish3, PjField.pjTaskFinish4, PjField.pjTaskFinish5,
            PjField.pjTaskFinish6, PjField.pjTaskFinish7, PjField.pjTaskFinish8, PjField.pjTaskFinish9, PjField.pjTaskFinish10})

        Sub New()
            ' Where two names share an id, the plan file writes the first in ordinal order.
            For Each name As String In [Enum].GetNames(GetType(PjField)).OrderBy(Function(n) n, StringComparer.Ordinal)
                Dim id As Integer = CInt([Enum].Parse(GetType(PjField), name))
                mIdsByName(name) = id
                If Not mNamesById.ContainsKey(id) Then mNamesById(id) = name
            Next
        End Sub

        Friend Function IsField(ByVal id As Integer) As Boolean
            Return mNamesById.ContainsKey(id)
        End Function

        Friend Function FieldName(ByVal id As Integer) As String
            Return mNamesById(id)
        End Function

        Friend Function TryFieldId(ByVal name As String, ByRef id As Integer) As Boolean
            Return mIdsByName.TryGetValue(name, id)
        End Function

        Friend Function AllFieldIds() As ICollection(Of Integer)
            Return mNamesById.Keys
        End Function

        Friend Function IsDateField(ByVal id As Integer) As Boolean
            Return mDateFields.Contains(CType(id, PjField))
        End Function

        Friend Function IsTextField(ByVal id As Integer) As Boolean
            Return [Enum].GetName(GetType(PjField), id) Like "pjTaskText#*"
        End Function

        ''' <summary>A date as the stand-in gives it back: yyyy-MM-dd HH:mm:ss. False when text is no date.</summary>
        Friend Function TryDateText(ByVal text As String, ByRef result As String) As Boolean
            Dim d As Date
            If Date.TryParse(text, System.Globalization.CultureInfo.CurrentCulture, System.Globalization.DateTimeStyles.None, d) OrElse
               Date.TryParse(text, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, d) Then
                result = d.ToString("yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)
                Return True
            End If
            Return False
        End Function

        ''' <summary>Reads Yes/No, True/False or 1/0 (any case). False when text is none of them.</summary>
        Friend Function TryFlag(ByVal text As String, ByRef result As Boolean) As Boolean
            Select Case text.Trim().ToLowerInvariant()
                Case "yes", "true", "1"
                    result = True
                Case "no", "false", "0"
                    result = False
                Case Else
                    Return False
            End Select
            Return True
        End Function
    End Module

    ''' <summary>
    ''' The host: the command bars, the active project, and the custom task fields of the active
    ''' project (the methods take the field id as Integer, so PjField and PjCustomField both pass).
    ''' </summary>
    Public Class Application
        Private mActiveProject As Project
        Private ReadOnly mCommandBars As New Office.CommandBars()

        ''' <summary>The open plan; Nothing when none is open.</summary>
        Public ReadOnly Property ActiveProject() As Project
            Get
                Return mActiveProject
            End Get
        End Property

        Public ReadOnly Property CommandBars() As Office.CommandBars
            Get
                Return mCommandBars
            End Get
        End Property

        ''' <summary>The tasks the plan file marks selected; Nothing when no project is open.</summary>
        Public ReadOnly Property ActiveSelection() As Selection
            Get
                If mActiveProject Is Nothing Then Return Nothing
                Return New Selection(mActiveProject)
            End Get
        End Property

        ''' <summary>
        ''' Opens the plan file Name as the active project. A missing file gives a new empty plan of
        ''' that name (written there on SaveAs); a file that is not a plan raises an error.
        ''' </summary>
        Public Sub FileOpen(ByVal Name As String)
            mActiveProject = Project.Open(Me, Name)
        End Sub

        ''' <summary>Gives the field the display name NewName; without one the field is back to no name.</summary>
        Public Sub CustomFieldRename(ByVal FieldID As Integer, Optional ByVal NewName As String = "")
            CustomField(FieldID).Name = If(NewName, "")
            mActiveProject.Changed()
        End Sub

        ''' <summary>The field's display name; "" when it has none.</summary>
        Public Function CustomFieldGetName(ByVal FieldID As Integer) As String
            Return CustomField(FieldID).Name
        End Function

        ''' <summary>The field's formula; "" when it has none.</summary>
        Public Function CustomFieldGetFormula(ByVal FieldID As Integer) As String
            Return CustomField(FieldID).Formula
        End Function

        ''' <summary>Records the attribute and the summary setting given (only what is given).</summary>
        Public Sub CustomFieldProperties(ByVal FieldID As Integer, Optional ByVal Attribute As PjCustomFieldAttribute? = Nothing,
                                         Optional ByVal SummaryCalc As PjSummaryCalc? = Nothing)
            Dim f As CustomField = CustomField(FieldID)
            If Attribute.HasValue Then f.Attribute = CInt(Attribute.Value)
            If SummaryCalc.HasValue Then f.SummaryCalc = CInt(SummaryCalc.Value)
            mActiveProject.Changed()
        End Sub

        ''' <summary>Turns the field's value list on. The list's options are accepted and not modelled.</summary>
        Public Sub CustomFieldValueList(ByVal FieldID As Integer, ByVal ParamArray Options() As Object)
            CustomField(FieldID).UsesValueList = True
            mActiveProject.Changed()
        End Sub

        ''' <summary>Appends Value to the field's value list; False (and nothing added) when it is empty or already there.</summary>
        Public Function CustomFieldValueListAdd(ByVal FieldID As Integer, ByVal Value As String) As Boolean
            Dim f As CustomField = CustomField(FieldID)
            If String.IsNullOrEmpty(Value) OrElse f.Values.Contains(Value) Then Return False
            f.Values.Add(Value)
            mActiveProject.Changed()
            Return True
        End Function

        ''' <summary>Removes item Index (0 is the first); error 1101 past the end.</summary>
        Public Function CustomFieldValueListDelete(ByVal FieldID As Integer, ByVal Index As Integer) As Boolean
            Dim f As CustomField = CustomField(FieldID)
            CheckValueIndex(f, Index)
            f.Values.RemoveAt(Index)
            mActiveProject.Changed()
            Return True
        End Function

        ''' <summary>Item Index (0 is the first) of the field's value list; error 1101 past the end.</summary>
        Public Function CustomFieldValueListGetItem(ByVal FieldID As Integer, ByVal Item As PjValueListItem, ByVal Index As Integer) As String
            Dim f As CustomField = CustomField(FieldID)
            CheckValueIndex(f, Index)
            Return f.Values(Index)
        End Function

        Private Shared Sub CheckValueIndex(ByVal f As CustomField, ByVal index As Integer)
            If index < 0 OrElse index >= f.Values.Count Then
                Err.Raise(ErrNotAllowed, "Application", "The value list has no item " & index & ".")
            End If
        End Sub

        ''' <summary>The active project's settings for field id (new, empty settings if it has none yet).</summary>
        Private Function CustomField(ByVal id As Integer) As CustomField
            If mActiveProject Is Nothing Then Err.Raise(ErrNoProject, "Application", "No project is open.")
            If Not IsField(id) Then Err.Raise(ErrNotFound, "Application", "There is no field " & id & ".")
            Dim f As CustomField = Nothing
            If Not mActiveProject.CustomFields.TryGetValue(id, f) Then
                f = New CustomField()
                mActiveProject.CustomFields.Add(id, f)
            End If
            Return f
        End Function
    End Class

    ''' <summary>The settings of one custom task field of a plan.</summary>
    Friend Class CustomField
        Friend Name As String = ""
        Friend Formula As String = ""
        Friend ReadOnly Values As New List(Of String)
        Friend Attribute As Integer?
        Friend SummaryCalc As Integer?
        Friend UsesValueList As Boolean

        Friend ReadOnly Property IsEmpty() As Boolean
            Get
                Return Name = "" AndAlso Formula = "" AndAlso Values.Count = 0 AndAlso Not Attribute.HasValue AndAlso
                    Not SummaryCalc.HasValue AndAlso Not UsesValueList
            End Get
        End Property
    End Class

    ''' <summary>What is selected: the rows of the tasks the plan file marks selected.</summary>
    Public Class Selection
        Private ReadOnly mProject As Project
        Private ReadOnly mTasks As List(Of Task)

        Friend Sub New(ByVal project As Project)
            mProject = project
            mTasks = project.TaskList.Where(Function(t) t.Selected).ToList()
        End Sub

        ''' <summary>The selected tasks in plan order; Nothing when none is selected.</summary>
        Public ReadOnly Property Tasks() As Tasks
            Get
                If mTasks.Count = 0 Then Return Nothing
                Return New Tasks(mProject, Nothing, mTasks)
            End Get
        End Property

        ''' <summary>The fields selected: whole rows, so every field; none when no task is selected.</summary>
        Public ReadOnly Property FieldIDList() As List(Of PjField)
            Get
                Dim ids As New List(Of PjField)
                If mTasks.Count > 0 Then
                    For Each id As Integer In AllFieldIds()
                        ids.Add(CType(id, PjField))
                    Next
                End If
                Return ids
            End Get
        End Property
    End Class

    ''' <summary>
    ''' One plan, kept in a plan file: XML that a person can write by hand.
    ''' <code>
    ''' &lt;plan revision="1"&gt;
    '''   &lt;resources&gt;&lt;resource name="alice"/&gt;&lt;/resources&gt;
    '''   &lt;tasks&gt;
    '''     &lt;task name="Design" level="1" milestone="false" selected="true" pjTaskText1="any field by its PjField name"&gt;
    '''       &lt;assignment resource="alice"/&gt;
    '''     &lt;/task&gt;
    '''   &lt;/tasks&gt;
    '''   &lt;properties&gt;&lt;property name="Owner" type="string" value="x"/&gt;&lt;!-- type string or number --&gt;&lt;/properties&gt;
    '''   &lt;customFields&gt;
    '''     &lt;customField field="pjTaskText1" name="Display name" formula=""&gt;&lt;value&gt;a value-list item&lt;/value&gt;&lt;/customField&gt;
    '''   &lt;/customFields&gt;
    ''' &lt;/plan&gt;
    ''' </code>
    ''' Tasks are in plan order; level is the outline level (1 at the top, at most one deeper than the
    ''' task before), default 1. Dates read in any common form and are given back as
    ''' yyyy-MM-dd HH:mm:ss. SaveAs writes the same format, with the custom field's settings from
    ''' CustomFieldProperties and CustomFieldValueList as the attributes attribute, summaryCalc and
    ''' valueList.
    ''' </summary>
    Public Class Project
        Friend ReadOnly TaskList As New List(Of Task)
        Friend ReadOnly ResourceList As New List(Of Resource)
        Friend ReadOnly CustomFields As New SortedDictionary(Of Integer, CustomField)
        Private ReadOnly mProperties As CustomDocumentProperties
        Private ReadOnly mApplication As Application
        Private mFullName As String
        Private mSaved As Boolean = True
        Private mRevision As Integer

        Private Sub New(ByVal app As Application, ByVal fullName As String)
            mApplication = app
            mFullName = fullName
            mProperties = New CustomDocumentProperties(Me)
        End Sub

        Public ReadOnly Property Application() As Application
            Get
                Return mApplication
            End Get
        End Property

        ''' <summary>The plan file's name, without its folder.</summary>
        Public ReadOnly Property Name() As String
            Get
                Return IO.Path.GetFileName(mFullName)
            End Get
        End Property

        ''' <summary>The folder of the plan file.</summary>
        Public ReadOnly Property Path() As String
            Get
                Return IO.Path.GetDirectoryName(mFullName)
            End Get
        End Property

        ''' <summary>False once something changed since the plan was opened or saved.</summary>
        Public ReadOnly Property Saved() As Boolean
            Get
                Return mSaved
            End Get
        End Property

        ''' <summary>How often the plan was saved; 0 for a new plan never saved.</summary>
        Public ReadOnly Property RevisionNumber() As Integer
            Get
                Return mRevision
            End Get
        End Property

        Public ReadOnly Property Tasks() As Tasks
            Get
                Return New Tasks(Me, Nothing, Nothing)
            End Get
        End Property

        Public ReadOnly Property Resources() As Resources
            Get
                Return New Resources(Me, Nothing)
            End Get
        End Property

        Public ReadOnly Property CustomDocumentProperties() As CustomDocumentProperties
            Get
                Return mProperties
            End Get
        End Property

        ''' <summary>
        ''' Writes the plan to the file Name, or without a name to its own file. A backslash in Name
        ''' is taken as a folder separator, so Path &amp; "\" &amp; Name is the plan's own file.
        ''' </summary>
        Public Sub SaveAs(Optional ByVal Name As String = Nothing)
            If Not String.IsNullOrEmpty(Name) Then mFullName = FullPath(Name)
            mRevision += 1
            Dim settings As New Xml.XmlWriterSettings()
            settings.Indent = True
            settings.Encoding = New Text.UTF8Encoding(False)
            Using writer As Xml.XmlWriter = Xml.XmlWriter.Create(mFullName, settings)
                ToXml().Save(writer)
            End Using
            mSaved = True
        End Sub

        Friend Sub Changed()
            mSaved = False
        End Sub

        Private Shared Function FullPath(ByVal fileName As String) As String
            If IO.Path.DirectorySeparatorChar <> "\"c Then fileName = fileName.Replace("\"c, IO.Path.DirectorySeparatorChar)
            Return IO.Path.GetFullPath(fileName)
        End Function

        Friend Shared Function Open(ByVal app As Application, ByVal fileName As String) As Project
            Dim p As New Project(app, FullPath(fileName))
            If IO.File.Exists(p.mFullName) Then
                Try
                    p.ReadXml(XDocument.Load(p.mFullName).Root)
                Catch ex As Exception
                    Throw New IO.InvalidDataException(p.mFullName & ": " & ex.Message, ex)
                End Try
            End If
            p.mSaved = True
            Return p
        End Function

        ''' <summary>
        ''' Adds a task at position before (its new ID), or at the end. level 0 takes the level of
        ''' the task it pushes down (or of the last task); any level is kept within the outline.
        ''' </summary>
        Friend Function InsertTask(ByVal name As String, ByVal before As Object, ByVal level As Integer) As Task
            Dim index As Integer = TaskList.Count
            If before IsNot Nothing Then index = Math.Max(0, Math.Min(TaskList.Count, CInt(before) - 1))
            Dim prevLevel As Integer = If(index > 0, TaskList(index - 1).OutlineLevel, 0)
            Dim nextLevel As Integer = If(index < TaskList.Count, TaskList(index).OutlineLevel, 1)
            If level = 0 Then level = If(index < TaskList.Count, nextLevel, Math.Max(prevLevel, 1))
            ' At most one below the task before it, and the task after it at most one below it.
            level = Math.Min(Math.Max(Math.Max(level, nextLevel - 1), 1), prevLevel + 1)
            Dim t As New Task(Me, If(name, ""), level)
            TaskList.Insert(index, t)
            Changed()
            Return t
        End Function

        Private Sub ReadXml(ByVal root As XElement)
            If root.Name.LocalName <> "plan" Then Throw New FormatException("the root element is not <plan>")
            mRevision = CInt(AttributeText(root, "revision", "1"))
            For Each e As XElement In root.Elements("resources").Elements("resource")
                ResourceList.Add(New Resource(Me, AttributeText(e, "name", "")))
            Next
            For Each e As XElement In root.Elements("tasks").Elements("task")
                ReadTask(e)
            Next
            For Each e As XElement In root.Elements("properties").Elements("property")
                Dim type As Office.MsoDocProperties
                Select Case AttributeText(e, "type", "string")
                    Case "string"
                        type = Office.MsoDocProperties.msoPropertyTypeString
                    Case "number"
                        type = Office.MsoDocProperties.msoPropertyTypeNumber
                    Case Else
                        Throw New FormatException("property " & AttributeText(e, "name", "") & ": type is string or number")
                End Select
                mProperties.Add(AttributeText(e, "name", ""), False, type, AttributeText(e, "value", ""))
            Next
            For Each e As XElement In root.Elements("customFields").Elements("customField")
                Dim id As Integer
                If Not TryFieldId(AttributeText(e, "field", ""), id) Then
                    Throw New FormatException("customField: no field named " & AttributeText(e, "field", ""))
                End If
                Dim f As New CustomField()
                f.Name = AttributeText(e, "name", "")
                f.Formula = AttributeText(e, "formula", "")
                If e.Attribute("attribute") IsNot Nothing Then f.Attribute = CInt(e.Attribute("attribute").Value)
                If e.Attribute("summaryCalc") IsNot Nothing Then f.SummaryCalc = CInt(e.Attribute("summaryCalc").Value)
                f.UsesValueList = Flag(AttributeText(e, "valueList", "false"), "valueList")
                For Each v As XElement In e.Elements("value")
                    f.Values.Add(v.Value)
                Next
                CustomFields(id) = f
            Next
        End Sub

        Private Sub ReadTask(ByVal e As XElement)
            Dim name As String = AttributeText(e, "name", "")
            Dim level As Integer = CInt(AttributeText(e, "level", "1"))
            Dim prevLevel As Integer = If(TaskList.Count = 0, 0, TaskList(TaskList.Count - 1).OutlineLevel)
            If level < 1 OrElse level > prevLevel + 1 Then
                Throw New FormatException("task " & name & ": level " & level & " cannot follow level " & prevLevel)
            End If
            Dim t As New Task(Me, name, level)
            TaskList.Add(t)
            For Each a As XAttribute In e.Attributes()
                Dim id As Integer
                Select Case a.Name.LocalName
                    Case "name", "level"
                    Case "milestone"
                        t.SetField(PjField.pjTaskMilestone, a.Value)
                    Case "selected"
                        t.Selected = Flag(a.Value, "selected")
                    Case Else
                        If Not TryFieldId(a.Name.LocalName, id) Then
                            Throw New FormatException("task " & name & ": no field named " & a.Name.LocalName)
                        End If
                        t.SetField(CType(id, PjField), a.Value)
                End Select
            Next
            For Each a As XElement In e.Elements("assignment")
                Dim resourceName As String = AttributeText(a, "resource", "")
                Dim r As Resource = ResourceList.FirstOrDefault(Function(x) x.Name = resourceName)
                If r Is Nothing Then Throw New FormatException("task " & name & ": no resource named " & resourceName)
                t.Assignments.Add(, r.ID)
            Next
        End Sub

        Private Function ToXml() As XDocument
            Dim resources As New XElement("resources")
            For Each r As Resource In ResourceList
                resources.Add(New XElement("resource", New XAttribute("name", r.Name)))
            Next
            Dim tasks As New XElement("tasks")
            For Each t As Task In TaskList
                Dim e As New XElement("task", New XAttribute("name", t.Name), New XAttribute("level", t.OutlineLevel))
                If t.Milestone Then e.Add(New XAttribute("milestone", "true"))
                If t.Selected Then e.Add(New XAttribute("selected", "true"))
                For Each v As KeyValuePair(Of Integer, String) In t.Values.OrderBy(Function(x) x.Key)
                    e.Add(New XAttribute(FieldName(v.Key), v.Value))
                Next
                For Each a As Assignment In t.AssignmentList
                    e.Add(New XElement("assignment", New XAttribute("resource", a.Resource.Name)))
                Next
                tasks.Add(e)
            Next
            Dim properties As New XElement("properties")
            For Each p As DocumentProperty In mProperties
                properties.Add(New XElement("property", New XAttribute("name", p.Name),
                    New XAttribute("type", If(p.Type = Office.MsoDocProperties.msoPropertyTypeNumber, "number", "string")),
                    New XAttribute("value", CStr(p.Value))))
            Next
            Dim fields As New XElement("customFields")
            For Each f As KeyValuePair(Of Integer, CustomField) In CustomFields
                If f.Value.IsEmpty Then Continue For
                Dim e As New XElement("customField", New XAttribute("field", FieldName(f.Key)),
                    New XAttribute("name", f.Value.Name), New XAttribute("formula", f.Value.Formula))
                If f.Value.Attribute.HasValue Then e.Add(New XAttribute("attribute", f.Value.Attribute.Value))
                If f.Value.SummaryCalc.HasValue Then e.Add(New XAttribute("summaryCalc", f.Value.SummaryCalc.Value))
                If f.Value.UsesValueList Then e.Add(New XAttribute("valueList", "true"))
                For Each v As String In f.Value.Values
                    e.Add(New XElement("value", v))
                Next
                fields.Add(e)
            Next
            Return New XDocument(New XElement("plan", New XAttribute("revision", mRevision), resources, tasks, properties, fields))
        End Function

        Private Shared Function AttributeText(ByVal e As XElement, ByVal name As String, ByVal fallback As String) As String
            Dim a As XAttribute = e.Attribute(name)
            If a Is Nothing Then Return fallback
            Return a.Value
        End Function

        Private Shared Function Flag(ByVal text As String, ByVal what As String) As Boolean
            Dim value As Boolean
            If Not TryFlag(text, value) Then Throw New FormatException(what & " is true or false, not " & text)
            Return value
        End Function
    End Class

    ''' <summary>
    ''' Tasks: all of a plan's, a task's direct subtasks (OutlineChildren), or a selection's. Each
    ''' enumeration walks a snapshot, so tasks can be deleted or added meanwhile.
    ''' </summary>
    Public Class Tasks
        Implements IEnumerable(Of Task)

        Private ReadOnly mProject As Project
        Private ReadOnly mParent As Task
        Private ReadOnly mFixed As List(Of Task)

        Friend Sub New(ByVal project As Project, ByVal parent As Task, ByVal fixed As List(Of Task))
            mProject = project
            mParent = parent
            mFixed = fixed
        End Sub

        Private Function Items() As List(Of Task)
            If mFixed IsNot Nothing Then Return New List(Of Task)(mFixed)
            If mParent IsNot Nothing Then Return mParent.ChildList()
            Return New List(Of Task)(mProject.TaskList)
        End Function

        Public ReadOnly Property Count() As Integer
            Get
                Return Items().Count
            End Get
        End Property

        ''' <summary>
        ''' Adds a task named Name: to the plan, or (OutlineChildren) as a subtask of the parent.
        ''' Before is the ID the new task takes; without it the task goes at the end of the plan, or
        ''' after the parent's last subtask.
        ''' </summary>
        Public Function Add(Optional ByVal Name As String = "", Optional ByVal Before As Object = Nothing) As Task
            If mFixed IsNot Nothing Then Err.Raise(ErrNotAllowed, "Tasks", "A selection takes no new tasks.")
            If mParent Is Nothing Then Return mProject.InsertTask(Name, Before, 0)
            If Before Is Nothing Then Before = mParent.ID + mParent.SubtreeCount() + 1
            Return mProject.InsertTask(Name, Before, mParent.OutlineLevel + 1)
        End Function

        Public Function GetEnumerator() As IEnumerator(Of Task) Implements IEnumerable(Of Task).GetEnumerator
            Return Items().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>
    ''' One task. ID is its position in the plan (from 1); the outline comes from the levels of the
    ''' tasks in order: a task's subtasks are the deeper tasks right after it. A deleted task raises
    ''' an error on every use.
    ''' </summary>
    Public Class Task
        Private ReadOnly mProject As Project
        Private mName As String
        Private mLevel As Integer
        Private mMilestone As Boolean
        Private mDeleted As Boolean
        Friend Selected As Boolean
        ''' <summary>Stored field values by field id (not Name, ID, Milestone, Summary, ResourceNames).</summary>
        Friend ReadOnly Values As New Dictionary(Of Integer, String)
        Friend ReadOnly AssignmentList As New List(Of Assignment)

        Friend Sub New(ByVal project As Project, ByVal name As String, ByVal level As Integer)
            mProject = project
            mName = name
            mLevel = level
        End Sub

        Friend ReadOnly Property Project() As Project
            Get
                Return mProject
            End Get
        End Property

        Private Function Index() As Integer
            If mDeleted Then Err.Raise(ErrNotFound, "Task", "The task " & mName & " was deleted.")
            Return mProject.TaskList.IndexOf(Me)
        End Function

        Public ReadOnly Property ID() As Integer
            Get
                Return Index() + 1
            End Get
        End Property

        Public Property Name() As String
            Get
                Index()
                Return mName
            End Get
            Set(ByVal Value As String)
                Index()
                mName = If(Value, "")
                mProject.Changed()
            End Set
        End Property

        Public ReadOnly Property OutlineLevel() As Integer
            Get
                Index()
                Return mLevel
            End Get
        End Property

        Public ReadOnly Property Milestone() As Boolean
            Get
                Index()
                Return mMilestone
            End Get
        End Property

        ''' <summary>True when the task has subtasks.</summary>
        Public ReadOnly Property Summary() As Boolean
            Get
                Dim i As Integer = Index()
                Return i + 1 < mProject.TaskList.Count AndAlso mProject.TaskList(i + 1).mLevel > mLevel
            End Get
        End Property

        ''' <summary>The task one level up that holds this one; Nothing at the top level.</summary>
        Public ReadOnly Property OutlineParent() As Task
            Get
                For i As Integer = Index() - 1 To 0 Step -1
                    If mProject.TaskList(i).mLevel < mLevel Then Return mProject.TaskList(i)
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>The direct subtasks.</summary>
        Public ReadOnly Property OutlineChildren() As Tasks
            Get
                Index()
                Return New Tasks(mProject, Me, Nothing)
            End Get
        End Property

        Friend Function ChildList() As List(Of Task)
            Dim children As New List(Of Task)
            Dim i As Integer = Index()
            For j As Integer = i + 1 To i + SubtreeCount()
                If mProject.TaskList(j).mLevel = mLevel + 1 Then children.Add(mProject.TaskList(j))
            Next
            Return children
        End Function

        ''' <summary>How many tasks lie below this one in the outline (subtasks at any depth).</summary>
        Friend Function SubtreeCount() As Integer
            Dim i As Integer = Index()
            Dim j As Integer = i + 1
            While j < mProject.TaskList.Count AndAlso mProject.TaskList(j).mLevel > mLevel
                j += 1
            End While
            Return j - i - 1
        End Function

        ''' <summary>One level down, subtasks along; error 1101 when the task before is not at least as deep.</summary>
        Public Sub OutlineIndent()
            Dim i As Integer = Index()
            If i = 0 OrElse mProject.TaskList(i - 1).mLevel < mLevel Then
                Err.Raise(ErrNotAllowed, "Task", "The task " & mName & " cannot be indented.")
            End If
            ShiftLevels(i, 1)
        End Sub

        ''' <summary>One level up, subtasks along; error 1101 at the top level.</summary>
        Public Sub OutlineOutdent()
            Dim i As Integer = Index()
            If mLevel <= 1 Then Err.Raise(ErrNotAllowed, "Task", "The task " & mName & " is at the top level.")
            ShiftLevels(i, -1)
        End Sub

        Private Sub ShiftLevels(ByVal i As Integer, ByVal delta As Integer)
            Dim last As Integer = i + SubtreeCount()
            For j As Integer = i To last
                mProject.TaskList(j).mLevel += delta
            Next
            mProject.Changed()
        End Sub

        ''' <summary>Removes the task and its subtasks from the plan.</summary>
        Public Sub Delete()
            Dim i As Integer = Index()
            Dim count As Integer = SubtreeCount() + 1
            For j As Integer = i To i + count - 1
                mProject.TaskList(j).mDeleted = True
            Next
            mProject.TaskList.RemoveRange(i, count)
            mProject.Changed()
        End Sub

        Public ReadOnly Property Resources() As Resources
            Get
                Index()
                Return New Resources(mProject, Me)
            End Get
        End Property

        Public ReadOnly Property Assignments() As Assignments
            Get
                Index()
                Return New Assignments(Me)
            End Get
        End Property

        ''' <summary>
        ''' The field's value as text: Name, ID, Milestone and Summary (Yes/No) and ResourceNames
        ''' (comma-separated) come from the task; dates as yyyy-MM-dd HH:mm:ss, or NA when empty;
        ''' any other field as stored, "" when empty.
        ''' </summary>
        Public Function GetField(ByVal FieldID As PjField) As String
            Index()
            Dim id As Integer = CheckedField(FieldID)
            Select Case FieldID
                Case PjField.pjTaskName
                    Return mName
                Case PjField.pjTaskID
                    Return CStr(Me.ID)
                Case PjField.pjTaskMilestone
                    Return If(mMilestone, "Yes", "No")
                Case PjField.pjTaskSummary
                    Return If(Summary, "Yes", "No")
                Case PjField.pjTaskResourceNames
                    Return String.Join(",", AssignmentList.Select(Function(a) a.Resource.Name).ToArray())
            End Select
            Dim value As String = Nothing
            If Values.TryGetValue(id, value) Then Return value
            If IsDateField(id) Then Return "NA"
            Return ""
        End Function

        ''' <summary>
        ''' Sets the field from text. Error 1101 for ID and Summary, for a date field given no date
        ''' ("" and NA empty it), for Milestone given no Yes/No, and for a text field (Text1 to
        ''' Text30) given more than 255 characters. ResourceNames assigns the resources named
        ''' (comma-separated; a new name makes a new resource).
        ''' </summary>
        Public Sub SetField(ByVal FieldID As PjField, ByVal Value As String)
            Index()
            Dim id As Integer = CheckedField(FieldID)
            If Value Is Nothing Then Value = ""
            Select Case FieldID
                Case PjField.pjTaskName
                    mName = Value
                Case PjField.pjTaskID, PjField.pjTaskSummary
                    Err.Raise(ErrNotAllowed, "Task", FieldName(id) & " cannot be set.")
                Case PjField.pjTaskMilestone
                    If Not TryFlag(Value, mMilestone) Then Err.Raise(ErrNotAllowed, "Task", "Milestone is Yes or No, not " & Value & ".")
                Case PjField.pjTaskResourceNames
                    SetResourceNames(Value)
                Case Else
                    If IsDateField(id) AndAlso Value <> "" AndAlso Value <> "NA" Then
                        If Not TryDateText(Value, Value) Then Err.Raise(ErrNotAllowed, "Task", FieldName(id) & ": " & Value & " is no date.")
                    ElseIf IsDateField(id) Then
                        Value = ""
                    ElseIf IsTextField(id) AndAlso Value.Length > 255 Then
                        Err.Raise(ErrNotAllowed, "Task", FieldName(id) & " holds at most 255 characters.")
                    End If
                    If Value = "" Then Values.Remove(id) Else Values(id) = Value
            End Select
            mProject.Changed()
        End Sub

        Private Shared Function CheckedField(ByVal fieldID As PjField) As Integer
            If Not IsField(CInt(fieldID)) Then Err.Raise(ErrNotFound, "Task", "There is no field " & CInt(fieldID) & ".")
            Return CInt(fieldID)
        End Function

        Private Sub SetResourceNames(ByVal names As String)
            AssignmentList.Clear()
            For Each part As String In names.Split(","c)
                Dim resourceName As String = part.Trim()
                If resourceName = "" Then Continue For
                Dim r As Resource = mProject.ResourceList.FirstOrDefault(Function(x) x.Name = resourceName)
                If r Is Nothing Then
                    r = New Resource(mProject, resourceName)
                    mProject.ResourceList.Add(r)
                End If
                If Not AssignmentList.Any(Function(a) a.Resource Is r) Then AssignmentList.Add(New Assignment(Me, r))
            Next
        End Sub
    End Class

    ''' <summary>Resources: the plan's, or (Task.Resources) those assigned to a task.</summary>
    Public Class Resources
        Implements IEnumerable(Of Resource)

        Private ReadOnly mProject As Project
        Private ReadOnly mTask As Task

        Friend Sub New(ByVal project As Project, ByVal task As Task)
            mProject = project
            mTask = task
        End Sub

        Private Function Items() As List(Of Resource)
            If mTask Is Nothing Then Return New List(Of Resource)(mProject.ResourceList)
            Return mTask.AssignmentList.Select(Function(a) a.Resource).ToList()
        End Function

        ''' <summary>Adds a resource named Name to the plan.</summary>
        Public Function Add(ByVal Name As String) As Resource
            If mTask IsNot Nothing Then Err.Raise(ErrNotAllowed, "Resources", "Assign a resource through Assignments.")
            Dim r As New Resource(mProject, If(Name, ""))
            mProject.ResourceList.Add(r)
            mProject.Changed()
            Return r
        End Function

        ''' <summary>The resource at position Index (from 1); an error past the end.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As Resource
            Get
                Dim list As List(Of Resource) = Items()
                If Index < 1 OrElse Index > list.Count Then Err.Raise(ErrNotFound, "Resources", "There is no resource " & Index & ".")
                Return list(Index - 1)
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return Items().Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of Resource) Implements IEnumerable(Of Resource).GetEnumerator
            Return Items().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>A resource of the plan. ID is its position among the plan's resources (from 1).</summary>
    Public Class Resource
        Private ReadOnly mProject As Project
        Private mName As String

        Friend Sub New(ByVal project As Project, ByVal name As String)
            mProject = project
            mName = name
        End Sub

        Public ReadOnly Property ID() As Integer
            Get
                Return mProject.ResourceList.IndexOf(Me) + 1
            End Get
        End Property

        Public Property Name() As String
            Get
                Return mName
            End Get
            Set(ByVal Value As String)
                mName = If(Value, "")
                mProject.Changed()
            End Set
        End Property
    End Class

    ''' <summary>A task's assignments. Each enumeration walks a snapshot, so assignments can be deleted meanwhile.</summary>
    Public Class Assignments
        Implements IEnumerable(Of Assignment)

        Private ReadOnly mTask As Task

        Friend Sub New(ByVal task As Task)
            mTask = task
        End Sub

        ''' <summary>
        ''' Assigns the plan's resource with ResourceID to the task (TaskID is not needed: the task
        ''' is this collection's). An error when there is no such resource or it is already assigned.
        ''' </summary>
        Public Function Add(Optional ByVal TaskID As Object = Nothing, Optional ByVal ResourceID As Object = Nothing) As Assignment
            Dim plan As Project = mTask.Project
            Dim r As Resource = Nothing
            If ResourceID IsNot Nothing AndAlso IsNumeric(ResourceID) Then
                Dim i As Integer = CInt(ResourceID)
                If i >= 1 AndAlso i <= plan.ResourceList.Count Then r = plan.ResourceList(i - 1)
            End If
            If r Is Nothing Then Err.Raise(ErrNotFound, "Assignments", "There is no resource " & CStr(ResourceID) & ".")
            If mTask.AssignmentList.Any(Function(a) a.Resource Is r) Then
                Err.Raise(ErrNotAllowed, "Assignments", r.Name & " is already assigned to " & mTask.Name & ".")
            End If
            Dim assignment As New Assignment(mTask, r)
            mTask.AssignmentList.Add(assignment)
            plan.Changed()
            Return assignment
        End Function

        Public ReadOnly Property Count() As Integer
            Get
                Return mTask.AssignmentList.Count
            End Get
        End Property

        ''' <summary>The assignment at Index, counted from 1.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As Assignment
            Get
                Return mTask.AssignmentList(Index - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of Assignment) Implements IEnumerable(Of Assignment).GetEnumerator
            Return New List(Of Assignment)(mTask.AssignmentList).GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>One resource assigned to one task.</summary>
    Public Class Assignment
        Private ReadOnly mTask As Task
        Friend ReadOnly Resource As Resource

        Friend Sub New(ByVal task As Task, ByVal resource As Resource)
            mTask = task
            Me.Resource = resource
        End Sub

        Public Sub Delete()
            mTask.AssignmentList.Remove(Me)
            mTask.Project.Changed()
        End Sub
    End Class

    ''' <summary>The plan's custom document properties, in the order they were added.</summary>
    Public Class CustomDocumentProperties
        Implements IEnumerable(Of DocumentProperty)

        Private ReadOnly mProject As Project
        Friend ReadOnly Items As New List(Of DocumentProperty)

        Friend Sub New(ByVal project As Project)
            mProject = project
        End Sub

        ''' <summary>A property by position (from 1) or by name; an error past the end or for a missing name.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As DocumentProperty
            Get
                If TypeOf Index Is String Then
                    For Each p As DocumentProperty In Items
                        If p.Name = CStr(Index) Then Return p
                    Next
                ElseIf Index IsNot Nothing AndAlso IsNumeric(Index) Then
                    Dim i As Integer = CInt(Index)
                    If i >= 1 AndAlso i <= Items.Count Then Return Items(i - 1)
                End If
                Err.Raise(5, "CustomDocumentProperties", "There is no property " & CStr(Index) & ".")
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Adds a property: a number (Integer) or a string of at most 255 characters. An error when
        ''' the name is taken. LinkToContent is accepted and not used.
        ''' </summary>
        Public Function Add(ByVal Name As String, ByVal LinkToContent As Boolean, ByVal Type As Office.MsoDocProperties, ByVal Value As Object) As DocumentProperty
            If String.IsNullOrEmpty(Name) Then Err.Raise(5, "CustomDocumentProperties", "A property needs a name.")
            If Items.Any(Function(p) p.Name = Name) Then Err.Raise(5, "CustomDocumentProperties", "There is a property " & Name & " already.")
            Dim stored As Object
            If Type = Office.MsoDocProperties.msoPropertyTypeNumber Then
                stored = CInt(Value)
            ElseIf Type = Office.MsoDocProperties.msoPropertyTypeString Then
                stored = CStr(Value)
                If CStr(stored).Length > 255 Then Err.Raise(5, "CustomDocumentProperties", Name & ": at most 255 characters.")
            Else
                Err.Raise(5, "CustomDocumentProperties", Name & ": a property is a string or a number.")
                Return Nothing
            End If
            Dim prop As New DocumentProperty(Me, Name, Type, stored)
            Items.Add(prop)
            mProject.Changed()
            Return prop
        End Function

        Public ReadOnly Property Count() As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Friend Sub Remove(ByVal prop As DocumentProperty)
            Items.Remove(prop)
            mProject.Changed()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of DocumentProperty) Implements IEnumerable(Of DocumentProperty).GetEnumerator
            Return New List(Of DocumentProperty)(Items).GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>One custom document property.</summary>
    Public Class DocumentProperty
        Private ReadOnly mOwner As CustomDocumentProperties
        Private ReadOnly mName As String
        Private ReadOnly mValue As Object
        Friend ReadOnly Type As Office.MsoDocProperties

        Friend Sub New(ByVal owner As CustomDocumentProperties, ByVal name As String, ByVal type As Office.MsoDocProperties, ByVal value As Object)
            mOwner = owner
            mName = name
            Me.Type = type
            mValue = value
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return mName
            End Get
        End Property

        ''' <summary>An Integer for a number, a String for a string.</summary>
        Public ReadOnly Property Value() As Object
            Get
                Return mValue
            End Get
        End Property

        Public Sub Delete()
            mOwner.Remove(Me)
        End Sub
    End Class

End Namespace
