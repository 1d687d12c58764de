Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors
Imports Garviria.Utils

Imports RTLSupport = DevExpress.XtraEditors.Controls

Namespace DevExpress.XtraEditors.Repository
	''' <summary>
	''' Settings shared by picture editors. Changes to most display settings raise
	''' OnPropertiesChanged.
	''' </summary>
	Public Class RepositoryItemPictureEdit
		Inherits RepositoryItem
#Region "Fields"
		Private fPictureAlignment As ContentAlignment
		Private _customHeight As Integer
		Private _pictureStoreMode As PictureStoreMode
		Private _showMenu As Boolean
		Private _sizeMode As PictureSizeMode
#End Region
		''' <summary>
		''' Returns Me so that older code written with "Properties." still compiles. It is hidden
		''' from the designer and from IntelliSense.
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Never), Obsolete("You should remove the 'Properties.' string from the call!")> _
		Public Overloads ReadOnly Property Properties() As RepositoryItemPictureEdit
			Get
				Return Me
			End Get
		End Property
		''' <summary>
		''' Initializes a new instance of the <see cref="RepositoryItemPictureEdit"/> class.
		''' </summary>
		Public Sub New()
			fPictureAlignment = ContentAlignment.MiddleCenter
			_customHeight = 0
			_pictureStoreMode = PictureStoreMode.[Default]
			_showMenu = True
			_sizeMode = PictureSizeMode.Stretch
			' Set through the field so the constructor raises no change notification. True matches
			' the DefaultValue on AllowFocused.
			fAllowFocused = True
		End Sub
		''' <summary>
		''' The base copy runs even when item is not a RepositoryItemPictureEdit. Fields are copied
		''' directly, so no per-property notifications fire.
		''' </summary>
		Public Overrides Sub Assign(ByVal item As RepositoryItem)
			Dim source As RepositoryItemPictureEdit = TryCast(item, RepositoryItemPictureEdit)
			BeginUpdate()
			Try
				MyBase.Assign(item)
				If source Is Nothing Then
					Return
				End If
				Me._pictureStoreMode = source._pictureStoreMode
				_customHeight = source.CustomHeight
				fPictureAlignment = source.PictureAlignment
				_showMenu = source.ShowMenu
				_sizeMode = source.SizeMode
			Finally
				' EndUpdate runs even on the early return or on an exception, so the update lock
				' is always released.
				EndUpdate()
			End Try
		End Sub
		''' <summary>
		'  Gets or sets a value specifying whether a focus rectangle is displayed within the focused picture editor.
		''' </summary>
		''' <value>true to draw the focus rectangle within the focused picture editor; otherwise, false. The default value is true.</value>
		<Description("Gets or sets a value specifying whether a focus rectangle is displayed within the focused picture editor. "), DefaultValue(True)> _
		Public Overrides Property AllowFocused() As Boolean
			Get
				Return MyBase.AllowFocused
			End Get
			Set(ByVal value As Boolean)
				MyBase.AllowFocused = value
			End Set
		End Property
		''' <summary>
		''' Gets or sets how the editor stores the image pasted via the editor's context menu.
		''' 
		''' </summary>
		''' <returns>
		''' A PictureStoreMode enumeration value specifying how the editor stores the image pasted via the editor's context menu.
    '''  
    ''' </returns>
		<Description("Gets or sets how the editor stores the image pasted via the editor's context menu."), DefaultValue(GetType(PictureStoreMode), "Default")> _
		Public Property PictureStoreMode() As PictureStoreMode
			Get
				Return _pictureStoreMode
			End Get
			Set(ByVal value As PictureStoreMode)
				' Unlike the other setters, this one does not call OnPropertiesChanged.
				_pictureStoreMode = value
			End Set
		End Property
		''' <summary>
		''' Gets the class name of the current editor.
		''' 
		''' </summary>
		''' <returns>
		''' A String value that specifies the class name of the current editor.</returns>
		<Browsable(False)> _
		Public Overrides ReadOnly Property EditorTypeName() As String
			Get
				Return "PictureEdit"
			End Get
		End Property
		<Description("Gets or sets the height of the picture editor when it works as an inplace control."), DefaultValue(0)> _
		Public Property CustomHeight() As Integer
			Get
				Return Me._customHeight
			End Get
			Set(ByVal value As Integer)
				' Negative values are clamped, so -5 becomes 0. A value of 0 means no custom
				' height, and the content size then follows the image.
				If value < 0 Then
					value = 0
				End If
				If Me.CustomHeight = value Then
					Return
				End If
				Me._customHeight = value
				OnPropertiesChanged()
			End Set
		End Property
		''' <summary>
		''' Gets or sets a value indicating whether the context menu is displayed when the picture editor is right-clicked.
		''' </summary>
		''' <value>true, if the context menu is displayed when the picture editor is right-clicked; otherwise, false. The default value is true.</value>
		<Description("Gets or sets a value indicating whether the context menu is displayed when the picture editor is right-clicked. "), DefaultValue(True)> _
		Public Property ShowMenu() As Boolean
			Get
				Return _showMenu
			End Get
			Set(ByVal value As Boolean)
				If Me.ShowMenu = value Then
					Return
				End If
				_showMenu = value
				OnPropertiesChanged()
			End Set
		End Property
		''' <summary>
		'  Gets a value indicating whether the editor's height is calculated automatically. Always false for the picture editor.
    '''  
    ''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public Overrides Property AutoHeight() As Boolean
			Get
				' This always reads False. The setter still passes the value to the base, but that
				' value is never reported here.
				Return False
			End Get
			Set(ByVal value As Boolean)
				MyBase.AutoHeight = value
			End Set
		End Property
		''' <summary>
		'  Gets or sets a value specifying how the image is displayed within the picture editor.
		''' </summary>
		''' <value>A PictureSizeMode enumerator value specifying how the image is displayed within the picture editor. The default value is PictureSizeMode.Stretch.</value>
		<Description("Gets or sets a value specifying how the image is displayed within the picture editor."), DefaultValue(GetType(PictureSizeMode), "Stretch")> _
		Public Property SizeMode() As PictureSizeMode
			Get
				Return _sizeMode
			End Get
			Set(ByVal value As PictureSizeMode)
				If Me.SizeMode = value Then
					Return
				End If
				_sizeMode = value
				OnPropertiesChanged()
			End Set
		End Property
		''' <summary>
		'  Gets or sets the alignment of the image within the picture editor.
    '''  
		''' </summary>
		''' <value>A System.Drawing.ContentAlignment object representing the alignment of the image within the picture editor. The default value is System.Drawing.ContentAlignment.MiddleCenter.</value>
		<Description("Gets or sets the alignment of the image within the picture editor. "), DefaultValue(GetType(ContentAlignment), "MiddleCenter")> _
		Public Property PictureAlignment() As ContentAlignment
			Get
				Return fPictureAlignment
			End Get
			Set(ByVal value As ContentAlignment)
				If Me.PictureAlignment = value Then
					Return
				End If
				fPictureAlignment = value
				OnPropertiesChanged()
			End Set
		End Property
		Protected Overrides Function GetStyleDefaults() As StyleDefaults()
			Dim res() As StyleDefaults = MyBase.GetStyleDefaults()
			' Centers the first style entry horizontally. This relies on the base returning at
			' least one entry.
			res(0).HAlignment = HorzAlignment.Center
			Return res
		End Function
	End Class
End Namespace
