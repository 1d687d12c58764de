#Region "Imports"
Imports System.Drawing
Imports System.Windows.Forms
#End Region

Namespace Infragistics.Win.UltraWinGrid
#Region "UltraGridComboEditor Class"
	''' <summary>
	''' The ComboBox Embeddable editor control. This is an implementation of the Combo control
	''' </summary>
	Public Class UltraGridComboEditor
		Inherits EditorWithCombo
		Implements IEmbeddableTextBoxListener

		Private comboControl As Infragistics.Win.UltraWinGrid.UltraCombo
		''' <summary>
		''' The ReadOnly isExternalEditor may still be assigned here, after chaining, because Visual
		''' Basic allows ReadOnly fields to be set in any constructor of the class. The public
		''' constructors leave it at its True initializer.
		''' </summary>
		Friend Sub New(ByVal combo As UltraCombo, ByVal isExternalEditor As Boolean)
			Me.New(combo, CType(Nothing, EmbeddableEditorOwnerBase))
			Me.isExternalEditor = isExternalEditor
		End Sub
		''' <summary>
		''' Creates an instance of the <see cref="UltraGridComboEditor"/>
		''' </summary>
		Public Sub New()
			Me.New(Nothing, CType(Nothing, EmbeddableEditorOwnerBase))
		End Sub
		''' <summary>
		''' Creates an instance of the <see cref="UltraGridComboEditor"/>
		''' </summary>
		''' <param name="defaultOwner">Used to initialize the <see cref="EmbeddableEditorBase.Owner"/> property</param>
		Public Sub New(ByVal defaultOwner As EmbeddableEditorOwnerBase)
			Me.New(Nothing, defaultOwner)
		End Sub

		''' <summary>
		''' Creates an instance of the <see cref="UltraGridComboEditor"/>
		''' </summary>
		''' <param name="combo">The control.</param>
		Public Sub New(ByVal combo As UltraCombo)
			Me.New(combo, CType(Nothing, EmbeddableEditorOwnerBase))
		End Sub

		''' <summary>
		''' True when no combo was supplied, so this editor owns the combo it creates. It then
		''' parents the combo on entering edit mode, unparents it on exit and disposes it in
		''' OnDispose. A supplied combo is never reparented or disposed here.
		''' </summary>
		Private createdCombo As Boolean = True

		Private ReadOnly isExternalEditor As Boolean = True

		''' <summary>
		''' Creates an instance of the <see cref="UltraGridComboEditor"/>
		''' </summary>
		''' <param name="combo">The control.</param>
		''' <param name="defaultOwner">Used to initialize the <see cref="EmbeddableEditorBase.Owner"/> property</param>
		Public Sub New(ByVal combo As UltraCombo, ByVal defaultOwner As EmbeddableEditorOwnerBase)
			MyBase.New(defaultOwner)

			Me.comboControl = combo
			createdCombo = (Me.comboControl Is Nothing)
		End Sub


		''' <summary>
		''' Gets the control that represents the embedded editor.
		''' </summary>
		''' <value>The combobox.</value>
		Public ReadOnly Property Control() As UltraCombo
			Get
				' The combo is created on first use and tied to this editor. It starts at zero
				' size and is added to the owner's control only in OnAfterEnterEditMode.
				If Nothing Is Me.comboControl Then
					Me.comboControl = New UltraCombo(Me)
					Me.comboControl.Size = System.Drawing.Size.Empty
				End If

				Return Me.comboControl
			End Get
		End Property
		''' <summary>
		''' Returns true if the editor manages a value list
		''' </summary>
		''' <remarks>
		''' <p class="body">Depending upon the type of editor, the editor may or may not have a value list. For those editors that do implement a value list, this property should be set to true</p>
		''' </remarks>
		Public Overrides ReadOnly Property ValueList() As IValueList
			Get
				' Reading ValueList goes through Control, so it creates the combo if needed and
				' never returns Nothing.
				Return Me.Control
			End Get
		End Property
		''' <summary>
		''' Creates a copy of an <see cref="EmbeddableEditorBase"/> object
		''' </summary>
		''' <param name="defaultOwner">The default owner that will be used to initialize the <see cref="EmbeddableEditorBase.Owner"/> property</param>
		''' <returns>A new <see cref="EmbeddableEditorBase"/> object</returns>
		''' <remarks>
		''' <p class="note"><b>Note: </b>The new object returned by this method will share the same control as cloned editor.  In addition it will not be associated with an owner that is passed in.
		''' Only the appropriate properties are copied, the object will need to be attached to an owner to be used.</p>
		''' </remarks>
		Public Overrides Function Clone(ByVal defaultOwner As EmbeddableEditorOwnerBase) As EmbeddableEditorBase
			' The field is passed rather than Control. A clone of an editor that has not built its
			' combo yet gets createdCombo True and later builds its own combo. Otherwise it shares
			' the existing combo and never disposes it.
			Dim newEditor As New UltraGridComboEditor(Me.comboControl, defaultOwner)
			newEditor.InitializeFrom(Me)

			Return newEditor
		End Function

		Protected Overrides ReadOnly Property ResetValueListOnExitEditMode() As Boolean
			Get
				Return Me.isExternalEditor
			End Get
		End Property


		Protected Overrides Sub OnTextBoxMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
			MyBase.OnTextBoxMouseWheel(e)
            ' Wheel coordinates arrive relative to the text box and are mapped into combo client
            ' coordinates. For example, with the text box at combo point (4, 2), text box point
            ' (10, 5) becomes (14, 7).
            Dim pt As Point = Me.MapTextBoxPtToCombo(New Point(e.X, e.Y))
			Dim mouseEvent As New MouseEventArgs(e.Button, e.Clicks, pt.X, pt.Y, e.Delta)
            Me.comboControl.InvokeTextBoxEvent(UltraCombo.TextBoxEvent.MouseWheel, mouseEvent)
		End Sub

		''' <summary>
		''' If either control is missing or disposed, the point is returned unmapped, so the event
		''' is still relayed using text box coordinates.
		''' </summary>
		Private Function MapTextBoxPtToCombo(ByVal textboxPt As Point) As Point

			Dim editTextBox As System.Windows.Forms.Control = Me.TextBox
			Dim combo As System.Windows.Forms.Control = Me.comboControl

			If editTextBox IsNot Nothing AndAlso combo IsNot Nothing AndAlso Not editTextBox.IsDisposed AndAlso Not combo.IsDisposed Then
				Dim screenPt As Point = editTextBox.PointToScreen(textboxPt)
				Return combo.PointToClient(screenPt)
			End If

			Return textboxPt
		End Function

		''' <summary>
		''' The order matters. The disposed check comes first, then the base. Then a self-created
		''' combo is placed in the control that hosts the edited element. Its handle is created
		''' before the data source check runs.
		''' </summary>
		Protected Overrides Sub OnAfterEnterEditMode()
			Me.VerifyNotDisposed()

			MyBase.OnAfterEnterEditMode()

			If Me.createdCombo Then
				Dim parent As System.Windows.Forms.Control = Me.ElementBeingEdited.Owner.GetControl(Me.ElementBeingEdited.OwnerContext)
				parent.Controls.Add(Me.Control)

				If Not (Me.Control.Created) Then
					Me.Control.CreateControl()
				End If

				Me.Control.VerifyDataSourceAttached()
			End If
		End Sub

		''' <summary>
		''' The base runs first. Only a combo this editor created is detached. A supplied combo
		''' keeps its parent.
		''' </summary>
		Protected Overrides Sub OnAfterExitEditMode()
			MyBase.OnAfterExitEditMode()
			If Me.createdCombo Then
				Me.Control.Parent = Nothing
			End If
		End Sub


		''' <summary>
		''' Only a self-created combo is disposed, and only if it is not already disposing or
		''' disposed. Clearing the field means a later Control read would build a fresh combo.
		''' </summary>
		Protected Overrides Sub OnDispose()
			If Me.createdCombo AndAlso Nothing IsNot Me.comboControl AndAlso Not (Me.comboControl.Disposing) AndAlso Not (Me.comboControl.IsDisposed) Then
				'dispose the control if it was implicitly created.
				Me.comboControl.Dispose()
				Me.comboControl = Nothing
			End If

			MyBase.OnDispose()
		End Sub


		''' <summary>
		''' These listener callbacks relay text box events to the combo, so the combo raises them as
		''' its own.
		''' </summary>
		Private Sub OnClick() Implements IEmbeddableTextBoxListener.OnClick
			Me.comboControl.InvokeTextBoxEvent(UltraCombo.TextBoxEvent.Click, System.EventArgs.Empty)
		End Sub

		Private Sub OnDoubleClick() Implements IEmbeddableTextBoxListener.OnDoubleClick
			Me.comboControl.InvokeTextBoxEvent(UltraCombo.TextBoxEvent.DoubleClick, System.EventArgs.Empty)
		End Sub

		Private Sub OnMouseHover() Implements IEmbeddableTextBoxListener.OnMouseHover
			Me.comboControl.InvokeTextBoxEvent(UltraCombo.TextBoxEvent.MouseHover, System.EventArgs.Empty)
		End Sub

		''' <summary>
		''' Mouse coordinates are mapped the same way as in OnTextBoxMouseWheel.
		''' </summary>
		Private Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs) Implements IEmbeddableTextBoxListener.OnMouseMove
            Dim pt As Point = Me.MapTextBoxPtToCombo(New Point(e.X, e.Y))
			Dim mouseEvent As New MouseEventArgs(e.Button, e.Clicks, pt.X, pt.Y, e.Delta)
			Me.comboControl.InvokeTextBoxEvent(UltraCombo.TextBoxEvent.MouseMove, mouseEvent)
		End Sub

		Private Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs) Implements IEmbeddableTextBoxListener.OnMouseDown
            Dim pt As Point = Me.MapTextBoxPtToCombo(New Point(e.X, e.Y))
			Dim mouseEvent As New MouseEventArgs(e.Button, e.Clicks, pt.X, pt.Y, e.Delta)
			Me.comboControl.InvokeTextBoxEvent(UltraCombo.TextBoxEvent.MouseDown, mouseEvent)
		End Sub

		Private Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs) Implements IEmbeddableTextBoxListener.OnMouseUp
            Dim pt As Point = Me.MapTextBoxPtToCombo(New Point(e.X, e.Y))
			Dim mouseEvent As New MouseEventArgs(e.Button, e.Clicks, pt.X, pt.Y, e.Delta)
			Me.comboControl.InvokeTextBoxEvent(UltraCombo.TextBoxEvent.MouseUp, mouseEvent)
		End Sub

		''' <summary>
		''' Between editor and owner the value is passed through unchanged and always reported as
		''' valid. Only other directions get the base conversion.
		''' </summary>
		Protected Overrides Function GetAutoConvertedDestinationValue(ByVal direction As ConversionDirection, ByVal sourceVal As Object, ByVal destinationType As Type, ByRef isValidConversion As Boolean, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object) As Object
			If direction = ConversionDirection.EditorToOwner OrElse direction = ConversionDirection.OwnerToEditor Then
				isValidConversion = True
				Return sourceVal
			Else
				Return MyBase.GetAutoConvertedDestinationValue(direction, sourceVal, destinationType, isValidConversion, owner, ownerContext)
			End If
		End Function

		''' <summary>
		''' Order of checks when going from editor to owner. First, a null value is accepted
		''' outright if the owner is nullable. In DropDownList style the value must have text in the
		''' list. With EnsureValueIsInList, the displayed text must map to a list value. Surviving
		''' values still get the base checks.
		''' </summary>
		Protected Overrides Function IsDestinationValueValid(ByVal direction As ConversionDirection, ByVal destinationVal As Object, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object, ByRef message As String) As Boolean
			message = String.Empty

			If direction = ConversionDirection.EditorToOwner Then


				' if the owner of this editor is allowed to have a null value.
				' then if the value of the editor turns out to be null, we
				' should not perform any additional verification
				'
				If destinationVal Is Nothing AndAlso owner.IsNullable(ownerContext) Then
					Return True
				End If

				If Me.ValueList Is Nothing Then
					Return MyBase.IsDestinationValueValid(direction, destinationVal, owner, ownerContext, message)
				Else
					Dim index As Integer = Me.ValueList.SelectedItemIndex

					If owner.MustSelectFromList(ownerContext) Then
						Dim val As String = Me.ValueList.GetText(destinationVal, index)

						If val Is Nothing Then
							Return False
						End If
					ElseIf owner.EnsureValueIsInList(ownerContext) Then
						' check to see if the text is a member of the value list
						Dim val As Object = Me.ValueList.GetValue(GetDisplayValue(), index)

						If val Is Nothing Then
							Return False
						End If
					End If

					Return MyBase.IsDestinationValueValid(direction, destinationVal, owner, ownerContext, message)
				End If
			Else
				Return MyBase.IsDestinationValueValid(direction, destinationVal, owner, ownerContext, message)
			End If
		End Function

	End Class
#End Region
End Namespace
