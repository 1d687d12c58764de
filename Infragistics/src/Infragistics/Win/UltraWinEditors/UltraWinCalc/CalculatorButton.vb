' Models one calculator button: its caption, button type, primary and alternate shortcut keys,
' visibility, normal and hot-tracking appearances, and accessibility strings. Each default comes
' from a shared table of 35 entries that is built on first use and read by the button's index.
' Every ShouldSerialize/Reset pair compares against that entry, so designer serialization writes
' only what differs from it. Appearance resolution layers the button's own appearance, then the
' calculator's, then the table defaults. A nested converter writes a button as a call to its
' Integer constructor, and a nested accessible object reaches the owning calculator through the
' button's primary collection.
#Region "Imports"

Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel.Design.Serialization
Imports System.Reflection

#End Region

Namespace Infragistics.Win.UltraWinEditors.UltraWinCalc

	''' <summary>
	''' Holds the default settings for one button position, as stored in the shared table.
	''' </summary>
	Friend Structure CalculatorButtonInitializationInfo
		Public KeyCode, SecondaryKeyCode As Keys
		Public Text As String
		Public Type As CalculatorButtonType
		Public ForeColor As Color

		Public Sub New(ByVal keyCode As Keys, ByVal secondaryKeyCode As Keys, ByVal text As String, ByVal type As CalculatorButtonType, ByVal foreColor As Color)

			Me.KeyCode = keyCode
			Me.SecondaryKeyCode = secondaryKeyCode
			Me.Text = text
			Me.Type = type
			Me.ForeColor = foreColor

		End Sub

	End Structure

#Region "CalculatorButton"

    ''' <summary>
    ''' Objects which appear as the individual buttons within the calculator.
    ''' </summary>
	<TypeConverter(GetType(CalculatorButton.CalculatorButtonTypeConverter))> _
	Public Class CalculatorButton
		Inherits KeyedSubObjectBase

		''' <summary>
		''' Public construction path used by designer code: every default comes from the table entry
		''' at Index, and the button starts visible. Index must be 0 through 34, or the lookup
		''' throws IndexOutOfRangeException.
		''' </summary>
		Public Sub New(ByVal Index As Integer)

			' Each lookup returns the same cached entry, so the four calls agree. For example,
			' Index 7 yields text "0", Numeric, D0 and NumPad0.
			MyClass.New( _
				True, _
				GetBasicInitInfoFromIndex(Index).Text, _
				Index, _
				GetBasicInitInfoFromIndex(Index).Type, _
				GetBasicInitInfoFromIndex(Index).KeyCode, _
				GetBasicInitInfoFromIndex(Index).SecondaryKeyCode)

		End Sub

		'' CONSTRUCTOR
		Friend Sub New(ByVal Visible As Boolean, _
				ByVal Text As String, _
				ByVal Index As Integer, _
				ByVal type As CalculatorButtonType, _
				ByVal keyCode As Keys, _
				ByVal keyCodeAlternate As Keys)

			' Stores the values exactly as given; none is validated against the table.
			Me._type = type

			Me._visible = Visible
			Me._text = Text
			Me._index = Index

			' Key codes are stored as integers so that the Integer and Keys properties below share
			' one field.
			Me._keyCode = CInt(keyCode)
			Me._keyCodeAlternate = CInt(keyCodeAlternate)

		End Sub

		''' <summary>
		''' Builds a button keyed by name. _index keeps its initial -1 here, and any member that
		''' reads the defaults table needs a valid index.
		''' </summary>
		Friend Sub New(ByVal buttonKey As String, ByVal type As CalculatorButtonType)

			MyBase.Key = buttonKey
			Me._type = type

		End Sub

		''' <summary>
		''' Changing Type does not raise a property change notification, unlike Text and Visible.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property Type() As CalculatorButtonType
			Get
				Return Me._type
			End Get
			Set(ByVal Value As CalculatorButtonType)
				Me._type = Value
			End Set
		End Property

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		LocalizedCategory("LC_Appearance"), _
		LocalizedDescription("LD_CalculatorButton_P_Text")> _
		Public Property Text() As String
			Get
				Return Me._text
			End Get
			Set(ByVal Value As String)
				Me._text = Value
				' Notifies the owner so that the dirty state and display can follow the new
				' caption.
				Me.NotifyPropChange(PropertyID.Text)
			End Set
		End Property

		''' <summary>
		''' Integer view of the primary key that the designer serializes. It is hidden from the
		''' property grid, and the Keys view below is the one users edit.
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property KeyCodeValue() As Integer
			Get
				Return Me._keyCode
			End Get
			Set(ByVal Value As Integer)
				Me._keyCode = Value
			End Set
		End Property

		''' <summary>
		''' Keys view of the same field as KeyCodeValue. It is browsable with a key editor but not
		''' serialized, so the value is written only once.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		LocalizedCategory("LC_Appearance"), _
		Editor(GetType(KeyCodeUIEditor), GetType(UITypeEditor)), _
		LocalizedDescription("LD_CalculatorButton_P_KeyCode"), _
		TypeConverter(GetType(KeyCodeTypeConverter))> _
		Public Property KeyCode() As Keys
			Get
				Return CType(Me._keyCode, Keys)
			End Get
			Set(ByVal Value As Keys)
				Me._keyCode = CInt(Value)
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetKeyCode()
			' Resets and notifies only when the value differs from the default, which avoids
			' change events that have no effect.
			If Me.ShouldSerializeKeyCode() Then
				' Example: for index 0 this restores Control Or L.
				Me._keyCode = CInt(GetBasicInitInfoFromIndex(_index).KeyCode)
				Me.NotifyPropChange(PropertyID.KeyCode)
			End If
		End Sub

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Function ShouldSerializeKeyCode() As Boolean
			' Compares against the table entry for this index, so a key equal to its default is
			' never written.
			Return _keyCode <> CInt(GetBasicInitInfoFromIndex(_index).KeyCode)
		End Function

		''' <summary>
		''' Integer view of the alternate key that the designer serializes. It pairs with
		''' KeyCodeAlternate in the same way KeyCodeValue pairs with KeyCode.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		Browsable(False)> _
		Public Property KeyCodeAlternateValue() As Integer
			Get
				Return Me._keyCodeAlternate
			End Get
			Set(ByVal Value As Integer)
				Me._keyCodeAlternate = Value
			End Set
		End Property

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		LocalizedCategory("LC_Appearance"), _
		Editor(GetType(KeyCodeUIEditor), GetType(UITypeEditor)), _
		LocalizedDescription("LD_CalculatorButton_P_KeyCodeAlternate"), _
		TypeConverter(GetType(KeyCodeTypeConverter))> _
		Public Property KeyCodeAlternate() As Keys
			Get
				Return CType(Me._keyCodeAlternate, Keys)
			End Get
			Set(ByVal Value As Keys)
				Me._keyCodeAlternate = CInt(Value)
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetKeyCodeAlternate()
			If Me.ShouldSerializeKeyCodeAlternate() Then
				' Example: for index 4 ("7") the alternate key goes back to NumPad7. For entries
				' whose default alternate is Keys.None, it goes back to zero.
				Me._keyCodeAlternate = CInt(GetBasicInitInfoFromIndex(_index).SecondaryKeyCode)
				Me.NotifyPropChange(PropertyID.KeyCodeAlternate)
			End If
		End Sub

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Function ShouldSerializeKeyCodeAlternate() As Boolean
			Return _keyCodeAlternate <> CInt(GetBasicInitInfoFromIndex(_index).SecondaryKeyCode)
		End Function

		''' <summary>
		''' The position in the defaults table. Every Reset and ShouldSerialize method that compares
		''' against defaults reads through it.
		''' </summary>
		Friend Property Index() As Integer
			Get
				Return Me._index
			End Get
			Set(ByVal Value As Integer)
				Me._index = Value
			End Set
		End Property

		<LocalizedDescription("LD_CalculatorButton_P_Visible"), _
		LocalizedCategory("LC_Appearance"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property Visible() As Boolean
			Get
				Return Me._visible
			End Get
			Set(ByVal Value As Boolean)
				Me._visible = Value
				Me.NotifyPropChange(PropertyID.Visible)
			End Set
		End Property

		<LocalizedCategory("LC_Appearance"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		LocalizedDescription("LD_CalculatorButton_P_Appearance")> _
		Public Property Appearance() As AppearanceBase
			Get

				' Creates the holder lazily on first read and hooks its change event, so that
				' later edits to the appearance reach OnSubObjectPropChanged.
				If Me._appearanceHolder Is Nothing Then
					Me._appearanceHolder = New AppearanceHolder
					AddHandler Me._appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				Return Me._appearanceHolder.Appearance
			End Get
			Set(ByVal Value As AppearanceBase)

				' Skips reassigning the appearance the holder already has, which suppresses a
				' change notification that would have no effect.
				If Me._appearanceHolder IsNot Nothing AndAlso Me._appearanceHolder.HasAppearance AndAlso Value Is Me._appearanceHolder.Appearance Then
					Return
				End If

				' The setter may run before the getter, so it also creates and hooks the holder.
				If Me._appearanceHolder Is Nothing Then
					Me._appearanceHolder = New AppearanceHolder
					AddHandler Me._appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				Me._appearanceHolder.Appearance = Value
				Me.NotifyPropChange(PropertyID.Appearance)
			End Set
		End Property


		<LocalizedCategory("LC_Appearance"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		LocalizedDescription("LD_CalculatorButton_P_HotTrackingAppearance")> _
		Public Property HotTrackingAppearance() As AppearanceBase
			Get

				' Works the same way as Appearance, but with its own holder, so the two
				' appearances never share state.
				If Me._hotTrackingAppearanceHolder Is Nothing Then
					Me._hotTrackingAppearanceHolder = New AppearanceHolder
					AddHandler Me._hotTrackingAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				Return Me._hotTrackingAppearanceHolder.Appearance
			End Get
			Set(ByVal Value As AppearanceBase)

				If Me._hotTrackingAppearanceHolder IsNot Nothing AndAlso Me._hotTrackingAppearanceHolder.HasAppearance AndAlso Value Is Me._hotTrackingAppearanceHolder.Appearance Then
					Return
				End If

				If Me._hotTrackingAppearanceHolder Is Nothing Then
					Me._hotTrackingAppearanceHolder = New AppearanceHolder
					AddHandler Me._hotTrackingAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				Me._hotTrackingAppearanceHolder.Appearance = Value
				Me.NotifyPropChange(PropertyID.Appearance)
			End Set
		End Property

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		Browsable(False)> _
		Public ReadOnly Property AccessibilityObject() As AccessibleObject
			Get
				' Created on first request and then cached, so accessibility clients see one
				' object for the button's whole lifetime.
				If Me._accessibleObject Is Nothing Then
					Me._accessibleObject = Me.CreateAccessibilityInstance()
				End If

				Return Me._accessibleObject
			End Get
		End Property

		' (Legacy) UIAutomation 
		<LocalizableAttribute(True), _
		LocalizedCategory("LC_Accessibility"), _
		LocalizedDescription("LD_CalculatorButton_P_AccessibleDescription"), _
		DefaultValue(CType(Nothing, String))> _
		Public Property AccessibleDescription() As String
			Get
				Return Me._accessibleDescription
			End Get
			Set(ByVal value As String)
				Me._accessibleDescription = value
			End Set
		End Property

		' (Legacy) UIAutomation
		<LocalizableAttribute(True), _
		LocalizedCategory("LC_Accessibility"), _
		LocalizedDescription("LD_CalculatorButton_P_AccessibleName"), _
		DefaultValue(CType(Nothing, String))> _
		Public Property AccessibleName() As String
			Get
				Return Me._accessibleName
			End Get
			Set(ByVal value As String)
				Me._accessibleName = value
			End Set
		End Property

		''' <summary>
		''' Reports whether the button differs from its defaults in anything at all. The accessible
		''' description counts whenever it is not Nothing, and the accessible name is not checked
		''' here.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Friend ReadOnly Property ButtonShouldSerialize() As Boolean
			Get
				Return _
					Me.ShouldSerializeAppearance() OrElse _
					Me.ShouldSerializeHotTrackingAppearance() OrElse _
					Me.ShouldSerializeTag() OrElse _
					Me.ShouldSerializeType() OrElse _
					Me.ShouldSerializeText() OrElse _
					Me.ShouldSerializeVisible() OrElse _
					Me.ShouldSerializeKeyCode() OrElse _
					Me._accessibleDescription IsNot Nothing OrElse _
					Me.ShouldSerializeKeyCodeAlternate()
			End Get
		End Property

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetAppearance()
			' Only an existing holder that has an appearance can be reset. Otherwise nothing is
			' notified.
			If Me.HasAppearance Then
				Me._appearanceHolder.Reset()
				Me.NotifyPropChange(PropertyID.Appearance)
			End If
		End Sub

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetHotTrackingAppearance()
			If Me.HasHotTrackingAppearance Then
				Me._hotTrackingAppearanceHolder.Reset()
				Me.NotifyPropChange(PropertyID.Appearance)
			End If
		End Sub

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetVisible()
			' Visible defaults to True, which matches ShouldSerializeVisible.
			If Me._visible = False Then
				Me._visible = True
				Me.NotifyPropChange(PropertyID.Visible)
			End If
		End Sub

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetText()
			If Me.ShouldSerializeText() Then
				' Restores the table caption. For example, index 20 goes back to "sqrt".
				Me._text = GetBasicInitInfoFromIndex(_index).Text
				Me.NotifyPropChange(PropertyID.Text)
			End If
		End Sub

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Overrides Sub ResetKey()
			' ShouldSerializeKey always returns True, so this always sets the key to the default
			' caption. For example, index 3 gets the key "M+".
			If Me.ShouldSerializeKey() Then
				MyBase.Key = GetBasicInitInfoFromIndex(_index).Text
			End If
		End Sub

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetType()
			If Me.ShouldSerializeType() Then
				Me._type = GetBasicInitInfoFromIndex(_index).Type
			End If
		End Sub

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		Browsable(False)> _
		Public ReadOnly Property HasAppearance() As Boolean
			Get
				' A button can hold an empty holder, for instance after the getter has run, so
				' both the holder and its appearance are checked.
				Return Me._appearanceHolder IsNot Nothing AndAlso Me._appearanceHolder.HasAppearance
			End Get
		End Property

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		Browsable(False)> _
		Public ReadOnly Property HasHotTrackingAppearance() As Boolean
			Get
				Return Me._hotTrackingAppearanceHolder IsNot Nothing AndAlso Me._hotTrackingAppearanceHolder.HasAppearance
			End Get
		End Property

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Overrides Function ShouldSerializeKey() As Boolean
			' The key is always written, so a reloaded button keeps its identity.
			Return True
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Function ShouldSerializeAppearance() As Boolean
			Return Me.HasAppearance AndAlso Me._appearanceHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Function ShouldSerializeHotTrackingAppearance() As Boolean
			Return Me.HasHotTrackingAppearance AndAlso Me._hotTrackingAppearanceHolder.ShouldSerialize()
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Function ShouldSerializeVisible() As Boolean
			' Must stay equal to the value ResetVisible restores and to the field's initial value.
			Dim defaultVisible As Boolean = True
			Return Me._visible <> defaultVisible
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Function ShouldSerializeText() As Boolean
			' Uses the shared String.Equals, so a Nothing caption compares as different from the
			' table text and gets serialized.
			Return Not String.Equals(Me._text, GetBasicInitInfoFromIndex(_index).Text)
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Function ShouldSerializeType() As Boolean
			Return Me._type <> GetBasicInitInfoFromIndex(_index).Type
		End Function

		''' <summary>
		''' Fills appData from the most specific source first: the button's own appearance, then the
		''' calculator's shared button appearance, then fixed defaults. Each later step touches only
		''' the properties still requested and not yet set.
		''' </summary>
		Friend Sub ResolveAppearance(ByVal element As CalculatorButtonUIElement, ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)

			If Me.HasAppearance Then
				Me._appearanceHolder.Appearance.MergeData(appData, requestedProps)
				' When no requested flags remain after the button's own appearance is merged, the
				' calculator-level lookup is skipped.
				If requestedProps = 0 Then
					Return
				End If
			End If

			' Lets the calculator contribute its appearance for all buttons before the built-in
			' defaults are applied.
			element.UltraCalculator.ResolveButtonAppearance(appData, requestedProps)

			' Falls back to the table color only when nothing earlier set one. For example, "/"
			' (index 16) resolves to Red and "7" resolves to Blue. The flag is then cleared so
			' that later callers do not override it.
			If (requestedProps And AppearancePropFlags.ForeColor) <> 0 _
				AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.ForeColor) _
				Then
				appData.ForeColor = GetBasicInitInfoFromIndex(Me.Index).ForeColor
				requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
			End If

			' Captions default to being centered both horizontally and vertically unless an
			' appearance has already set the alignment.
			If (requestedProps And AppearancePropFlags.TextHAlign) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) Then
				appData.TextHAlign = HAlign.Center
				requestedProps = requestedProps And Not AppearancePropFlags.TextHAlign
			End If

			If (requestedProps And AppearancePropFlags.TextVAlign) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) Then
				appData.TextVAlign = VAlign.Middle
				requestedProps = requestedProps And Not AppearancePropFlags.TextVAlign
			End If
		End Sub

		''' <summary>
		''' Has the same layering as ResolveAppearance but no built-in fallbacks, so properties left
		''' unresolved stay requested for the caller.
		''' </summary>
		Friend Sub ResolveHotTrackingAppearance(ByVal element As CalculatorButtonUIElement, ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)

			If Me.HasHotTrackingAppearance Then
				Me._hotTrackingAppearanceHolder.Appearance.MergeData(appData, requestedProps)
				If requestedProps = 0 Then
					Return
				End If
			End If

			element.UltraCalculator.ResolveHotTrackingAppearance(appData, requestedProps)
		End Sub

		''' <summary>
		''' Returns the default settings for a button index. The position of an entry in the array
		''' is its index, so reordering or inserting entries changes the defaults of every
		''' serialized button after that point.
		''' </summary>
		Friend Shared Function GetBasicInitInfoFromIndex(ByVal index As Integer) As CalculatorButtonInitializationInfo

			' The table is built on the first call and reused for all buttons afterwards.
			If items Is Nothing Then
				items = New CalculatorButtonInitializationInfo() { _
				New CalculatorButtonInitializationInfo(Keys.Control Or Keys.L, Keys.None, "MC", CalculatorButtonType.ActionButton, Color.Red), _
				New CalculatorButtonInitializationInfo(Keys.Control Or Keys.R, Keys.None, "MR", CalculatorButtonType.ActionButton, Color.Red), _
				New CalculatorButtonInitializationInfo(Keys.Control Or Keys.M, Keys.None, "MS", CalculatorButtonType.ActionButton, Color.Red), _
				New CalculatorButtonInitializationInfo(Keys.Control Or Keys.P, Keys.None, "M+", CalculatorButtonType.ActionButton, Color.Red), _
				New CalculatorButtonInitializationInfo(Keys.D7, Keys.NumPad7, "7", CalculatorButtonType.Numeric, Color.Blue), _
				New CalculatorButtonInitializationInfo(Keys.D4, Keys.NumPad4, "4", CalculatorButtonType.Numeric, Color.Blue), _
				New CalculatorButtonInitializationInfo(Keys.D1, Keys.NumPad1, "1", CalculatorButtonType.Numeric, Color.Blue), _
				New CalculatorButtonInitializationInfo(Keys.D0, Keys.NumPad0, "0", CalculatorButtonType.Numeric, Color.Blue), _
				New CalculatorButtonInitializationInfo(Keys.D8, Keys.NumPad8, "8", CalculatorButtonType.Numeric, Color.Blue), _
				New CalculatorButtonInitializationInfo(Keys.D5, Keys.NumPad5, "5", CalculatorButtonType.Numeric, Color.Blue), _
				New CalculatorButtonInitializationInfo(Keys.D2, Keys.NumPad2, "2", CalculatorButtonType.Numeric, Color.Blue), _
				New CalculatorButtonInitializationInfo(Keys.F9, Keys.None, "+/-", CalculatorButtonType.OperatorImmediateAction, Color.Blue), _
				New CalculatorButtonInitializationInfo(Keys.D9, Keys.NumPad9, "9", CalculatorButtonType.Numeric, Color.Blue), _
				New CalculatorButtonInitializationInfo(Keys.D6, Keys.NumPad6, "6", CalculatorButtonType.Numeric, Color.Blue), _
				New CalculatorButtonInitializationInfo(Keys.D3, Keys.NumPad3, "3", CalculatorButtonType.Numeric, Color.Blue), _
				New CalculatorButtonInitializationInfo(Keys.Decimal, Keys.OemPeriod, ".", CalculatorButtonType.Numeric, Color.Blue), _
				New CalculatorButtonInitializationInfo(Keys.OemQuestion, Keys.Divide, "/", CalculatorButtonType.Operator, Color.Red), _
				New CalculatorButtonInitializationInfo(Keys.Shift Or Keys.D8, Keys.Multiply, "*", CalculatorButtonType.Operator, Color.Red), _
				New CalculatorButtonInitializationInfo(Keys.OemMinus, Keys.Subtract, "-", CalculatorButtonType.Operator, Color.Red), _
				New CalculatorButtonInitializationInfo(Keys.Shift Or Keys.Oemplus, Keys.Add, "+", CalculatorButtonType.Operator, Color.Red), _
				New CalculatorButtonInitializationInfo(Keys.Shift Or Keys.D2, Keys.None, "sqrt", CalculatorButtonType.OperatorImmediateAction, Color.Blue), _
				New CalculatorButtonInitializationInfo(Keys.Shift Or Keys.D5, Keys.None, "%", CalculatorButtonType.OperatorImmediateAction, Color.Blue), _
				New CalculatorButtonInitializationInfo(Keys.R, Keys.None, "1/x", CalculatorButtonType.OperatorImmediateAction, Color.Blue), _
				New CalculatorButtonInitializationInfo(Keys.Enter, Keys.Oemplus, "=", CalculatorButtonType.OperatorPerformPendingCalculations, Color.Red), _
				New CalculatorButtonInitializationInfo(Keys.Shift Or Keys.F1, Keys.None, "C1", CalculatorButtonType.ActionButton, Color.Blue), _
				New CalculatorButtonInitializationInfo(Keys.Shift Or Keys.F2, Keys.None, "C2", CalculatorButtonType.ActionButton, Color.Blue), _
				New CalculatorButtonInitializationInfo(Keys.Shift Or Keys.F3, Keys.None, "C3", CalculatorButtonType.ActionButton, Color.Blue), _
				New CalculatorButtonInitializationInfo(Keys.Shift Or Keys.F4, Keys.None, "C4", CalculatorButtonType.ActionButton, Color.Blue), _
				New CalculatorButtonInitializationInfo(Keys.F13, Keys.None, "C5", CalculatorButtonType.ActionButton, Color.Blue), _
				New CalculatorButtonInitializationInfo(Keys.F14, Keys.None, "C6", CalculatorButtonType.ActionButton, Color.Blue), _
				New CalculatorButtonInitializationInfo(Keys.F15, Keys.None, "C7", CalculatorButtonType.ActionButton, Color.Blue), _
				New CalculatorButtonInitializationInfo(Keys.F16, Keys.None, "C8", CalculatorButtonType.ActionButton, Color.Blue), _
				New CalculatorButtonInitializationInfo(Keys.Back, Keys.None, "Backspace", CalculatorButtonType.ActionButton, Color.Red), _
				New CalculatorButtonInitializationInfo(Keys.Delete, Keys.None, "CE", CalculatorButtonType.ActionButton, Color.Red), _
				New CalculatorButtonInitializationInfo(Keys.Escape, Keys.None, "C", CalculatorButtonType.ActionButton, Color.Red) _
				}
			End If

			' Valid indexes run from 0 to 34. Any other index, including the -1 of a
			' key-constructed button, throws IndexOutOfRangeException.
			Return items(index)

		End Function

		''' <summary>
		''' Returns every serializable property to its table default. Only the Reset methods that
		''' find a difference raise notifications.
		''' </summary>
		Friend Sub ResetAll()
			Me.ResetAppearance()
			Me.ResetHotTrackingAppearance()
			Me.ResetKey()
			Me.ResetTag()
			Me.ResetText()
			Me.ResetVisible()
			Me.ResetKeyCode()
			Me.ResetKeyCodeAlternate()
			Me.ResetType()
			' The accessible name is not cleared here, which is consistent with
			' ButtonShouldSerialize ignoring it.
			Me._accessibleDescription = Nothing
		End Sub

		''' <summary>
		''' Prefers the caption, then the key, then the index, so that designer lists show something
		''' readable. A Nothing caption does not equal String.Empty and yields "Text = ".
		''' </summary>
		Public Overrides Function ToString() As String
			If Not String.Equals(Me.Text, String.Empty) Then
				Return "Text = " & Me.Text
			End If

			If Not String.Equals(Me.Key, String.Empty) Then
				Return "Key = " & Me.Key
			End If

			Return "Index = " & Me.Index.ToString()
		End Function

		'intended to be overridden only. Enables proper dirty flagging support where this object is 
		'contained by some other object... in which case base object would know nothing about this
		'objects property change.
		Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
			' Reports the nested change under the Buttons ID and passes along the original change
			' info, so the container can trace which button changed.
			Me.NotifyPropChange(PropertyID.Buttons, propChange)
		End Sub

        ' (Legacy) UIAutomation
		Protected Overridable Function CreateAccessibilityInstance() As AccessibleObject
			' Wraps the button in the nested accessible object and returns that wrapper's
			' AccessibleObject, which AccessibilityObject then caches.
			Return New CalculatorButtonAccessibleObject(Me).AccessibleObject
		End Function

		'' DATA
		Private _type As CalculatorButtonType
        ''' <summary>
        ''' Shared by all buttons and filled lazily by GetBasicInitInfoFromIndex.
        ''' </summary>
        Private Shared items As CalculatorButtonInitializationInfo() = Nothing
		Private _visible As Boolean = True
		Private _text As String = ""
		Private _keyCode As Integer
		Private _keyCodeAlternate As Integer
		''' <summary>
		''' Stays -1 until a constructor that takes an index assigns it.
		''' </summary>
		Private _index As Integer = -1
		Private _appearanceHolder As AppearanceHolder = Nothing
		Private _hotTrackingAppearanceHolder As AppearanceHolder = Nothing
		'' ACCESSIBLE OBJECT 
		Private _accessibleObject As AccessibleObject
		Private _accessibleDescription As String
		Private _accessibleName As String
		'' CLASSES CONTAINED WITHIN THIS OBJECT

		Public NotInheritable Class CalculatorButtonTypeConverter
			Inherits ExpandableObjectConverter

			''' <summary>
			''' Advertises InstanceDescriptor conversion so that the code serializer can emit a
			''' constructor call for the button.
			''' </summary>
			Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean

				If (destinationType Is GetType(InstanceDescriptor)) Then
					Return True
				End If

				Return MyBase.CanConvertTo(context, destinationType)

			End Function

			''' <summary>
			''' Converts a button into a call to New(Index). The descriptor is marked incomplete, so
			''' the serializer also writes the properties whose ShouldSerialize methods return True.
			''' </summary>
			Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object

				If destinationType Is Nothing Then
					' A missing destination type is rejected before any type comparison.
					Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_0"))
				End If

				' we only want to convert CalculatorButton to a InstanceDescriptor
				If destinationType Is GetType(InstanceDescriptor) AndAlso TypeOf value Is CalculatorButton Then
					Dim button As CalculatorButton = CType(value, CalculatorButton)

					Dim constructor As ConstructorInfo = GetType(CalculatorButton).GetConstructor(New System.Type() {GetType(Integer)})

					If constructor IsNot Nothing Then
						' Only the index is passed, because the Integer constructor rebuilds every
						' other value from the defaults table. For example, index 23 recreates "="
						' with Enter and Oemplus.
						Return New InstanceDescriptor(constructor, New Object() {button.Index}, False)
					End If
				End If

				' Other targets and values go to the expandable-object base behavior.
				Return MyBase.ConvertTo(context, culture, value, destinationType)

			End Function

		End Class

#Region "CalculatorButtonAccessibleObject Class"

        ' (Legacy) UIAutomation
        Public Class CalculatorButtonAccessibleObject
            Inherits AccessibleObjectWrapper

			''' <summary>
			''' Holds only the button. The calculator and UI element are looked up again on each
			''' request.
			''' </summary>
			Public Sub New(ByVal button As CalculatorButton)
				Me._button = button
			End Sub

			Public ReadOnly Property Button() As CalculatorButton
				Get
					Return Me._button
				End Get
			End Property

            Public ReadOnly Property Calculator() As UltraCalculator
				Get
					' The calculator is reached through the button's primary collection. A button
					' outside a CalculatorButtonCollection has no calculator, so this returns
					' Nothing.
					Dim collection As CalculatorButtonCollection = TryCast(Me.Button.PrimaryCollection, CalculatorButtonCollection)

					If collection Is Nothing Then
						Return Nothing
					End If

					Return collection.Control
				End Get
			End Property

            Public ReadOnly Property UIElement() As UIElement
				Get
					Dim calc As UltraCalculator = Me.Calculator

					' A missing or disposed calculator has no element tree to search.
					If calc Is Nothing OrElse calc.IsDisposed Then
						Return Nothing
					End If

					' Finds the button's element by searching the calculator's element tree for a
					' CalculatorButtonUIElement whose context is this button. The result is
					' Nothing while the button is not displayed.
					Return calc.UIElement.GetDescendant(GetType(CalculatorButtonUIElement), Me.Button)
				End Get
			End Property

            Protected Overrides Function GetMarshallingControl() As Control
				' Uses the owning calculator as the marshalling control, or Nothing when the
				' button has no calculator.
				Return Me.Calculator
			End Function

			Public Overrides ReadOnly Property Parent() As AccessibleObject
				Get
					Dim calc As UltraCalculator = Me.Calculator

					' Parents the button under the calculator's accessible object. Without a
					' calculator it has no parent.
					If calc IsNot Nothing Then
						Return calc.AccessibilityObject
					End If

					Return Nothing
				End Get
			End Property

			Public Overrides ReadOnly Property Role() As AccessibleRole
				Get
					Return AccessibleRole.PushButton
				End Get
			End Property

			Public Overrides Property Name() As String
				Get
					' An explicitly assigned name wins. After that comes the button's
					' AccessibleName, and then the caption with its mnemonic markers removed.
					Dim result As String = MyBase.Name

					If result Is Nothing Then
						If Me.Button.AccessibleName IsNot Nothing Then
							result = Me.Button.AccessibleName
						Else
							result = Infragistics.Win.Utilities.StripMnemonics(Me.Button.Text)
						End If
					End If

					Return result
				End Get
				Set(ByVal value As String)
					MyBase.Name = value
				End Set
			End Property

			Public Overrides ReadOnly Property KeyboardShortcut() As String
				Get
					' Reports only the primary key code. The alternate key is not exposed here.
					Return Infragistics.Win.Utilities.GetLocalizedKeyString(Me.Button.KeyCode)
				End Get
			End Property

			Public Overrides ReadOnly Property State() As AccessibleStates
				Get
					Dim result As AccessibleStates = AccessibleStates.None
					Dim btn As CalculatorButton = Me.Button
					Dim element As UIElement = Nothing
					Dim calc As UltraCalculator = Me.Calculator

					' Hidden means the button's own flag is off or the calculator reports it as
					' not shown. In that case element stays Nothing, so the Enabled check below is
					' skipped.
					If Not btn.Visible OrElse (calc IsNot Nothing AndAlso Not calc.IsButtonVisible(btn)) Then
						result = result Or AccessibleStates.Invisible
					Else
						element = Me.UIElement

						' A visible button with no element, or with an empty clip rectangle, still
						' counts as invisible to accessibility clients.
						If element Is Nothing OrElse element.ClipRect.IsEmpty Then
							result = result Or AccessibleStates.Invisible
						End If
					End If

					Dim buttonElement As ButtonUIElementBase

					If element IsNot Nothing AndAlso Not element.Enabled Then
						result = result Or AccessibleStates.Unavailable
					ElseIf (result And AccessibleStates.Invisible) <> 0 Then
						result = result Or AccessibleStates.Unavailable
					Else
						buttonElement = TryCast(element, ButtonUIElementBase)

						If buttonElement IsNot Nothing Then
							' Pressed is reported only while the mouse is down over the button,
							' and takes priority over hot tracking.
							If buttonElement.IsMouseDownAndOver Then
								result = result Or AccessibleStates.Pressed
							ElseIf buttonElement.IsMouseOver Then
								result = result Or AccessibleStates.HotTracked
							End If
						End If
					End If

					Return result
				End Get
			End Property

			Public Overrides ReadOnly Property DefaultAction() As String
				Get
					Return SR.GetString("AccessibleActionCalculatorButtonPush")
				End Get
			End Property

			Public Overrides Sub DoDefaultAction()
				Dim calc As UltraCalculator = Me.Calculator

				' Pushes the button through the calculator, so activation through accessibility
				' works the same way as a click. Without a calculator it does nothing.
				If calc IsNot Nothing Then
					calc.PushButton(Me.Button)
				End If
			End Sub

			Public Overrides Function GetChildCount() As Integer

				' Buttons are leaves in the accessibility tree.
				Return 0
			End Function

			Public Overrides Function Navigate(ByVal navdir As AccessibleNavigation) As AccessibleObject

				Select Case navdir
					' Directional and sequential moves are answered by the calculator, which knows
					' the button layout. Without a calculator these moves return Nothing.
					Case AccessibleNavigation.Up, AccessibleNavigation.Right, AccessibleNavigation.Previous, AccessibleNavigation.Left, AccessibleNavigation.Down, AccessibleNavigation.[Next]
						If Me.Calculator IsNot Nothing Then
							Return Me.Calculator.NavigateChildren(navdir, Me.Button)
						End If
						Return Nothing
				End Select

				' Other navigation kinds, such as first and last child, go to the base behavior.
				Return MyBase.Navigate(navdir)
			End Function

			Public Overrides ReadOnly Property Bounds() As Rectangle
				Get
					Dim element As UIElement = Me.UIElement
					Dim c As Control = If(element Is Nothing, Nothing, element.Control)

					' Converts the element's client rectangle to screen coordinates only while the
					' hosting control is alive, and returns Rectangle.Empty in every other case.
					If c IsNot Nothing AndAlso Not c.IsDisposed AndAlso Not c.Disposing Then
						Return c.RectangleToScreen(element.Rect)
					End If

					Return Rectangle.Empty
				End Get
			End Property

			Private _button As CalculatorButton
        End Class

#End Region

	End Class

#End Region

End Namespace
