' Adds caption text, an image or an image list entry, and image alignment to the base button. Each
' change goes through OnPropertiesChanged so that the SimpleButtonViewInfo recomputes the layout.
' A mnemonic key in the text clicks the button through PerformClick, which still validates the
' focused container first.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.ViewInfo

Namespace DevExpress.XtraEditors
	#Region "SimpleButton"
	<ToolboxItem(True)> Public Class SimpleButton
		Inherits BaseButton

        Public Sub New()
            MyBase.New()
        End Sub
		<Category("Appearance"), DefaultValue(HorzAlignment.Near), Description("Gets or sets the alignment of the image displayed within the button.")> Public Overridable Property GlyphAlignment() As HorzAlignment
			Get
				Return fGlyphAlignment
			End Get
			Set(ByVal value As HorzAlignment)
				If GlyphAlignment = value Then
					Return
				End If
				fGlyphAlignment = value
				OnPropertiesChanged()
			End Set
		End Property

		Protected Overrides Function CreateViewInfo() As BaseStyleControlViewInfo
			Return New SimpleButtonViewInfo(Me)
		End Function

		Private fGlyphAlignment As HorzAlignment = HorzAlignment.Near

		''' <summary>
		''' Overridden so that Text appears in the property browser and is serialized by the
		''' designer.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), Browsable(True), Description("Gets or sets the text string displayed within the button control.")> Public Overrides Property Text() As String
			Get
				Return MyBase.Text
			End Get
			Set(ByVal Value As String)
				MyBase.Text = Value
			End Set
		End Property

		Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
			' A text change raises OnPropertiesChanged, so the caption layout is recomputed.
			MyBase.OnTextChanged(e)
			OnPropertiesChanged()
		End Sub

		#Region "Images"
		<Category("Appearance"), DefaultValue(CType(Nothing, String)), Description("Gets or sets the button's image.")> Public Overridable Property Image() As Image
			Get
				Return img
			End Get
			Set(ByVal Value As Image)
				' Compares by reference, so assigning the same Image object again does nothing.
				If Image Is Value Then
					Return
				End If
				img = Value
				' MakeTransparent changes the assigned Bitmap in place, so the caller's bitmap
				' object is altered too.
				If TypeOf img Is Bitmap Then
					TryCast(img, Bitmap).MakeTransparent()
				End If
				OnPropertiesChanged()
			End Set
		End Property

		Private img As Image = Nothing

		<DefaultValue(CType(Nothing, String)), Category("Appearance"), Description("Gets or sets the image list containing the image displayed on the button.")> Public Overridable Property ImageList() As ImageList
			Get
				Return imgList
			End Get
			Set(ByVal Value As ImageList)
				If ImageList Is Value Then
					Return
				End If
				imgList = Value
				OnPropertiesChanged()
			End Set
		End Property

		<Description("Gets or sets the index of the image displayed on the button."), DefaultValue(-1), Category("Appearance"), Editor("DevExpress.Utils.Design.ImageIndexesEditor, DevExpress.Utils", GetType(System.Drawing.Design.UITypeEditor)), DevExpress.Utils.ImageList("ImageList")> Public Overridable Property ImageIndex() As Integer
			Get
				Return imIndex
			End Get
			Set(ByVal Value As Integer)
				If ImageIndex = Value Then
					Return
				End If
				imIndex = Value
				OnPropertiesChanged()
			End Set
		End Property

		Private imgList As ImageList = Nothing
		Private imIndex As Integer = -1
		#End Region

		Protected Overrides Function ProcessMnemonic(ByVal charCode As Char) As Boolean
			If System.Windows.Forms.Control.IsMnemonic(charCode, Text) AndAlso CanSelect Then
				' The button takes focus only when the UserMouse style is set and its form is the
				' active form or the active form's active MDI child. The click happens either way.
				If GetStyle(ControlStyles.UserMouse) Then
					If Form.ActiveForm Is FindForm() OrElse (Not Form.ActiveForm Is Nothing AndAlso Form.ActiveForm.ActiveMdiChild Is FindForm()) Then
						Focus()
					End If
				End If
				PerformClick()
				' Returning True tells the form that the mnemonic was handled.
				Return True
			End If
			Return False
		End Function

		Protected Overrides Sub OnChangeUICues(ByVal e As System.Windows.Forms.UICuesEventArgs)
			' A change in keyboard cues, such as showing accelerator underlines, relayouts the
			' button before the base handler runs.
			LayoutChanged()
			MyBase.OnChangeUICues(e)
		End Sub
	End Class
	#End Region
End Namespace
