' Stand-in for the control vendor's CheckEditor (Infragistics.Win), which is not in the code base.
' The check box editor: its element draws a check box (at CheckAlign) with the editor's text; a click on it in
' edit mode moves the check state on (Unchecked, Checked, and Indeterminate when ThreeState), asking
' BeforeCheckStateChanged first and raising AfterCheckStateChanged after. Values: True/False, DBNull for
' indeterminate. Written from the callers in Infragistics.
Imports System.ComponentModel

Namespace Infragistics.Win

    Public Class CheckEditor
        Inherits EmbeddableEditorBase

        Public Delegate Sub BeforeCheckStateChangedHandler(ByVal sender As Object, ByVal e As CancelEventArgs)
        Public Delegate Sub AfterCheckStateChangedHandler(ByVal sender As Object, ByVal e As EventArgs)
        Public Delegate Sub ValidateCheckStateHandler(ByVal sender As Object, ByVal e As ValidateCheckStateEventArgs)

        Private _text As String = String.Empty
        Private _threeState As Boolean
        Private _checkState As CheckState = CheckState.Unchecked
        Private _checkAlign As ContentAlignment = ContentAlignment.MiddleLeft
        Private _style As EditCheckStyle = EditCheckStyle.Check
        Private _hotTrackingAppearance As AppearanceBase
        Private _checkedAppearance As AppearanceBase
        Private _indeterminateAppearance As AppearanceBase

        Public Event BeforeCheckStateChanged As BeforeCheckStateChangedHandler
        Public Event AfterCheckStateChanged As AfterCheckStateChangedHandler
        Public Event ValidateCheckState As ValidateCheckStateHandler

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal defaultOwner As EmbeddableEditorOwnerBase)
            MyBase.New(defaultOwner)
        End Sub

#Region "Settings"

        Public Property Text() As String
            Get
                Return Me._text
            End Get
            Set(ByVal value As String)
                Me._text = If(value, String.Empty)
                Me.NotifyPropChange("Text")
            End Set
        End Property

        Public Property ThreeState() As Boolean
            Get
                Return Me._threeState
            End Get
            Set(ByVal value As Boolean)
                Me._threeState = value
            End Set
        End Property

        Public Property CheckAlign() As ContentAlignment
            Get
                Return Me._checkAlign
            End Get
            Set(ByVal value As ContentAlignment)
                Me._checkAlign = value
            End Set
        End Property

        Public Property Style() As EditCheckStyle
            Get
                Return Me._style
            End Get
            Set(ByVal value As EditCheckStyle)
                Me._style = value
            End Set
        End Property

        Public Property HotTrackingAppearance() As AppearanceBase
            Get
                If Me._hotTrackingAppearance Is Nothing Then Me._hotTrackingAppearance = New Appearance()
                Return Me._hotTrackingAppearance
            End Get
            Set(ByVal value As AppearanceBase)
                Me._hotTrackingAppearance = value
            End Set
        End Property

        Public ReadOnly Property HasHotTrackingAppearance() As Boolean
            Get
                Return Me._hotTrackingAppearance IsNot Nothing
            End Get
        End Property

        Public Function ShouldSerializeHotTrackingAppearance() As Boolean
            Return Me._hotTrackingAppearance IsNot Nothing
        End Function

        Public Sub ResetHotTrackingAppearance()
            Me._hotTrackingAppearance = Nothing
        End Sub

        Public Property CheckedAppearance() As AppearanceBase
            Get
                If Me._checkedAppearance Is Nothing Then Me._checkedAppearance = New Appearance()
                Return Me._checkedAppearance
            End Get
            Set(ByVal value As AppearanceBase)
                Me._checkedAppearance = value
            End Set
        End Property

        Public ReadOnly Property HasCheckedAppearance() As Boolean
            Get
                Return Me._checkedAppearance IsNot Nothing
            End Get
        End Property

        Public Function ShouldSerializeCheckedAppearance() As Boolean
            Return Me._checkedAppearance IsNot Nothing
        End Function

        Public Sub ResetCheckedAppearance()
            Me._checkedAppearance = Nothing
        End Sub

        Public Property IndeterminateAppearance() As AppearanceBase
            Get
                If Me._indeterminateAppearance Is Nothing Then Me._indeterminateAppearance = New Appearance()
                Return Me._indeterminateAppearance
            End Get
            Set(ByVal value As AppearanceBase)
                Me._indeterminateAppearance = value
            End Set
        End Property

        Public ReadOnly Property HasIndeterminateAppearance() As Boolean
            Get
                Return Me._indeterminateAppearance IsNot Nothing
            End Get
        End Property

        Public Function ShouldSerializeIndeterminateAppearance() As Boolean
            Return Me._indeterminateAppearance IsNot Nothing
        End Function

        Public Sub ResetIndeterminateAppearance()
            Me._indeterminateAppearance = Nothing
        End Sub

        Protected Overrides Sub InitializeFrom(ByVal source As EmbeddableEditorBase)
            Dim other As CheckEditor = TryCast(source, CheckEditor)
            If other IsNot Nothing Then
                Me._text = other._text
                Me._threeState = other._threeState
                Me._checkAlign = other._checkAlign
                Me._style = other._style
                Me.BeforeCheckStateChangedEvent = Nothing
                Me.AfterCheckStateChangedEvent = Nothing
                Me.ValidateCheckStateEvent = Nothing
            End If
            MyBase.InitializeFrom(source)
        End Sub

#End Region

