' Stand-in for the control vendor's EmbeddableEditorBase (Infragistics.Win), which is not in the code base.
' An embeddable editor draws and edits a value for any owner (a control, a grid cell, a tool): it hands out an
' element per owner context and, while in edit mode, holds the value being edited. Written from the callers in
' Infragistics; members the callers use only.
Imports System.ComponentModel

Namespace Infragistics.Win

    Public MustInherit Class EmbeddableEditorBase
        Inherits Infragistics.Shared.SubObjectBase

        Private _defaultOwner As EmbeddableEditorOwnerBase
        Private _elementBeingEdited As EmbeddableUIElementBase
        Private _elementEntering As EmbeddableUIElementBase
        Private _dataFilter As IEditorDataFilter
        Private _isEntering As Boolean
        Private _isExiting As Boolean
        Private _editValue As Object
        Private _enteringFromMouseClick As Boolean

        Protected Sub New()
        End Sub

        Protected Sub New(ByVal defaultOwner As EmbeddableEditorOwnerBase)
            Me._defaultOwner = defaultOwner
        End Sub

#Region "Owner"

        Public ReadOnly Property DefaultOwner() As EmbeddableEditorOwnerBase
            Get
                Return Me._defaultOwner
            End Get
        End Property

        Friend Sub SetDefaultOwner(ByVal owner As EmbeddableEditorOwnerBase)
            Me._defaultOwner = owner
        End Sub

        ''' <summary>The owner of the element being edited, else the default owner.</summary>
        Protected ReadOnly Property Owner() As EmbeddableEditorOwnerBase
            Get
                If Me._elementBeingEdited IsNot Nothing Then Return Me._elementBeingEdited.Owner
                Return Me._defaultOwner
            End Get
        End Property

        Protected ReadOnly Property OwnerContext() As Object
            Get
                If Me._elementBeingEdited IsNot Nothing Then Return Me._elementBeingEdited.OwnerContext
                Return Nothing
            End Get
        End Property

        Public Property DataFilter() As IEditorDataFilter
            Get
                Return Me._dataFilter
            End Get
            Set(ByVal value As IEditorDataFilter)
                Me._dataFilter = value
            End Set
        End Property

#End Region

#Region "Elements"

        Public MustOverride Function GetEmbeddableElement(ByVal parentElement As UIElement, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object, ByVal includeEditElements As Boolean, ByVal reserveSpaceForEditElements As Boolean, ByVal drawOuterBorders As Boolean, ByVal isToolTip As Boolean, ByVal previousElement As EmbeddableUIElementBase) As EmbeddableUIElementBase

        Public Function GetEmbeddableElement(ByVal parentElement As UIElement, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object, ByVal includeEditElements As Boolean, ByVal reserveSpaceForEditElements As Boolean, ByVal drawOuterBorders As Boolean, ByVal previousElement As EmbeddableUIElementBase) As EmbeddableUIElementBase
            Return Me.GetEmbeddableElement(parentElement, owner, ownerContext, includeEditElements, reserveSpaceForEditElements, drawOuterBorders, False, previousElement)
        End Function

        Public Function GetEmbeddableElement(ByVal parentElement As UIElement, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object, ByVal previousElement As EmbeddableUIElementBase) As EmbeddableUIElementBase
            Return Me.GetEmbeddableElement(parentElement, owner, ownerContext, True, True, True, False, previousElement)
        End Function

        Public Overridable Function GetEmbeddableElementType() As Type
            Return GetType(EmbeddableUIElementBase)
        End Function

        ''' <summary>The size an element of this editor needs to show the owner's value.</summary>
        ''' <summary>The size the editor needs, its text no wider than maxTextWidth (when that is above 0).</summary>
        Public Overridable Function GetSize(ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object, ByVal valueOnly As Boolean, ByVal fullyVisible As Boolean, ByVal ignoreBorders As Boolean, ByVal maxTextWidth As Integer) As Size
            Dim size As Size = Me.GetSize(owner, ownerContext, valueOnly, fullyVisible, ignoreBorders)
            If maxTextWidth > 0 AndAlso size.Width > maxTextWidth Then size.Width = maxTextWidth
            Return size
        End Function

        Public Overridable Function GetSize(ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object, ByVal valueOnly As Boolean, ByVal fullyVisible As Boolean, ByVal ignoreBorders As Boolean) As Size
            Dim text As String = Me.DataValueToText(owner.GetValue(ownerContext), owner, ownerContext)
            If text Is Nothing OrElse text.Length = 0 Then text = "W"
            Dim font As Font = System.Windows.Forms.Control.DefaultFont
            Dim ownerControl As Control = owner.GetControl(ownerContext)
            If ownerControl IsNot Nothing Then font = ownerControl.Font
            Dim sz As Size = TextRenderer.MeasureText(text, font)
            If Not ignoreBorders Then sz = New Size(sz.Width + 4, sz.Height + 4)
            Return New Size(sz.Width + 2, sz.Height + 2)
        End Function

        Public Function GetSize(ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object, ByVal valueOnly As Boolean, ByVal fullyVisible As Boolean) As Size
            Return Me.GetSize(owner, ownerContext, valueOnly, fullyVisible, False)
        End Function

#End Region

#Region "Values"

        ''' <summary>The text an owner's value shows as, after the owner's format.</summary>
        Public Overridable Function DataValueToText(ByVal valueToConvert As Object, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object) As String
            If valueToConvert Is Nothing OrElse TypeOf valueToConvert Is DBNull Then
                Dim nullText As String = Nothing
                If owner IsNot Nothing AndAlso owner.GetNullText(ownerContext, nullText) AndAlso nullText IsNot Nothing Then Return nullText
                Return String.Empty
            End If
            Dim format As String = Nothing
            Dim provider As IFormatProvider = Nothing
            If owner IsNot Nothing Then owner.GetFormatInfo(ownerContext, format, provider)
            Dim formattable As IFormattable = TryCast(valueToConvert, IFormattable)
            If formattable IsNot Nothing AndAlso Not String.IsNullOrEmpty(format) Then
                Return formattable.ToString(format, provider)
            End If
            If formattable IsNot Nothing Then Return formattable.ToString(Nothing, provider)
            Return valueToConvert.ToString()
        End Function

        ''' <summary>Passes a value through the data filter, if one is set.</summary>
        Public Function GetDataFilteredDestinationValue(ByVal sourceVal As Object, ByVal direction As ConversionDirection, ByRef isValidConversion As Boolean, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object) As Object
            isValidConversion = True
            If Me._dataFilter Is Nothing Then Return sourceVal
            Dim args As New EditorDataFilterConvertArgs(Me, direction, sourceVal, ownerContext)
            Dim result As Object = Me._dataFilter.Convert(args)
            If Not args.Handled Then Return sourceVal
            isValidConversion = args.IsValid
            Return result
        End Function

        ''' <summary>The text being edited converted for direction: by the data filter when it converts it, else by the
        ''' editor's own conversion.</summary>
        Public Function GetDataFilteredDestinationValue(ByVal direction As ConversionDirection, ByRef isValidConversion As Boolean, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object) As Object
            Dim text As String = Me.CurrentEditText
            If Me._dataFilter IsNot Nothing Then
                Dim args As New EditorDataFilterConvertArgs(Me, direction, text, ownerContext)
                Dim result As Object = Me._dataFilter.Convert(args)
                If args.Handled Then
                    isValidConversion = args.IsValid
                    Return result
                End If
            End If
            Return Me.GetAutoConvertedDestinationValue(direction, text, Nothing, isValidConversion, owner, ownerContext)
        End Function

        Public Function GetDataFilteredDestinationValue(ByVal sourceVal As Object, ByVal direction As ConversionDirection, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object) As Object
            Dim isValid As Boolean
            Return Me.GetDataFilteredDestinationValue(sourceVal, direction, isValid, owner, ownerContext)
        End Function

        Public Function GetDataFilteredDestinationValue(ByVal sourceVal As Object, ByVal direction As ConversionDirection, ByRef isValidConversion As Boolean, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object, ByVal originalText As String, ByVal ignoreDataFilter As Boolean, ByVal ignoreErrors As Boolean) As Object
            If ignoreDataFilter Then
                isValidConversion = True
                Return sourceVal
            End If
            Return Me.GetDataFilteredDestinationValue(sourceVal, direction, isValidConversion, owner, ownerContext)
        End Function

        ''' <summary>The value being edited; outside edit mode, the default owner's value.</summary>
        <Browsable(False)> _
        Public Overridable Property Value() As Object
            Get
                If Me.IsInEditMode Then Return Me._editValue
                If Me._defaultOwner IsNot Nothing Then Return Me._defaultOwner.GetValue(Nothing)
                Return Nothing
            End Get
            Set(ByVal value As Object)
                If Not Object.Equals(Me._editValue, value) Then
                    Me._editValue = value
                    Me.OnValueChanged()
                End If
            End Set
        End Property

        ''' <summary>Stores the edited value without raising ValueChanged.</summary>
        Protected Sub SetEditValueInternal(ByVal value As Object)
            Me._editValue = value
        End Sub

        Public Overridable ReadOnly Property CurrentEditText() As String
            Get
                Return Me.DataValueToText(Me.Value, Me.Owner, Me.OwnerContext)
            End Get
        End Property

        Public Overridable ReadOnly Property IsValid() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overridable Function CanEditType(ByVal type As Type) As Boolean
            Return True
        End Function

        Public Overridable Function CanRenderType(ByVal type As Type) As Boolean
            Return True
        End Function

        Public Overridable ReadOnly Property SupportsDropDown() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overridable ReadOnly Property IsDroppedDown() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overridable Function DropDown() As Boolean
            If Not Me.SupportsDropDown OrElse Me.IsDroppedDown Then Return False
            Return Me.DoDropDown()
        End Function

        Public Overridable Sub CloseUp()
            If Me.IsDroppedDown Then Me.DoCloseUp()
        End Sub

        ''' <summary>Shows the editor's drop down; an editor with one overrides this.</summary>
        Protected Overridable Function DoDropDown() As Boolean
            Return False
        End Function

        ''' <summary>Closes the editor's drop down.</summary>
        Protected Overridable Sub DoCloseUp()
        End Sub

#End Region

#Region "Edit mode"

        <Browsable(False)> _
        Public ReadOnly Property ElementBeingEdited() As EmbeddableUIElementBase
            Get
                ' While BeforeEnterEditMode runs, its handlers see the element about to be edited.
                If Me._elementBeingEdited Is Nothing Then Return Me._elementEntering
                Return Me._elementBeingEdited
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property IsInEditMode() As Boolean
            Get
                Return Me._elementBeingEdited IsNot Nothing
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property IsEnteringEditMode() As Boolean
            Get
                Return Me._isEntering
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property IsExitingEditMode() As Boolean
            Get
                Return Me._isExiting
            End Get
        End Property

        <Browsable(False)> _
        Public Property EnteringEditFromMouseClick() As Boolean
            Get
                Return Me._enteringFromMouseClick
            End Get
            Set(ByVal value As Boolean)
                Me._enteringFromMouseClick = value
            End Set
        End Property

        ''' <summary>Starts editing the owner's value in element. False when refused or cancelled.</summary>
        Public Function EnterEditMode(ByVal embeddableElement As EmbeddableUIElementBase) As Boolean
            If embeddableElement Is Nothing Then Throw New ArgumentNullException("embeddableElement")
            If Me.IsInEditMode Then
                If Me._elementBeingEdited Is embeddableElement Then Return True
                If Not Me.ExitEditMode(False, True) Then Return False
            End If
            Dim owner As EmbeddableEditorOwnerBase = embeddableElement.Owner
            Dim ownerContext As Object = embeddableElement.OwnerContext
            If Not owner.IsEnabled(ownerContext) Then Return False
            If Not owner.OnEditorBeforeEnterEditMode(Me, embeddableElement) Then Return False
            Dim cancel As New CancelEventArgs()
            Me._elementEntering = embeddableElement
            Try
                Me.OnBeforeEnterEditMode(cancel)
            Finally
                Me._elementEntering = Nothing
            End Try
            If cancel.Cancel Then Return False
            Me._isEntering = True
            Try
                Dim isValid As Boolean
                Me._editValue = Me.GetDataFilteredDestinationValue(owner.GetValue(ownerContext), ConversionDirection.OwnerToEditor, isValid, owner, ownerContext)
                Me._elementBeingEdited = embeddableElement
                Me.OnEnterEditMode(embeddableElement)
                owner.OnEnterEditor(Me)
            Finally
                Me._isEntering = False
            End Try
            embeddableElement.DirtyChildElements(True)
            Me.OnAfterEnterEditMode()
            Return True
        End Function

        ''' <summary>Ends editing; applyChanges keeps the edited value. False when cancelled (unless forced).</summary>
        Public Function ExitEditMode(ByVal forceExit As Boolean, ByVal applyChanges As Boolean) As Boolean
            If Not Me.IsInEditMode Then Return True
            If Me._isExiting Then Return False
            Dim e As New BeforeExitEditModeEventArgs(forceExit, applyChanges)
            Me.OnBeforeExitEditMode(e)
            Dim cancel As Boolean = e.Cancel
            Me.OnBeforeExitEditMode(cancel, forceExit, applyChanges)
            e.Cancel = cancel
            If e.Cancel AndAlso Not forceExit Then Return False
            Dim element As EmbeddableUIElementBase = Me._elementBeingEdited
            Me._isExiting = True
            Try
                Me.OnExitEditMode(applyChanges)
                Me._elementBeingEdited = Nothing
                element.Owner.OnLeaveEditor(Me)
            Finally
                Me._isExiting = False
                Me._enteringFromMouseClick = False
            End Try
            If Not element.Disposed AndAlso (element.Control Is Nothing OrElse Not element.Control.IsDisposed) Then element.DirtyChildElements(True)
            Me.OnAfterExitEditMode()
            Return True
        End Function

        ''' <summary>Called once the element being edited is set: editors show their edit controls here.</summary>
        Protected Overridable Sub OnEnterEditMode(ByVal element As EmbeddableUIElementBase)
        End Sub

        ''' <summary>Called before the element being edited is cleared: editors take the edit controls' value here.</summary>
        Protected Overridable Sub OnExitEditMode(ByVal applyChanges As Boolean)
        End Sub

        ''' <summary>Whether the editor edits text whose caret and selection can be set (SelectionStart, SelectionLength).</summary>
        Public Overridable ReadOnly Property SupportsSelectableText() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>The caret position in the edited text; editors without selectable text keep none.</summary>
        Public Overridable Property SelectionStart() As Integer
            Get
                Return 0
            End Get
            Set(ByVal value As Integer)
            End Set
        End Property

        ''' <summary>The length of the selected text; editors without selectable text keep none.</summary>
        Public Overridable Property SelectionLength() As Integer
            Get
                Return 0
            End Get
            Set(ByVal value As Integer)
            End Set
        End Property

        Public Overridable ReadOnly Property Focused() As Boolean
            Get
                Return Me.IsInEditMode
            End Get
        End Property

        Public Overridable ReadOnly Property CanFocus() As Boolean
            Get
                Return Me.IsInEditMode
            End Get
        End Property

        Public Overridable Function Focus() As Boolean
            Return Me.IsInEditMode
        End Function

        Public Overridable Function IsInputKey(ByVal keyData As Keys) As Boolean
            Return False
        End Function

#End Region

#Region "Events"

        Public Event BeforeEnterEditMode As CancelEventHandler
        Public Event AfterEnterEditMode As EventHandler
        Public Event BeforeExitEditMode As BeforeExitEditModeEventHandler
        Public Event AfterExitEditMode As EventHandler
        Public Event ValueChanged As EventHandler
        Public Event KeyDown As KeyEventHandler
        Public Event KeyPress As KeyPressEventHandler
        Public Event KeyUp As KeyEventHandler

        ''' <summary>Occurs when the editor's drop-down (if it has one) closes.</summary>
        Public Event AfterCloseUp As EventHandler

        Protected Overridable Sub OnAfterCloseUp()
            RaiseEvent AfterCloseUp(Me, EventArgs.Empty)
        End Sub

        ''' <summary>True when the editor compares the values of its owner's cells (False: by their text).</summary>
        Public Overridable Function ComparesByValue(ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object) As Boolean
            Return True
        End Function

        Protected Overridable Sub OnBeforeEnterEditMode(ByVal e As CancelEventArgs)
            RaiseEvent BeforeEnterEditMode(Me, e)
        End Sub

        Protected Overridable Sub OnAfterEnterEditMode()
            RaiseEvent AfterEnterEditMode(Me, EventArgs.Empty)
        End Sub

        Protected Overridable Sub OnBeforeExitEditMode(ByVal e As BeforeExitEditModeEventArgs)
            RaiseEvent BeforeExitEditMode(Me, e)
        End Sub

        ''' <summary>The same notice in the form editors that keep a cancel flag override.</summary>
        Protected Overridable Sub OnBeforeExitEditMode(ByRef cancel As Boolean, ByVal forceExit As Boolean, ByVal applyChanges As Boolean)
        End Sub

        Protected Overridable Sub OnAfterExitEditMode()
            RaiseEvent AfterExitEditMode(Me, EventArgs.Empty)
        End Sub

        Protected Overridable Sub OnValueChanged()
            RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Raises ValueChanged (for editors that decide themselves when their value changed).</summary>
        Protected Sub RaiseValueChangedEvent()
            Me.OnValueChanged()
        End Sub

        ''' <summary>The editor's value converted to the owner's data type (unchanged when that is unknown or it cannot be).</summary>
        Protected Overridable Function ValueToDataValue(ByVal value As Object, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object) As Object
            If owner Is Nothing Then Return value
            Dim dataType As Type = owner.GetDataType(ownerContext)
            If dataType Is Nothing Then Return value
            Dim ok As Boolean
            Dim converted As Object = Me.GetAutoConvertedDestinationValue(ConversionDirection.EditorToOwner, value, dataType, ok, owner, ownerContext)
            If ok Then Return converted
            Return value
        End Function

        Protected Overridable Sub OnKeyDown(ByVal e As KeyEventArgs)
            RaiseEvent KeyDown(Me, e)
        End Sub

        Protected Overridable Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            RaiseEvent KeyPress(Me, e)
        End Sub

        Protected Overridable Sub OnKeyUp(ByVal e As KeyEventArgs)
            RaiseEvent KeyUp(Me, e)
        End Sub

        Friend Sub RaiseKeyDown(ByVal e As KeyEventArgs)
            Me.OnKeyDown(e)
        End Sub

        Friend Sub RaiseKeyPress(ByVal e As KeyPressEventArgs)
            Me.OnKeyPress(e)
        End Sub

        Friend Sub RaiseKeyUp(ByVal e As KeyEventArgs)
            Me.OnKeyUp(e)
        End Sub

#End Region

#Region "Copies"

        ''' <summary>sourceVal converted to destinationType for the direction; isValidConversion tells whether it could be.</summary>
        Protected Overridable Function GetAutoConvertedDestinationValue(ByVal direction As ConversionDirection, ByVal sourceVal As Object, ByVal destinationType As Type, ByRef isValidConversion As Boolean, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object) As Object
            isValidConversion = True
            If sourceVal Is Nothing OrElse TypeOf sourceVal Is DBNull OrElse destinationType Is Nothing OrElse destinationType.IsInstanceOfType(sourceVal) Then Return sourceVal
            Try
                If destinationType Is GetType(String) Then Return Me.DataValueToText(sourceVal, owner, ownerContext)
                Dim target As Type = If(Nullable.GetUnderlyingType(destinationType), destinationType)
                If TypeOf sourceVal Is String AndAlso CStr(sourceVal).Length = 0 AndAlso target IsNot GetType(String) Then Return DBNull.Value
                Return Convert.ChangeType(sourceVal, target, System.Globalization.CultureInfo.CurrentCulture)
            Catch ex As Exception
                isValidConversion = False
                Return Nothing
            End Try
        End Function

        ''' <summary>Whether destinationVal may pass in the direction; message says why not.</summary>
        Protected Overridable Function IsDestinationValueValid(ByVal direction As ConversionDirection, ByVal destinationVal As Object, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object, ByRef message As String) As Boolean
            message = String.Empty
            Return True
        End Function

        ''' <summary>A new editor of the same kind for defaultOwner, with this editor's settings (and none of its
        ''' listeners).</summary>
        Public Overridable Function Clone(ByVal defaultOwner As EmbeddableEditorOwnerBase) As EmbeddableEditorBase
            Dim type As Type = Me.GetType()
            Dim flags As System.Reflection.BindingFlags = System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic
            Dim copy As EmbeddableEditorBase
            Dim withOwner As System.Reflection.ConstructorInfo = type.GetConstructor(flags, Nothing, New Type() {GetType(EmbeddableEditorOwnerBase)}, Nothing)
            If withOwner IsNot Nothing Then
                copy = DirectCast(withOwner.Invoke(New Object() {defaultOwner}), EmbeddableEditorBase)
            Else
                Dim plain As System.Reflection.ConstructorInfo = type.GetConstructor(flags, Nothing, Type.EmptyTypes, Nothing)
                If plain IsNot Nothing Then
                    copy = DirectCast(plain.Invoke(Nothing), EmbeddableEditorBase)
                Else
                    copy = DirectCast(Me.MemberwiseClone(), EmbeddableEditorBase)
                    copy.ResetCloneState()
                End If
                copy._defaultOwner = defaultOwner
            End If
            copy.InitializeFrom(Me)
            Return copy
        End Function

        Private Sub ResetCloneState()
            Me._elementBeingEdited = Nothing
            Me._editValue = Nothing
            Me._isEntering = False
            Me._isExiting = False
            Me.ClearEventHandlers()
        End Sub

        Private Sub ClearEventHandlers()
            Me.BeforeEnterEditModeEvent = Nothing
            Me.AfterEnterEditModeEvent = Nothing
            Me.BeforeExitEditModeEvent = Nothing
            Me.AfterExitEditModeEvent = Nothing
            Me.ValueChangedEvent = Nothing
            Me.KeyDownEvent = Nothing
            Me.KeyPressEvent = Nothing
            Me.KeyUpEvent = Nothing
        End Sub

        ''' <summary>Copies the settings of source; derived editors copy their own and call the base.</summary>
        Protected Overridable Sub InitializeFrom(ByVal source As EmbeddableEditorBase)
            Me._dataFilter = source._dataFilter
        End Sub

        Protected Overrides Sub OnDispose()
            ' A disposed editor leaves edit mode without touching elements or controls that may be gone.
            If Me.IsInEditMode Then
                Me.OnExitEditMode(False)
                Me._elementBeingEdited = Nothing
            End If
            MyBase.OnDispose()
        End Sub

