' EditorButton holds the settings of one button on an editor, such as its kind, caption, image,
' shortcut, width, side, tooltip and display style, and raises Changed whenever one of them really
' changes. Every constructor ends in the parameterless one, which calls Reset to apply defaults
' and to subscribe to the style's own Changed event, so edits to Style also surface as Changed.
' Property setters compare first and return early, so assigning an equal value raises nothing. The
' ShouldSerialize functions let the designer skip values still at their defaults, and Assign
' copies another button's settings into this one.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.Utils.Design

Namespace DevExpress.XtraEditors.Controls
	<TypeConverter("DevExpress.Utils.Design.UniversalTypeConverter, DevExpress.Utils")> _
	Public Class EditorButton
		Implements ICaptionSupport

#Region "Fields"
		Private _tag As Object = Nothing
		''' <summary>
		''' Stays -1 when no image index is set; the ImageIndex setter turns any negative value into
		''' -1.
		''' </summary>
		Private fImageIndex As Integer = -1
		Private _imageList As ImageList = Nothing
		Private _defaultButton As Boolean = False
		''' <summary>
		''' Created once per instance and never replaced; Reset and Assign change its values in
		''' place, so the subscription made in Reset stays valid.
		''' </summary>
		Private fStyle As New ViewStyle("EditorButtonStyle")
		Private fCaption As String
		Private _image As Image
		Private _shortcut As KeyShortcut
		''' <summary>
		''' These fields get their starting values from Reset, which every constructor runs.
		''' </summary>
		Private fEnabled As Boolean
		Private _isLeft As Boolean
		Private _visible As Boolean
		Private _width As Integer
		Private _kind As ButtonPredefines
		Private fGlyphAlignment As HorzAlignment
		Private _toolTip As String = ""
#End Region

#Region "Ctors & Dtor"
		Public Sub New()
			MyBase.New()
			Reset()
		End Sub

		''' <summary>
		''' Sets the fields directly rather than through the properties, so no extra Changed is
		''' raised beyond the one from Reset.
		''' </summary>
		Public Sub New(ByVal kind As ButtonPredefines, ByVal toolTip As String)
			Me.New()
			_kind = kind
			_toolTip = toolTip
		End Sub

		''' <summary>
		''' Goes through New(kind), then stores the tag.
		''' </summary>
		Public Sub New(ByVal tag As Object, ByVal kind As ButtonPredefines)
			Me.New(kind)
			_tag = tag
		End Sub

		''' <summary>
		''' Creates a new instance of the EditorButton class based on the 
		'''  specified predefined button type.
		''' </summary>
		''' <param name="kind">A enumerator value that identifies predefined buttontype.</param>
		Public Sub New(ByVal kind As ButtonPredefines)
			Me.New()
			_kind = kind
		End Sub

		''' <summary>
		''' The shorter overloads fill the missing arguments with KeyShortcut.Empty, Nothing style,
		''' an empty tooltip and a Nothing tag, then call the full overload.
		''' </summary>
		Public Sub New(ByVal kind As ButtonPredefines, ByVal caption As String, ByVal width As Integer, ByVal enabled As Boolean, ByVal visible As Boolean, ByVal isLeft As Boolean, ByVal glyphAlignment As HorzAlignment, ByVal image As Image)
			Me.New(kind, caption, width, enabled, visible, isLeft, glyphAlignment, image, KeyShortcut.Empty, Nothing)
		End Sub

		Public Sub New(ByVal kind As ButtonPredefines, ByVal caption As String, ByVal width As Integer, ByVal enabled As Boolean, ByVal visible As Boolean, ByVal isLeft As Boolean, ByVal glyphAlignment As HorzAlignment, ByVal image As Image, ByVal shortcut As KeyShortcut)
			Me.New(kind, caption, width, enabled, visible, isLeft, glyphAlignment, image, shortcut, Nothing)
		End Sub

		Public Sub New(ByVal kind As ButtonPredefines, ByVal caption As String, ByVal width As Integer, ByVal enabled As Boolean, ByVal visible As Boolean, ByVal isLeft As Boolean, ByVal glyphAlignment As HorzAlignment, ByVal image As Image, ByVal style As ViewStyle)
			Me.New(kind, caption, width, enabled, visible, isLeft, glyphAlignment, image, KeyShortcut.Empty, style)
		End Sub

		Public Sub New(ByVal kind As ButtonPredefines, ByVal caption As String, ByVal width As Integer, ByVal enabled As Boolean, ByVal visible As Boolean, ByVal isLeft As Boolean, ByVal glyphAlignment As HorzAlignment, ByVal image As Image, ByVal shortcut As KeyShortcut, ByVal style As ViewStyle)
			Me.New(kind, caption, width, enabled, visible, isLeft, glyphAlignment, image, shortcut, style, "")
		End Sub

		Public Sub New(ByVal kind As ButtonPredefines, ByVal caption As String, ByVal width As Integer, ByVal enabled As Boolean, ByVal visible As Boolean, ByVal isLeft As Boolean, ByVal glyphAlignment As HorzAlignment, ByVal image As Image, ByVal shortcut As KeyShortcut, ByVal style As ViewStyle, ByVal toolTip As String)
			Me.New(kind, caption, width, enabled, visible, isLeft, glyphAlignment, image, shortcut, style, toolTip, Nothing)
		End Sub

		''' <summary>
		''' Applies Reset defaults first, then overwrites the fields directly, so the only Changed
		''' raised during construction comes from Reset.
		''' </summary>
		Public Sub New(ByVal kind As ButtonPredefines, ByVal caption As String, ByVal width As Integer, ByVal enabled As Boolean, ByVal visible As Boolean, ByVal isLeft As Boolean, ByVal glyphAlignment As HorzAlignment, ByVal image As Image, ByVal shortcut As KeyShortcut, ByVal style As ViewStyle, ByVal toolTip As String, ByVal tag As Object)
			Me.New()
			' A shortcut equal to Nothing leaves the KeyShortcut.Empty set by Reset.
			If shortcut <> Nothing Then
				_shortcut = shortcut
			End If
			_tag = tag
			_toolTip = toolTip
			_visible = visible
			_kind = kind
			fCaption = caption
			_width = width
			fEnabled = enabled
			_isLeft = isLeft
			fGlyphAlignment = glyphAlignment
			' Without a style the InitStyle colors stay; otherwise the values are copied into the
			' existing style object so its Changed subscription is kept.
			If style IsNot Nothing Then
				fStyle.Assign(style)
			End If
			_image = image
		End Sub
#End Region

#Region "ICaptionSupport Members"
		''' <summary>
		''' Falls back to the kind's name when the caption is empty, e.g. an empty caption with Kind
		''' Ellipsis yields "Ellipsis".
		''' </summary>
		Private ReadOnly Property ICaptionSupport_Caption() As String Implements ICaptionSupport.Caption
			Get
				If Not String.IsNullOrEmpty(Caption) Then
					Return Caption
				End If
				Return Kind.ToString()
			End Get
		End Property
#End Region

#Region "copy & clear"
		''' <summary>
		''' Writes the backing fields directly instead of using the setters, so this method raises
		''' no Changed for them itself.
		''' </summary>
		Public Overridable Sub Assign(ByVal source As EditorButton)
			_toolTip = source.ToolTip
			fImageIndex = source.ImageIndex
			_imageList = source.ImageList
			fCaption = source.Caption
			fEnabled = source.Enabled
			fGlyphAlignment = source.GlyphAlignment
			_image = source.Image
			_isLeft = source.IsLeft
			_kind = source.Kind
			_visible = source.Visible
			_width = source.Width
			_tag = source.Tag
			' Builds a new KeyShortcut from the source key, so the two buttons do not hold the
			' same shortcut object.
			_shortcut = New KeyShortcut(source.Shortcut.Key)
			_defaultButton = source._defaultButton
			' Copies the source style's values into this button's own style object rather than
			' sharing it.
			Style.Assign(source.Style)
		End Sub 'Assign

		''' <summary>
		''' Restores every setting except Tag and the default-button flag, and ends with a single
		''' Changed.
		''' </summary>
		Public Overridable Sub Reset()
			_toolTip = ""
			fImageIndex = -1
			_imageList = Nothing
			fCaption = ""
			_image = Nothing
			_visible = True
			fEnabled = True
			_isLeft = False
			_width = -1
			_kind = ButtonPredefines.Ellipsis
			fGlyphAlignment = HorzAlignment.Center
			_shortcut = KeyShortcut.Empty
			' Detaching first keeps the style reset and InitStyle from raising Changed through
			' OnStyle_Changed. Re-adding afterwards leaves exactly one subscription, even when
			' Reset runs more than once.
			RemoveHandler Style.Changed, AddressOf OnStyle_Changed
			fStyle.Reset()
			InitStyle(fStyle)
			AddHandler Style.Changed, AddressOf OnStyle_Changed
			OnChanged()
		End Sub
#End Region

		''' <summary>
		''' Changing this flag raises no Changed, unlike the public properties.
		''' </summary>
		Protected Friend Overridable Property IsDefaultButton() As Boolean
			Get
				Return _defaultButton
			End Get
			Set(ByVal value As Boolean)
				_defaultButton = value
			End Set
		End Property