#Region "Check state and value"

        ''' <summary>The check state a value stands for: True/Checked, False/Unchecked, else Indeterminate.</summary>
        Public Shared Function CheckStateFromValue(ByVal value As Object) As CheckState
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return CheckState.Indeterminate
            If TypeOf value Is CheckState Then Return DirectCast(value, CheckState)
            If TypeOf value Is Boolean Then Return If(DirectCast(value, Boolean), CheckState.Checked, CheckState.Unchecked)
            Dim text As String = TryCast(value, String)
            If text IsNot Nothing Then
                Dim b As Boolean
                If Boolean.TryParse(text, b) Then Return If(b, CheckState.Checked, CheckState.Unchecked)
                Return CheckState.Indeterminate
            End If
            Try
                Return If(Convert.ToDecimal(value) <> 0D, CheckState.Checked, CheckState.Unchecked)
            Catch ex As InvalidCastException
                Return CheckState.Indeterminate
            End Try
        End Function

        ''' <summary>The check state being edited (outside edit mode, the default owner's value).</summary>
        Public Property CheckState() As CheckState
            Get
                If Me.IsInEditMode Then Return Me._checkState
                If Me.DefaultOwner IsNot Nothing Then Return CheckStateFromValue(Me.DefaultOwner.GetValue(Nothing))
                Return Me._checkState
            End Get
            Set(ByVal value As CheckState)
                If Me.IsInEditMode Then Me.ChangeCheckState(value) Else Me._checkState = value
            End Set
        End Property

        ''' <summary>Moves to newState unless BeforeCheckStateChanged cancels or ValidateCheckState refuses.</summary>
        Private Function ChangeCheckState(ByVal newState As CheckState) As Boolean
            If newState = Me._checkState Then Return False
            Dim cancel As New CancelEventArgs()
            RaiseEvent BeforeCheckStateChanged(Me, cancel)
            If cancel.Cancel Then Return False
            Dim validate As New ValidateCheckStateEventArgs(Me._checkState, newState)
            RaiseEvent ValidateCheckState(Me, validate)
            If validate.Cancel Then Return False
            Me._checkState = validate.NewCheckState
            Me.SetEditValueInternal(Me.ValueFromCheckState(Me._checkState))
            Me.OnValueChanged()
            If Me.ElementBeingEdited IsNot Nothing Then Me.ElementBeingEdited.Invalidate()
            RaiseEvent AfterCheckStateChanged(Me, EventArgs.Empty)
            Return True
        End Function

        Private Function ValueFromCheckState(ByVal state As CheckState) As Object
            Select Case state
                Case CheckState.Checked
                    Return True
                Case CheckState.Unchecked
                    Return False
            End Select
            Return DBNull.Value
        End Function

        ''' <summary>The state a click moves to.</summary>
        Public Function NextCheckState(ByVal state As CheckState) As CheckState
            Select Case state
                Case CheckState.Unchecked
                    Return CheckState.Checked
                Case CheckState.Checked
                    Return If(Me._threeState, CheckState.Indeterminate, CheckState.Unchecked)
            End Select
            Return CheckState.Unchecked
        End Function

        ''' <summary>A click (or the space key) on the check box: moves to the next check state.</summary>
        Public Sub ToggleCheckState()
            If Me.IsInEditMode AndAlso Not Me.ElementBeingEdited.Owner.IsReadOnly(Me.ElementBeingEdited.OwnerContext) Then
                Me.ChangeCheckState(Me.NextCheckState(Me._checkState))
            End If
        End Sub

        Protected Overrides Sub OnEnterEditMode(ByVal element As EmbeddableUIElementBase)
            Me._checkState = CheckStateFromValue(Me.Value)
            If Not Me._threeState AndAlso Me._checkState = CheckState.Indeterminate Then Me._checkState = CheckState.Unchecked
            MyBase.OnEnterEditMode(element)
        End Sub

        Public Overrides Function DataValueToText(ByVal valueToConvert As Object, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object) As String
            Return Me._text
        End Function

        Public Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            Return keyData = Keys.Space
        End Function

        Public Overrides Function CanRenderType(ByVal type As Type) As Boolean
            Return type Is GetType(Boolean) OrElse type Is GetType(CheckState) OrElse type Is GetType(String) OrElse type Is GetType(Object) _
                OrElse (type IsNot Nothing AndAlso (type.IsPrimitive OrElse type Is GetType(Decimal) OrElse Nullable.GetUnderlyingType(type) IsNot Nothing))
        End Function

        Public Overrides Function CanEditType(ByVal type As Type) As Boolean
            Return Me.CanRenderType(type)
        End Function

        Public Overrides Function Focus() As Boolean
            If Not Me.IsInEditMode Then Return False
            Dim control As Control = Me.ElementBeingEdited.Owner.GetControl(Me.ElementBeingEdited.OwnerContext)
            If control Is Nothing Then Return False
            Return control.Focus()
        End Function

#End Region

        Public Overrides Function GetEmbeddableElement(ByVal parentElement As UIElement, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object, ByVal includeEditElements As Boolean, ByVal reserveSpaceForEditElements As Boolean, ByVal drawOuterBorders As Boolean, ByVal isToolTip As Boolean, ByVal previousElement As EmbeddableUIElementBase) As EmbeddableUIElementBase
            Dim element As CheckEditorUIElement = TryCast(previousElement, CheckEditorUIElement)
            If element Is Nothing OrElse element.Editor IsNot Me Then element = New CheckEditorUIElement(parentElement, owner, Me, ownerContext)
            element.Initialize(owner, Me, ownerContext, includeEditElements, reserveSpaceForEditElements, drawOuterBorders, isToolTip)
            Return element
        End Function

        Public Overrides Function GetEmbeddableElementType() As Type
            Return GetType(CheckEditorUIElement)
        End Function

    End Class

End Namespace
