#Region "Imports"
Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win
#End Region

#Region "UltraGridComboEditorOwner Class"
Namespace Infragistics.Win.UltraWinGrid
	''' <summary>
	''' The instance of the <see cref="EmbeddableEditorOwnerBase"/> object that is used by the <see cref="UltraGridComboEditor"/> to provide information
	''' to the attached editor
	''' </summary>
	Public Class UltraGridComboEditorOwner
		Inherits EmbeddableEditorOwnerBase

		Private control As UltraCombo
		''' <summary>
		''' Single slot shared by every ownerContext, so this owner holds one editor context at a
		''' time.
		''' </summary>
		Private editorContext As Object = Nothing

		''' <summary>
		''' Creates an instance of the <see cref="UltraGridComboEditorOwner"/>
		''' </summary>
		''' <param name="control">The <see cref="UltraCombo"/></param>
		Public Sub New(ByVal control As UltraCombo)
			Me.control = control
		End Sub

		''' <summary>
		''' Returns the Control that the editor will render itself in and whose visual style will drawn
		''' </summary>
		''' <param name="ownerContext">Context information supplied by the MainElement or SubItemEmbeddable element</param>
		''' <returns>The associated control</returns>
		Public Overrides Function GetControl(ByVal ownerContext As Object) As Control
			' The same combo is returned for every ownerContext.
			Return control
		End Function

		''' <summary>
		''' Returns the <see cref="Type"/> of the data that is represented
		''' </summary>
		''' <param name="ownerContext">Context information supplied by the Main element or SubItemEmbeddable element</param>
		''' <returns>The data type of the <see cref="Type"/></returns>
		''' <remarks>
		''' <p class="note"><b>Note:</b> The type of the editor is what the value of the editor is converted to when asked by the editor.</p>
		''' </remarks>
		Public Overrides Function GetDataType(ByVal ownerContext As Object) As System.Type
			' Object means no type conversion is requested. This matches the editor passing values
			' through unchanged.
			Return GetType(Object)
		End Function

		''' <summary>
		''' Returns the padding for the implementing object
		''' </summary>
		''' <param name="ownerContext">Context information supplied by the MainElement or SubItemEmbeddable element</param>
		''' <param name="size">[out] An <see cref="Size"/> object.</param>
		''' <returns>Boolean value (true), if the control implements this property. False otherwise. </returns>
		''' <remarks>
		''' <p class="body">An embeddable editor will call this method if it needs to determine any padding to take into account as part of computing the dimensions of the editor</p>
		''' </remarks>
		Public Overrides Function GetPadding(ByVal ownerContext As Object, ByRef size As System.Drawing.Size) As Boolean
			size = Me.control.Padding
			Return True
		End Function

		''' <summary>
		''' Returns the value of the implementing object
		''' </summary>
		''' <param name="ownerContext">Context information supplied by the MainElement or SubItemEmbeddable element</param>
		''' <remarks>
		''' <p class="note"><b>Note:</b> The owner of the editor should return the value of the data member or property of the control. This is the value that the editor will begin with when the user enters edit mode, and will be passed along to the owner when the editor returns a new value.</p>
		''' </remarks>
		Public Overrides Function GetValue(ByVal ownerContext As Object) As Object
			' Only for the combo's own context, a missing Value falls back to BaseText. Any other
			' context gets Value, even when it is Nothing.
			If ownerContext Is Me.control AndAlso Me.control.Value Is Nothing Then
				Return Me.control.BaseText
			End If
			Return Me.control.Value
		End Function

		''' <summary>
		''' Returns a value that determines whether the implementing object is enabled
		''' </summary>
		''' <param name="ownerContext">Context information supplied by the MainElement or SubItemEmbeddable element</param>
		''' <remarks>
		''' <p class="body">Should return true if the control is enabled.</p>
		''' </remarks>
		Public Overrides Function [IsEnabled](ByVal ownerContext As Object) As Boolean
			Return Me.control.Enabled
		End Function

		''' <summary>
		''' Returns the BorderStyle to be used by the  implementing object
		''' </summary>
		''' <param name="ownerContext">Context information supplied by the MainElement or SubItemEmbeddable element</param>
		''' <param name="borderStyle">The <see cref="UIElementBorderStyle"/> to be returned</param>
		''' <returns>This method should return false if this property is not overridden, otherwise a <see cref="Boolean"/>(true) value should be returned</returns>
		Public Overrides Function GetBorderStyle(ByVal ownerContext As Object, ByRef borderStyle As UIElementBorderStyle) As Boolean
			borderStyle = Me.control.BorderStyleResolved
			Return True
		End Function
		Public Overrides Function GetDisplayStyle(ByVal ownerContext As Object) As EmbeddableElementDisplayStyle

			Return Me.control.DisplayStyle
		End Function

		''' <summary>
		''' Returns a Boolean, defined by the control, which is used to determine whether changes can be made by the user to the implementing object.
		''' </summary>
		''' <param name="ownerContext">Context information supplied by the MainElement or SubItemEmbeddable element</param>
		''' <remarks>
		''' <p class="body">The <b>IsReadOnly</b> method should return true is if the control is read only.</p>
		''' </remarks>
		Public Overrides Function IsReadOnly(ByVal ownerContext As Object) As Boolean
			Return Me.control.ReadOnly
		End Function

		''' <summary>
		''' Returns the ImageList (if any) containing images to be used by this class.
		''' </summary>
		''' <remarks>
		''' <p class="body">This property should return "Nothing" if the control does not support the use of images.</p>
		''' The <see cref="EmbeddableEditorOwnerBase"/> object can return the ImageList that the editor can access via this property.</remarks>
		''' <param name="ownerContext">Context information supplied by the MainElement or SubItemEmbeddable</param>
		''' <returns>An <see cref="ImageList"/> used to draw images.</returns>
		Public Overrides Function GetImageList(ByVal ownerContext As Object) As System.Windows.Forms.ImageList
			Return Me.control.ImageList
		End Function

		Public Overrides Function GetContextMenu(ByVal ownerContext As Object) As System.Windows.Forms.ContextMenu
			Return Me.control.ContextMenu
		End Function

		''' <summary>
		''' Returns a value indicating whether the element should draw focus style because the control has the focus.
		''' </summary>
		''' <param name="ownerContext">Context information supplied by the MainElement or SubItemEmbeddable element</param>
		''' <returns>A Boolean (true) value if implementing object has input focus; otherwise false.</returns>
		Public Overrides Function ShouldDrawFocus(ByVal ownerContext As Object) As Boolean
			' Focus is drawn only in DropDownList style, while closed and focused. These are the
			' same conditions under which ResolveAppearance highlights SelectedText.
			Return (Me.control.DropDownStyle = UltraComboStyle.DropDownList) AndAlso Not (Me.control.IsDroppedDown) AndAlso Me.control.Focused
		End Function

	  Public Overrides Function MustSelectFromList(ByVal ownerContext As Object) As Boolean
        ' True only for DropDownList. The editor's validation then accepts only values that have
        ' text in the list.
        Return (Me.control.DropDownStyle = UltraComboStyle.DropDownList)
      End Function

		''' <summary>
		''' Returns the <see cref="DefaultableBoolean"/> value that indicates whether an embeddable editor within control should be drawn with active style.
		''' </summary>
		''' <param name="ownerContext">Context information supplied by the MainElement or SubItemEmbeddable element</param>
		Public Overrides Function DrawAsActive(ByVal ownerContext As Object) As DefaultableBoolean
			' if we are in designmode, draw active
			'
			' if the control's display style is not the default, then make sure 
			' that its parent form is active before drawing active, otherwise 
			' leave the active state to the default
			'
			If Me.DesignMode Then
				Return DefaultableBoolean.True
			ElseIf Me.control.DisplayStyle <> EmbeddableElementDisplayStyle.Default AndAlso Not Utilities.IsControlOnActiveForm(Me.control) Then
				Return DefaultableBoolean.False
			Else
				Return DefaultableBoolean.Default
			End If
		End Function


		Public Overrides ReadOnly Property DesignMode() As Boolean
			Get
				Return Me.control.DesignMode
			End Get
		End Property

		Public Overrides Function GetEditorContext(ByVal ownerContext As Object) As System.Object
			Return Me.editorContext
		End Function

		Public Overrides Sub SetEditorContext(ByVal ownerContext As Object, ByVal editorContext As Object)
			Me.editorContext = editorContext
		End Sub

		Public Overrides Function GetValueList(ByVal ownerContext As Object) As Infragistics.Win.IValueList
			Return Me.control
		End Function

		Public Overrides Function GetAutoEdit(ByVal ownerContext As Object) As Boolean
			Return Me.control.AutoEdit
		End Function

		Public Overrides Function IsKeyMapped(ByVal keyData As System.Windows.Forms.Keys, ByVal element As Infragistics.Win.EmbeddableUIElementBase) As Boolean
			' The element is ignored; whether a key is mapped depends only on the combo.
			Return Me.control.InternalIsInputKey(keyData)
		End Function

		''' <summary>
		''' Returns the editor with which to be used by the implementing object
		''' </summary>
		''' <param name="ownerContext">Context information supplied by the element</param>
		''' <remarks>
		''' <p class="body">This method should return the appropriate <see cref="EmbeddableEditorBase"/> type to be used for the specific element instance </p>
		''' Your implementation of this method should a return the embeddable editor used to render the specific sub-object identified by the mainContext parameter or should return null if the owner does not want the default functionality and drawing to take place. If you return <b>null</b> from this method the mainElement will not render itself and only the owners element.
		''' </remarks>
		Public Overrides Function GetEditor(ByVal ownerContext As Object) As Infragistics.Win.EmbeddableEditorBase
			Return Me.control.InternalEditor
		End Function

		''' <summary>
		''' Returns the size of the images used by this class.
		''' </summary>
		''' <param name="ownerContext">Context information supplied by the MainElement or SubItemEmbeddable</param>
		''' <param name="sizeOfImages">[out] The <see cref="Size"/> to be set.</param>
		''' <remarks>
		''' <p class="note"><b>Note:</b> If a <see cref="Size"/> with width and height value of zero is returned, then element, which utilizes the image property, does not render the image. In case of a column, the Appearance.Image determines the value of the cell image.</p>
		''' </remarks>
		Public Overrides Function GetSizeOfImages(ByVal ownerContext As Object, ByRef sizeOfImages As System.Drawing.Size) As Boolean
			sizeOfImages = Me.control.DisplayLayout.SizeOfImages
			' False when the size is 0x0. A size such as (0, 16) still returns True.
			Return (sizeOfImages.Width <> 0) OrElse (sizeOfImages.Height <> 0)
		End Function


		''' <summary>
		''' Resolves the appearance based on the provided properties an area and the value of HotTracking
		''' </summary>
		''' <param name="ownerContext">Context information supplied by the element.</param>
		''' <param name="appearance">The appearance to be returned.</param>
		''' <param name="requestedProps">The appearance properties to be resolved.</param>
		''' <param name="area">The <see cref="EmbeddableEditorArea"/>.</param>
		''' <param name="hotTracking">Specifies whether the editor is being hot tracked</param>
		''' <param name="customArea">The name of the custom area. This parameter has no effect unless the area parameter is Custom.</param>
		Public Overrides Function ResolveAppearance(ByVal ownerContext As Object, ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags, ByVal area As EmbeddableEditorArea, ByVal hotTracking As Boolean, ByVal customArea As String) As Boolean
			' Default and Text areas resolve entirely from the combo and return True, so the base
			' never sees them.
			If area = EmbeddableEditorArea.Default OrElse area = EmbeddableEditorArea.Text Then
				Me.control.ResolveAppearance(appearance, requestedProps)
				Return True
			ElseIf area = EmbeddableEditorArea.Button Then
				' The button appearance is merged only when one exists. True is returned
				' regardless, so the base never resolves the button area.
				If Me.control.HasButtonAppearance Then
					Me.control.ButtonAppearance.MergeData(appearance, requestedProps)
				End If
				Return True
			Else
				' Custom areas other than SelectedText skip straight to the base resolution below.
				If area = EmbeddableEditorArea.Custom AndAlso customArea.Equals("SelectedText") Then

					Dim resolved As Boolean = False

					If Me.control.HasAppearance Then
						Me.control.Appearance.MergeData(appearance, requestedProps)
						resolved = True
					End If

					' if the combo is in in dropdownlist mode, then we need to paint
					' the selected text with a highlighted color
					If Not (Me.control.Focused) OrElse Not (MustSelectFromList(ownerContext)) OrElse Me.control.IsDroppedDown Then
						' return false so that no custom drawing is performed
						Return False
					End If

					If Me.control.Focused AndAlso (Me.control.DropDownStyle = UltraComboStyle.DropDownList) AndAlso Not (Me.control.IsDroppedDown) Then
						appearance.BackColor = SystemColors.Highlight
						' Clearing each flag marks that property as resolved, so later merges do
						' not overwrite the highlight colors.
						requestedProps = requestedProps And Not AppearancePropFlags.BackColor

						appearance.ForeColor = SystemColors.HighlightText
						requestedProps = requestedProps And Not AppearancePropFlags.ForeColor

						resolved = True
					End If

					If resolved Then
						Return True
					End If
				End If

				Return MyBase.ResolveAppearance(ownerContext, appearance, requestedProps, area, hotTracking, customArea)
			End If
		End Function


		Public Overrides Function GetEditorElement(ByVal ownerContext As Object) As Infragistics.Win.EmbeddableUIElementBase
			' Returns the first embeddable descendant of the main element, or Nothing if the main
			' element does not exist yet.
			Dim element As UIElement = DirectCast(Me.control, IUltraControlElement).MainUIElement
			If element Is Nothing Then
				Return Nothing
			End If
			Return TryCast(element.GetDescendant(GetType(EmbeddableUIElementBase)), EmbeddableUIElementBase)
		End Function

		Public Overrides Sub OnEditorMouseDown(ByVal embeddableElem As EmbeddableUIElementBase, ByVal e As EmbeddableMouseDownEventArgs)
			' Clicks are swallowed by default. They pass through only when they land inside an
			' enabled combo that holds focus after the attempt below.
			Dim eatMessage As Boolean = True
			Dim combo As UltraCombo = Me.control
			If combo IsNot Nothing AndAlso combo.Enabled AndAlso Nothing IsNot embeddableElem AndAlso embeddableElem.HasAncestor(combo.UIElement) Then
				' if the combo doesn't have the focus, then set the focus and
				' prevent the embedded embeddableElem from being interacted with
				' when the control gets the focus, it will enter it's edit mode
				'
				If (Not (combo.ContainsFocus)) Then
					Try
						' During localization, some users have
						' to give UI permissions in order to
						' set the focus internally because of the
						' sandbox security. If we have the correct
						' permission, grant it all the way through here
						'
						Dim uiPermission As System.Security.Permissions.UIPermission = Nothing
						' The UI permission is asserted only when HasSamePublicKey reports a match
						' for the combo's type. It is reverted right after Focus.
						If Infragistics.Shared.DisposableObject.HasSamePublicKey(combo.GetType()) Then
							uiPermission = New System.Security.Permissions.UIPermission(System.Security.Permissions.UIPermissionWindow.AllWindows)
							uiPermission.Assert()
						End If

						combo.Focus()

						If uiPermission IsNot Nothing Then
							System.Security.CodeAccessPermission.RevertAssert()
						End If
					Catch
					End Try
				End If

				eatMessage = Not (combo.Enabled) OrElse Not (combo.ContainsFocus)
			End If

			e.EatMessage = eatMessage
		End Sub

		Public Overrides Function EnterEditModeOnClick(ByVal ownerContext As Object) As Boolean
			' A click enters edit mode only once focus is inside the combo. OnEditorMouseDown sets
			' that focus first and swallows the initial click.
			Return Me.control.ContainsFocus
		End Function

		Public Overrides Sub AccessibilityNotifyClients(ByVal ownerContext As Object, ByVal eventId As System.Windows.Forms.AccessibleEvents)
			Dim objID As Integer = AccessibleObjectId.Control

			' Selection and value changes are reported against the text box object. All other
			' events are reported against the control.
			Select Case eventId
				Case AccessibleEvents.Selection, AccessibleEvents.ValueChange
					objID = AccessibleObjectId.Textbox
			End Select

			Me.control.AccessibilityNotifyClientsInternal(eventId, objID)
		End Sub

		Public Overrides Function GetCharacterCasing(ByVal ownerContext As Object) As CharacterCasing
			' Falls back to the base casing when no combo is attached.
			If Me.control Is Nothing Then
				Return MyBase.GetCharacterCasing(ownerContext)
			Else
				Return Me.control.CharacterCasing
			End If
		End Function

		Public Overrides Function GetMaxLength(ByVal ownerContext As Object, ByRef maxLength As Integer) As Boolean
			maxLength = Me.control.MaxLength
			Return True
		End Function

	End Class
End Namespace
#End Region