#Region "Style"
		''' <summary>
		''' Supplies the default colors for both Reset and ShouldSerializeStyle; an override changes
		''' both, so they stay in agreement.
		''' </summary>
		Protected Overridable Sub InitStyle(ByVal style As ViewStyle)
			style.BackColor = SystemColors.Control
			style.ForeColor = SystemColors.ControlText
		End Sub
#End Region

		''' <summary>
		''' Follows the designer's ShouldSerialize naming pattern; -1 is the default, so it is not
		''' written out.
		''' </summary>
		Private Function ShouldSerializeImageIndex() As Boolean
			Return (ImageIndex <> -1)
		End Function

		Protected Friend Overridable Property ImageIndex() As Integer
			Get
				Return fImageIndex
			End Get
			Set(ByVal value As Integer)
				' Setting -5 stores -1; if the index is already -1, the early return skips
				' OnChanged.
				If value < 0 Then
					value = -1
				End If
				If ImageIndex = value Then
					Return
				End If
				fImageIndex = value
				OnChanged()
			End Set
		End Property

		Private Function ShouldSerializeImageList() As Boolean
			Return ImageList IsNot Nothing
		End Function 'ShouldSerializeImageList

		Protected Friend Overridable Property ImageList() As ImageList
			Get
				Return _imageList
			End Get
			Set(ByVal value As ImageList)
				If ImageList Is value Then
					Return
				End If
				_imageList = value
				OnChanged()
			End Set
		End Property

		''' <summary>
		'''  <para>Gets or sets a value that identifies the current button.</para>
		''' </summary>
		<Description("Gets or sets a value that identifies the current button."), Editor("DevExpress.Utils.Editors.UIObjectEditor, DevExpress.Utils", GetType(System.Drawing.Design.UITypeEditor)), DefaultValue(CType(Nothing, String)), TypeConverter(GetType(DevExpress.Utils.Editors.ObjectEditorTypeConverter)), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property Tag() As Object
			Get
				Return _tag
			End Get
			Set(ByVal value As Object)
				_tag = value
			End Set
		End Property

		' shortcut
		Private Function ShouldSerializeShortcut() As Boolean
			' Only a shortcut whose IsExist is true is persisted.
			Return Shortcut.IsExist
		End Function

		<Description("Gets or sets a shortcut used to activate the button's functionality."), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), Editor("DevExpress.XtraEditors.Design.EditorButtonShortcutEditor, DevExpress.XtraEditors.Design", GetType(System.Drawing.Design.UITypeEditor))> _
		Public Property Shortcut() As KeyShortcut
			Get
				Return _shortcut
			End Get
			Set(ByVal value As KeyShortcut)
				' Nothing is mapped to KeyShortcut.Empty. Only the Key is compared, so a different
				' shortcut object with the same key is ignored and the old object is kept.
				If value = Nothing Then
					value = KeyShortcut.Empty
				End If
				If Shortcut.Key = value.Key Then
					Return
				End If
				_shortcut = value
				OnChanged()
			End Set
		End Property

		<DefaultValue(""), Description("Gets or sets the tool tip text content.")> _
		Public Overridable Property ToolTip() As String
			Get
				Return _toolTip
			End Get
			Set(ByVal value As String)
				' VB string equality treats Nothing and "" as equal, so setting Nothing over an
				' empty tooltip returns early.
				If ToolTip = value Then
					Return
				End If
				_toolTip = value
				OnChanged()
			End Set
		End Property

		''' <summary>
		''' Builds a fresh style with the InitStyle defaults and compares field values, so the style
		''' is persisted only when some field differs.
		''' </summary>
		Private Function ShouldSerializeStyle() As Boolean
			Dim defaultStyle As New ViewStyle("EditorButtonStyle")
			InitStyle(defaultStyle)
			Return Not defaultStyle.IsFieldsEqualTo(Style)
		End Function

		<Description("Returns the object defining style settings to use when displaying the button's caption and glyph.")> _
		Public Overridable ReadOnly Property Style() As ViewStyle
			Get
				Return fStyle
			End Get
		End Property

		<Description("Gets or set the Boolean value that determines whether a user can perform actions on the current editor button."), DefaultValue(True)> _
		Public Overridable Property Enabled() As Boolean
			Get
				Return fEnabled
			End Get
			Set(ByVal value As Boolean)
				If Enabled = value Then
					Return
				End If
				fEnabled = value
				OnChanged()
			End Set
		End Property

		<Description("Gets or sets the visibility status of the current button."), DefaultValue(True)> _
		Public Overridable Property Visible() As Boolean
			Get
				Return _visible
			End Get
			Set(ByVal value As Boolean)
				If Visible = value Then
					Return
				End If
				_visible = value
				OnChanged()
			End Set
		End Property

		<Description("Gets or sets the location of the button within the current ButtonEdit control."), DefaultValue(False)> _
		Public Overridable Property IsLeft() As Boolean
			Get
				Return _isLeft
			End Get
			Set(ByVal value As Boolean)
				If IsLeft = value Then
					Return
				End If
				_isLeft = value
				OnChanged()
			End Set
		End Property

		<DefaultValue(-1), Description("Gets or sets the button's width.")> _
		Public Overridable Property Width() As Integer
			Get
				Return _width
			End Get
			Set(ByVal value As Integer)
				' No range check is made; any integer, including the default -1, is stored as
				' given.
				If Width = value Then
					Return
				End If
				_width = value
				OnChanged()
			End Set
		End Property

		<DefaultValue(ButtonPredefines.Ellipsis), Description("Gets or sets the type of image to display within the button.")> _
		Public Overridable Property Kind() As ButtonPredefines
			Get
				Return _kind
			End Get
			Set(ByVal value As ButtonPredefines)
				If Kind = value Then
					Return
				End If
				_kind = value
				OnChanged()
			End Set
		End Property

		<DefaultValue(""), Description("Gets or sets editor button caption text.")> _
		Public Overridable Property Caption() As String
			Get
				Return fCaption
			End Get
			Set(ByVal value As String)
				' Null is stored as "", which keeps Caption non-null for comparisons and for the
				' ICaptionSupport fallback.
				If value Is Nothing Then
					value = ""
				End If
				If Caption = value Then
					Return
				End If
				fCaption = value
				OnChanged()
			End Set
		End Property

		<DefaultValue(CType(Nothing, String)), Description("Gets or sets a custom image to display on the button.")> _
		Public Overridable Property Image() As Image
			Get
				Return _image
			End Get
			Set(ByVal value As Image)
				' The reference comparison means reassigning the same image object does nothing,
				' including skipping MakeTransparent.
				If Image Is value Then
					Return
				End If
				' MakeTransparent changes the caller's Bitmap object itself before it is stored,
				' so other users of that bitmap see the change too.
				If value IsNot Nothing AndAlso TypeOf value Is Bitmap Then
					DirectCast(value, Bitmap).MakeTransparent()
				End If
				_image = value
				OnChanged()
			End Set
		End Property

		<Description("Gets or sets the glyph alignment relative to its caption."), DefaultValue(HorzAlignment.Center)> _
		Public Overridable Property GlyphAlignment() As HorzAlignment
			Get
				Return fGlyphAlignment
			End Get
			Set(ByVal value As HorzAlignment)
				If GlyphAlignment = value Then
					Return
				End If
				fGlyphAlignment = value
				OnChanged()
			End Set
		End Property

		Protected Overridable Sub Init()
			AddHandler Style.Changed, AddressOf OnStyle_Changed
		End Sub

		''' <summary>
		''' Forwards any change made through the Style object as this button's Changed event.
		''' </summary>
		Protected Overridable Sub OnStyle_Changed(ByVal sender As Object, ByVal e As EventArgs)
			OnChanged()
		End Sub

		''' <summary>
		''' Every setter, Reset and style change raises Changed through this single point, so
		''' derived classes can override it to intercept or add to the notification.
		''' </summary>
		Protected Overridable Sub OnChanged()
			RaiseEvent Changed(Me, EventArgs.Empty)
		End Sub

		''' <summary>
		''' Raised with EventArgs.Empty and the button itself as sender.
		''' </summary>
		Public Event Changed As EventHandler

	End Class

End Namespace
