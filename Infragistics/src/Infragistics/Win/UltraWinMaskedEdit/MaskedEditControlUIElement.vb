' Hosts a masked editor inside the UltraMaskedEdit control. The control-level element creates the
' editor's embeddable element once, puts it into edit mode and sizes it to the area inside the
' borders. MaskedEditEmbeddableEditorOwner answers the editor's queries for value, data type,
' mask, appearance, null text and related settings by reading them from the same control. The
' control is both the primary context of the control element and the owner context the editor
' hands back, so both classes resolve their settings from one UltraMaskedEdit instance.
Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win
Imports System.Globalization
Imports System.Drawing
Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinMaskedEdit

	''' <summary>
	''' Root element of the control; its single child is the editor's embeddable element, clipped to
	''' the area inside the borders.
	''' </summary>
	Public Class MaskedEditControlUIElement
		Inherits Infragistics.Win.ControlUIElementBase

		''' <summary>
		''' Created on the first layout and kept afterwards, so later layouts keep the same embedded
		''' element that was put into edit mode.
		''' </summary>
		Private editorWithMaskEmbeddableElement As EditorWithMaskEmbeddableUIElement = Nothing
		Friend Sub New(ByVal maskedEditControl As UltraMaskedEdit)
			MyBase.New(maskedEditControl, maskedEditControl)
			' MaskedEdit reads this back with DirectCast, so PrimaryContext must stay the
			' UltraMaskedEdit passed here.
			Me.PrimaryContext = maskedEditControl
		End Sub
		Friend ReadOnly Property MaskedEdit() As UltraMaskedEdit
			Get
				Return DirectCast(Me.PrimaryContext, UltraMaskedEdit)
			End Get
		End Property
		''' <summary>
		''' Appearance for this element comes entirely from the control's ResolveAppearance, the
		''' same call the owner uses for the Default and Text editor areas.
		''' </summary>
		Protected Overrides Sub InitAppearance(ByRef appData As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
			Me.MaskedEdit.ResolveAppearance(appData, requestedProps)

		End Sub
		Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
			Get
				' don't allow the control to draw its own borders
				'
				Return Infragistics.Win.UIElementBorderStyle.None
			End Get
		End Property

		Public Overloads Overrides Property Rect() As System.Drawing.Rectangle
			Get
				Return Me.rectValue
			End Get
			Set(ByVal Value As System.Drawing.Rectangle)
				MyBase.Rect = Value

				' Setting the rect re-runs child verification at once, so the embedded element is
				' resized to the new RectInsideBorders without waiting for a later layout pass.
				Me.VerifyChildElements(Me.ControlElement, False)
			End Set
		End Property

		Protected Overrides Sub PositionChildElements()
			' Children are rebuilt on every layout; the embedded element is the only child ever
			' added back.
			Me.ChildElements.Clear()

			If editorWithMaskEmbeddableElement Is Nothing Then
				' First layout only: the mask editor builds its embeddable element with the
				' control's owner info and the control as owner context, then enters edit mode on
				' it, so the control is in edit mode from its first layout onward.
				editorWithMaskEmbeddableElement = DirectCast(Me.MaskedEdit.MaskEditor.GetEmbeddableElement(Me, Me.MaskedEdit.EditorOwnerInfo, Me.MaskedEdit, True, True, True, editorWithMaskEmbeddableElement), Infragistics.Win.EditorWithMaskEmbeddableUIElement)

				Me.MaskedEdit.MaskEditor.EnterEditMode(editorWithMaskEmbeddableElement)
			End If

			' Each layout re-fits the element to the inside of the borders, the same rectangle
			' ClipRectChildren returns.
			Me.editorWithMaskEmbeddableElement.Rect = Me.RectInsideBorders
			Me.ChildElements.Add(Me.editorWithMaskEmbeddableElement)

		End Sub
		Protected Overrides ReadOnly Property ClipChildren() As Boolean
			Get
				Return True
			End Get
		End Property
		Protected Overrides ReadOnly Property ClipRectChildren() As System.Drawing.Rectangle
			Get
				Return Me.RectInsideBorders
			End Get
		End Property
		''' <summary>
		''' Exposes the protected clip rectangle to other code in this assembly.
		''' </summary>
		Friend ReadOnly Property InternalClipRectChildren() As System.Drawing.Rectangle
			Get
				Return Me.ClipRectChildren
			End Get
		End Property
		''' <summary>
		''' Returning False reports that no key action was performed at this level.
		''' </summary>
		Protected Overrides Function PerformKeyAction(ByVal actionCode As [Enum], ByVal shift As Boolean, ByVal control As Boolean) As Boolean

			Return False
		End Function
	End Class 'MaskedEditControlUIElement

	''' <summary>
	''' EditorButtonOwnerInfo used for the 
	''' embeddable ui element of the maskedit.
	''' </summary>
	Friend Class MaskedEditEmbeddableEditorOwner
		Inherits Infragistics.Win.UltraWinEditors.EditorButtonControlBase.EditorButtonOwnerInfo

		''' <summary>
		''' The masked edit control.
		''' </summary>
		Private maskedEditControl As UltraMaskedEdit = Nothing

		Friend Sub New(ByVal maskedEditControl As UltraMaskedEdit)
			MyBase.New(maskedEditControl)

			' Throws when no control is given, since the overrides below all dereference it.
			If maskedEditControl Is Nothing Then
				Throw New NullReferenceException(SR.GetString("LE_V2_Exception_40"))
			End If

			Me.maskedEditControl = maskedEditControl
		End Sub

		Friend ReadOnly Property MaskedEdit() As UltraMaskedEdit
			Get
				Return Me.maskedEditControl
			End Get
		End Property

		Public Overrides Function GetDataType(ByVal ownerContext As Object) As System.Type

			Return Me.MaskedEdit.GetDataType()
		End Function

		Public Overrides Sub GetFormatInfo(ByVal ownerContext As Object, ByRef format As String, ByRef provider As System.IFormatProvider)
			' there is no format - only the mask..
			format = Nothing
			provider = Me.MaskedEdit.CultureInfo
		End Sub

		Public Overrides Function GetValue(ByVal ownerContext As Object) As Object

			Return Me.MaskedEdit.GetOriginalValue()
		End Function

		Public Overrides Function IsNullable(ByVal ownerContext As Object) As Boolean
			Return Me.MaskedEdit.Nullable
		End Function

		Public Overrides Function ResolveAppearance(ByVal ownerContext As Object, ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags, ByVal area As EmbeddableEditorArea, ByVal hotTracking As Boolean, ByVal customArea As String) As Boolean

			' Default and Text areas get the control's full resolved appearance, while
			' MaskLiterals and Prompt areas only merge an explicitly set appearance and otherwise
			' leave the passed data untouched. These three cases return True; any other area
			' returns False without changing the data.
			If area = EmbeddableEditorArea.Default OrElse EmbeddableEditorArea.Text = area Then
				Me.MaskedEdit.ResolveAppearance(appearance, requestedProps)
				Return True
			ElseIf EmbeddableEditorArea.MaskLiterals = area Then
				If Me.MaskedEdit.HasMaskLiteralsAppearance Then
					Me.MaskedEdit.MaskLiteralsAppearance.MergeData(appearance, requestedProps)
				End If

				Return True
			ElseIf EmbeddableEditorArea.Prompt = area Then
				If Me.MaskedEdit.HasPromptCharacterAppearance Then
					Me.MaskedEdit.PromptCharacterAppearance.MergeData(appearance, requestedProps)
				End If

				Return True
			End If

			Return False
		End Function

		Public Overrides Function ShouldDrawFocus(ByVal ownerContext As Object) As Boolean

			Return False
		End Function

		Public Overrides Function IsKeyMapped(ByVal keyData As System.Windows.Forms.Keys, ByVal element As EmbeddableUIElementBase) As Boolean
			Return False
		End Function

		Public Overrides Sub OnEnterEditor(ByVal editor As EmbeddableEditorBase)
			' no-op
		End Sub

		Public Overrides Sub OnLeaveEditor(ByVal editor As EmbeddableEditorBase)
			' no-op
		End Sub

		Public Overrides Function GetImageTransparentColor(ByVal ownerContext As Object) As System.Drawing.Color

			Return Me.MaskedEdit.ImageTransparentColor
		End Function

		Public Overrides Function GetImageList(ByVal ownerContext As Object) As System.Windows.Forms.ImageList

			Return Me.maskedEditControl.ImageList
		End Function

		Public Overrides Function GetMaskInfo(ByVal ownerContext As Object, ByRef mask As String, ByRef dataMode As MaskMode, ByRef displayMode As MaskMode, ByRef clipMode As MaskMode) As Boolean
			mask = Me.MaskedEdit.ResolvedInputMask
			dataMode = Me.MaskedEdit.DataMode
			displayMode = Me.MaskedEdit.DisplayMode

			' don't allow the embeddable element to show the data mode when in
			' design mode
			' 
			If displayMode <> MaskMode.IncludeBoth AndAlso Me.DesignMode Then
				displayMode = MaskMode.IncludeBoth
			End If

			clipMode = Me.MaskedEdit.ClipMode
			Return True
		End Function

		Public Overrides Function GetNullText(ByVal ownerContext As Object, ByRef nullText As String) As Boolean
			' Null text is supplied only when the control's NullText would be serialized;
			' otherwise the result is an empty string and False.
			If Me.MaskedEdit.ShouldSerializeNullText() Then
				nullText = Me.MaskedEdit.NullText
				Return True
			End If

			nullText = String.Empty
			Return False
		End Function

		Public Overrides Function GetPadChar(ByVal ownerContext As Object, ByRef padChar As Char) As Boolean
			padChar = Me.MaskedEdit.PadChar
			Return True
		End Function
		Public Overrides Function GetPromptChar(ByVal ownerContext As Object, ByRef promptChar As Char) As Boolean
			promptChar = Me.MaskedEdit.PromptChar
			Return True
		End Function

		Public Overrides Function IsReadOnly(ByVal ownerContext As Object) As Boolean
			Return Me.MaskedEdit.ReadOnly
		End Function

		Public Overrides Function GetDisplayStyle(ByVal ownerContext As Object) As Infragistics.Win.EmbeddableElementDisplayStyle
			Return Me.MaskedEdit.DisplayStyle
		End Function

		Public Overrides Function GetBorderStyle(ByVal ownerContext As Object, ByRef borderStyle As Infragistics.Win.UIElementBorderStyle) As Boolean
			borderStyle = Me.MaskedEdit.BorderStyleResolved
			Return True
		End Function

		Public Overrides Function IsHotTrackingEnabled(ByVal ownerContext As Object) As Boolean

			Return True
		End Function

		Public Overrides Function DrawAsActive(ByVal ownerContext As Object) As Infragistics.Win.DefaultableBoolean
			' Only the owning control can be drawn active: any other context gets False, design
			' mode always gets True, an unfocused control gets Default and a focused one gets
			' True.
			If ownerContext IsNot Me.MaskedEdit Then
				Return DefaultableBoolean.False
			End If

			If Me.DesignMode Then
				Return DefaultableBoolean.True
			End If

			If Not Me.MaskedEdit.Focused Then
				Return DefaultableBoolean.Default
			End If

			Return DefaultableBoolean.True
		End Function

		Public Overrides Function GetButtonStyle(ByVal ownerContext As Object, ByRef buttonStyle As UIElementButtonStyle) As Boolean

			buttonStyle = Me.MaskedEdit.SpinButtonStyle
			Return True
		End Function

		Public Overrides Function GetMinValue(ByVal ownerContext As Object) As Object
			Return Me.MaskedEdit.MinValue
		End Function

		Public Overrides Function GetMaxValue(ByVal ownerContext As Object) As Object
			Return Me.MaskedEdit.MaxValue
		End Function

	End Class
End Namespace
