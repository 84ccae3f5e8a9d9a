' Stand-in for the Office library (Office) as Microsoft Project offers it to the add-in: the
' command bars that carry the add-in's menu, and the document-property types. Plain classes, no
' COM. Only what src/ and the example use.

Namespace Office

    Public Enum MsoControlType
        msoControlButton = 1
        msoControlPopup = 10
    End Enum

    ''' <summary>Types of custom document properties (see MSProject.CustomDocumentProperties).</summary>
    Public Enum MsoDocProperties
        msoPropertyTypeNumber = 1
        msoPropertyTypeString = 4
    End Enum

    ''' <summary>The host's command bars. There is one, named "Tools".</summary>
    Public Class CommandBars
        Private ReadOnly mBars As New List(Of CommandBar)

        Friend Sub New()
            mBars.Add(New CommandBar("Tools"))
        End Sub

        ''' <summary>A bar by name; an error when there is none.</summary>
        Default Public ReadOnly Property Item(ByVal Index As String) As CommandBar
            Get
                For Each bar As CommandBar In mBars
                    If String.Equals(bar.Name, Index, StringComparison.OrdinalIgnoreCase) Then Return bar
                Next
                Err.Raise(5, "CommandBars", "There is no command bar " & Index & ".")
                Return Nothing
            End Get
        End Property

        ''' <summary>Every control on any bar (popups searched too) that matches; Nothing when none does.</summary>
        Public Function FindControls(Optional ByVal Type As MsoControlType? = Nothing, Optional ByVal Id As Object = Nothing,
                                     Optional ByVal Tag As String = Nothing) As CommandBarControls
            Dim found As New List(Of CommandBarControl)
            For Each bar As CommandBar In mBars
                CommandBarControls.Collect(bar.Controls, Type, Tag, found)
            Next
            If found.Count = 0 Then Return Nothing
            Dim result As New CommandBarControls(Nothing)
            For Each ctrl As CommandBarControl In found
                result.Items.Add(ctrl)
            Next
            Return result
        End Function
    End Class

    ''' <summary>A bar: the Tools bar, or the menu of a popup.</summary>
    Public Class CommandBar
        Friend ReadOnly Name As String
        Private ReadOnly mControls As CommandBarControls

        Friend Sub New(ByVal name As String)
            Me.Name = name
            mControls = New CommandBarControls(Me)
        End Sub

        Public ReadOnly Property Controls() As CommandBarControls
            Get
                Return mControls
            End Get
        End Property

        ''' <summary>
        ''' The first control on this bar or in its popups that matches the given type and tag;
        ''' Nothing when none does. Controls have no ids here, so Id is not used.
        ''' </summary>
        Public Function FindControl(Optional ByVal Type As MsoControlType? = Nothing, Optional ByVal Id As Object = Nothing,
                                    Optional ByVal Tag As String = Nothing) As CommandBarControl
            Dim found As New List(Of CommandBarControl)
            CommandBarControls.Collect(mControls, Type, Tag, found)
            If found.Count = 0 Then Return Nothing
            Return found(0)
        End Function
    End Class

    ''' <summary>The controls of a bar, or a list of found controls.</summary>
    Public Class CommandBarControls
        Implements IEnumerable(Of CommandBarControl)

        Friend ReadOnly Items As New List(Of CommandBarControl)
        Private ReadOnly mBar As CommandBar

        Friend Sub New(ByVal bar As CommandBar)
            mBar = bar
        End Sub

        ''' <summary>
        ''' Adds a button or a popup, at the end or before position Before (from 1). Id, Parameter
        ''' and Temporary are accepted and not used: nothing here outlives the host.
        ''' </summary>
        Public Function Add(Optional ByVal Type As MsoControlType = MsoControlType.msoControlButton, Optional ByVal Id As Object = Nothing,
                            Optional ByVal Parameter As Object = Nothing, Optional ByVal Before As Object = Nothing,
                            Optional ByVal Temporary As Object = Nothing) As CommandBarControl
            If mBar Is Nothing Then Err.Raise(5, "CommandBarControls", "A list of found controls cannot take new ones.")
            Dim ctrl As CommandBarControl
            If Type = MsoControlType.msoControlPopup Then
                ctrl = New CommandBarPopup()
            ElseIf Type = MsoControlType.msoControlButton Then
                ctrl = New CommandBarButton()
            Else
                Err.Raise(5, "CommandBarControls", "Unknown control type " & CInt(Type) & ".")
                Return Nothing
            End If
            ctrl.Parent = Me
            If Before Is Nothing OrElse CInt(Before) < 1 OrElse CInt(Before) > Items.Count Then
                Items.Add(ctrl)
            Else
                Items.Insert(CInt(Before) - 1, ctrl)
            End If
            Return ctrl
        End Function

        ''' <summary>A control by position (from 1) or by caption; an error when there is none.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As CommandBarControl
            Get
                If TypeOf Index Is String Then
                    For Each ctrl As CommandBarControl In Items
                        If ctrl.Caption = CStr(Index) Then Return ctrl
                    Next
                ElseIf Index IsNot Nothing AndAlso IsNumeric(Index) Then
                    Dim i As Integer = CInt(Index)
                    If i >= 1 AndAlso i <= Items.Count Then Return Items(i - 1)
                End If
                Err.Raise(5, "CommandBarControls", "There is no control " & CStr(Index) & ".")
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of CommandBarControl) Implements IEnumerable(Of CommandBarControl).GetEnumerator
            Return New List(Of CommandBarControl)(Items).GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        ''' <summary>Adds to found every control in controls, and in their popups, of that type and tag.</summary>
        Friend Shared Sub Collect(ByVal controls As CommandBarControls, ByVal type As MsoControlType?, ByVal tag As String,
                                  ByVal found As List(Of CommandBarControl))
            For Each ctrl As CommandBarControl In controls.Items
                If (Not type.HasValue OrElse ctrl.Type = type.Value) AndAlso (tag Is Nothing OrElse ctrl.Tag = tag) Then
                    found.Add(ctrl)
                End If
                If TypeOf ctrl Is CommandBarPopup Then
                    Collect(CType(ctrl, CommandBarPopup).Controls, type, tag, found)
                End If
            Next
        End Sub
    End Class

    ''' <summary>What buttons and popups have in common.</summary>
    Public MustInherit Class CommandBarControl
        Friend Parent As CommandBarControls
        Private mCaption As String = ""
        Private mTag As String = ""

        Friend MustOverride ReadOnly Property Type() As MsoControlType

        Public Property Caption() As String
            Get
                Return mCaption
            End Get
            Set(ByVal Value As String)
                mCaption = Value
            End Set
        End Property

        Public Property Tag() As String
            Get
                Return mTag
            End Get
            Set(ByVal Value As String)
                mTag = Value
            End Set
        End Property

        ''' <summary>Takes the control (with all it holds) off its bar.</summary>
        Public Sub Delete()
            If Parent IsNot Nothing Then Parent.Items.Remove(Me)
            Parent = Nothing
        End Sub
    End Class

    ''' <summary>A control that opens a menu of its own.</summary>
    Public Class CommandBarPopup
        Inherits CommandBarControl

        Private ReadOnly mBar As New CommandBar("")

        Friend Overrides ReadOnly Property Type() As MsoControlType
            Get
                Return MsoControlType.msoControlPopup
            End Get
        End Property

        ''' <summary>The popup's menu.</summary>
        Public ReadOnly Property CommandBar() As CommandBar
            Get
                Return mBar
            End Get
        End Property

        ''' <summary>The controls of the popup's menu.</summary>
        Public ReadOnly Property Controls() As CommandBarControls
            Get
                Return mBar.Controls
            End Get
        End Property
    End Class

    ''' <summary>A menu item. The host clicks it with Execute.</summary>
    Public Class CommandBarButton
        Inherits CommandBarControl

        Private mOnAction As String = ""

        Public Event Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

        Friend Overrides ReadOnly Property Type() As MsoControlType
            Get
                Return MsoControlType.msoControlButton
            End Get
        End Property

        Public Property OnAction() As String
            Get
                Return mOnAction
            End Get
            Set(ByVal Value As String)
                mOnAction = Value
            End Set
        End Property

        ''' <summary>Clicks the button: raises Click.</summary>
        Public Sub Execute()
            Dim cancelDefault As Boolean = False
            RaiseEvent Click(Me, cancelDefault)
        End Sub
    End Class

End Namespace