#End Region

#Region "Accessibility"

        Public Overridable Function CreateAccessibilityInstance(ByVal parent As AccessibleObject, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object) As AccessibleObject
            Return New EmbeddableEditorAccessibleObject(parent, Me, owner, ownerContext).AccessibleObject
        End Function

        ''' <summary>Lists the controls on the form that provide an embeddable editor (for properties naming one).</summary>
        Public Class EmbeddableEditorControlConverter
            Inherits ReferenceConverter

            Public Sub New()
                MyBase.New(GetType(Control))
            End Sub

            Protected Overrides Function IsValueAllowed(ByVal context As ITypeDescriptorContext, ByVal value As Object) As Boolean
                Return TypeOf value Is IProvidesEmbeddableEditor
            End Function
        End Class

        ''' <summary>The accessible object of an editor shown for one owner context.</summary>
        Public Class EmbeddableEditorAccessibleObject
            Inherits AccessibleObjectWrapper

            Private ReadOnly _parent As AccessibleObject
            Private ReadOnly _editor As EmbeddableEditorBase
            Private ReadOnly _owner As EmbeddableEditorOwnerBase
            Private ReadOnly _ownerContext As Object

            Public Sub New(ByVal parent As AccessibleObject, ByVal editor As EmbeddableEditorBase, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object)
                Me._parent = parent
                Me._editor = editor
                Me._owner = owner
                Me._ownerContext = ownerContext
            End Sub

            Public ReadOnly Property Editor() As EmbeddableEditorBase
                Get
                    Return Me._editor
                End Get
            End Property

            Public ReadOnly Property Owner() As EmbeddableEditorOwnerBase
                Get
                    Return Me._owner
                End Get
            End Property

            Public ReadOnly Property OwnerContext() As Object
                Get
                    Return Me._ownerContext
                End Get
            End Property

            ''' <summary>The editor's element for this owner context, if it is shown.</summary>
            Public ReadOnly Property UIElement() As UIElement
                Get
                    Return Me._owner.GetEditorElement(Me._ownerContext)
                End Get
            End Property

            Public Overrides ReadOnly Property Parent() As AccessibleObject
                Get
                    Return Me._parent
                End Get
            End Property

            Public Overrides ReadOnly Property Bounds() As Rectangle
                Get
                    Dim element As UIElement = Me.UIElement
                    If element Is Nothing OrElse element.Control Is Nothing Then Return Rectangle.Empty
                    Return element.Control.RectangleToScreen(element.Rect)
                End Get
            End Property

            Public Overrides Property Name() As String
                Get
                    Return Me._editor.DataValueToText(Me._owner.GetValue(Me._ownerContext), Me._owner, Me._ownerContext)
                End Get
                Set(ByVal value As String)
                End Set
            End Property

            Public Overrides Property Value() As String
                Get
                    Return Me.Name
                End Get
                Set(ByVal value As String)
                End Set
            End Property

            Public Overrides ReadOnly Property Role() As AccessibleRole
                Get
                    Return AccessibleRole.Text
                End Get
            End Property

            Protected Overrides Function GetMarshallingControl() As Control
                Return Me._owner.GetControl(Me._ownerContext)
            End Function

            ''' <summary>Puts the editor into edit mode on its element for this owner context (accessibility's default action).</summary>
            Public Function EnterEditMode() As Boolean
                Dim element As EmbeddableUIElementBase = Me._owner.GetEditorElement(Me._ownerContext)
                If element Is Nothing Then Return False
                Return Me._editor.EnterEditMode(element)
            End Function

            ''' <summary>The element that shows child, or Nothing.</summary>
            Protected Overridable Function GetChildUIElement(ByVal child As AccessibleObjectWrapper) As UIElement
                Return Nothing
            End Function

            ''' <summary>The accessible object of an editor's drop down button; pressing it drops the editor down.</summary>
            Public Class DropDownButtonAccessibleObject
                Inherits AccessibleObjectWrapper

                Private ReadOnly _editorAccessibleObject As EmbeddableEditorAccessibleObject

                Public Sub New(ByVal editorAccessibleObject As EmbeddableEditorAccessibleObject)
                    Me._editorAccessibleObject = editorAccessibleObject
                End Sub

                Public Overrides ReadOnly Property Parent() As AccessibleObject
                    Get
                        Return Me._editorAccessibleObject
                    End Get
                End Property

                Public Overrides ReadOnly Property Role() As AccessibleRole
                    Get
                        Return AccessibleRole.PushButton
                    End Get
                End Property

                Public Overrides ReadOnly Property DefaultAction() As String
                    Get
                        Return "Open"
                    End Get
                End Property

                Public Overrides Sub DoDefaultAction()
                    If Me._editorAccessibleObject.Editor.IsDroppedDown Then
                        Me._editorAccessibleObject.Editor.CloseUp()
                    Else
                        Me._editorAccessibleObject.Editor.DropDown()
                    End If
                End Sub

                Public Overrides ReadOnly Property Bounds() As Rectangle
                    Get
                        Dim element As UIElement = Me._editorAccessibleObject.GetChildUIElement(Me)
                        If element Is Nothing OrElse element.Control Is Nothing Then Return Rectangle.Empty
                        Return element.Control.RectangleToScreen(element.Rect)
                    End Get
                End Property

                Protected Overrides Function GetMarshallingControl() As Control
                    Return Me._editorAccessibleObject.Owner.GetControl(Me._editorAccessibleObject.OwnerContext)
                End Function
            End Class
        End Class

#End Region

    End Class

End Namespace
