Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.ViewInfo
Imports Garviria.Utils

Imports RTLSupport = DevExpress.XtraEditors.Controls

Namespace DevExpress.XtraEditors
	''' <summary>
	''' An editor that displays an image value and offers a right-click menu for changing it.
	''' </summary>
	<System.ComponentModel.ToolboxItem(True)> _
	Public Class PictureEdit
		Inherits BaseEdit
		Implements IPictureMenu
		Private _menu As PictureMenu
		Private lockFocus As Boolean

		Public Sub New()
			_menu = Nothing
			' TabStop starts as False, matching the DefaultValue(False) on the shadowed TabStop
			' property.
			Me.TabStop = False
			lockFocus = False
		End Sub
		Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				' The menu is owned by this editor, so it is disposed here.
				If Menu IsNot Nothing Then
					Menu.Dispose()
				End If
				_menu = Nothing
			End If
			MyBase.Dispose(disposing)
		End Sub

 		Private ReadOnly Property DevExpress_XtraEditors_Controls_IPictureMenu_PictureStoreMode() As PictureStoreMode Implements IPictureMenu.PictureStoreMode
			Get
				Return Properties.PictureStoreMode
			End Get
		End Property

		Private Property DevExpress_XtraEditors_Controls_IPictureMenu_Image() As Image Implements IPictureMenu.Image
			Get
				' The menu reads the image decoded by the view info, not the raw EditValue.
				Return Me.ViewInfo.Image
			End Get
			Set(ByVal value As Image)
				Me.Image = value
			End Set
		End Property

		''' <summary>
		''' PictureMenu can set this flag. While it is set, EditorContainsFocus reports True.
		''' </summary>
		Private Property DevExpress_XtraEditors_Controls_IPictureMenu_LockFocus() As Boolean Implements IPictureMenu.LockFocus
			Get
				Return Me.lockFocus
			End Get
			Set(ByVal value As Boolean)
				Me.lockFocus = value
			End Set
		End Property
		''' <summary>
		''' Sets or gets the image displayed by the editor.
		''' 
		''' </summary>
		''' <returns>
		''' A System.Drawing.Image object that is the image displayed by the editor.</returns>
		<DefaultValue(CStr(Nothing)), Category("Appearance"), Description("Sets or gets the image displayed by the editor."), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Overridable Property Image() As Image
			Get
				' EditValue may hold an Image or some other value. A non-Image value is taken from
				' the view info's decoded image, or else converted to a byte array and back.
				Dim res As Object = EditValue
				If res Is Nothing Then
					Return Nothing
				End If
				Dim imageCreater As Image = TryCast(res, Image)
				If imageCreater IsNot Nothing Then
					Return imageCreater
				End If
				If Me.ViewInfo IsNot Nothing Then
					Return Me.ViewInfo.Image
				End If
				Return ByteImageConverter.FromByteArray(ByteImageConverter.ToByteArray(res))
			End Get
			Set(ByVal value As Image)
				EditValue = value
			End Set
		End Property
		''' <summary>
		''' Gets or sets a value indicating whether the user can tab to the picture editor.
		''' 
		''' </summary>
		''' <returns>
		''' true, if the user can tab to the picture editor; otherwise, false.</returns>
		<Description("Gets or sets a value indicating whether the user can tab to the picture editor."), DefaultValue(False)> _
		Public Shadows Property TabStop() As Boolean
			Get
				Return MyBase.TabStop
			End Get
			Set(ByVal value As Boolean)
				MyBase.TabStop = value
			End Set
		End Property
		''' <summary>
		''' Gets a value specifying whether the editor, or some of its child controls, contains the focus.
		''' 
		''' </summary>
		''' <returns>
		''' true if the editor, or some of its child controls, contains the focus; otherwise, false.
		''' </returns>
		<Browsable(False)> _
		Public Overrides ReadOnly Property EditorContainsFocus() As Boolean
			Get
				' While focus is locked, the editor counts as focused even when it is not.
				If lockFocus Then
					Return True
				End If
				Return MyBase.EditorContainsFocus
			End Get
		End Property
		''' <summary>
		'  Gets the class name of the current editor.
    '''  
		''' </summary>
		''' <value>A String value specifying the class name of the current editor.</value>
		<Description("Gets the class name of the current editor.")> _
		Public Overrides ReadOnly Property EditorTypeName() As String
			Get
				Return "PictureEdit"
			End Get
		End Property
		''' <summary>
    ''' Gets an object containing properties and methods specific to the picture editor.
    '''  
    ''' </summary>
    ''' <returns>
    ''' A <see cref="T:DevExpress.XtraEditors.Repository.RepositoryItemPictureEdit"/> object containing properties specific to the picture editor.
    ''' </returns>
		<Description("Gets an object containing properties and methods specific to the picture editor."), Category("Properties"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public Shadows ReadOnly Property Properties() As RepositoryItemPictureEdit
			Get
				Return TryCast(MyBase.Properties, RepositoryItemPictureEdit)
			End Get
		End Property
		''' <summary>
		'  Provides access to the <see cref="PictureEditViewInfo"/> object, containing settings that specify the current appearance of the picture editor.
		''' </summary>
		<Browsable(False)> _
		Protected Friend Shadows ReadOnly Property ViewInfo() As PictureEditViewInfo
			Get
				Return TryCast(MyBase.ViewInfo, PictureEditViewInfo)
			End Get
		End Property
		''' <summary>
		'  Gets the text currently displayed within a control.
		''' </summary>
		''' <value>The text displayed by the editor.</value>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Bindable(False)> _
		Public Overrides Property Text() As String
			Get
				Return Properties.GetDisplayText(EditValue)
			End Get
			Set(ByVal value As String)
				MyBase.Text = value
			End Set
		End Property
		Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
			Dim ee As DXMouseEventArgs = DXMouseEventArgs.GetMouseArgs(e)
			MyBase.OnMouseDown(ee)
			' A handler that marked the event handled suppresses the right-click focus.
			If ee.Handled Then
				Return
			End If
			If ee.Button = MouseButtons.Right Then
				' Right-clicking focuses the editor before the menu appears on mouse up.
				MyBase.Focus()
			End If
		End Sub
		Protected Overrides Sub OnEditorKeyDown(ByVal e As KeyEventArgs)
			MyBase.OnEditorKeyDown(e)
			' Escape cancels the pending edit of the current record on the binding manager and
			' consumes the key.
			If e.KeyCode = Keys.Escape AndAlso BindingManager IsNot Nothing Then
				BindingManager.CancelCurrentEdit()
				e.Handled = True
			End If
		End Sub

		Protected Overridable ReadOnly Property Menu() As PictureMenu
			Get
				' The menu is created on first use.
				If _menu Is Nothing Then
					_menu = New PictureMenu(Me)
				End If
				Return _menu
			End Get
		End Property
		Protected Overrides ReadOnly Property DefaultSize() As Size
			Get
				Return New Size(100, 96)
			End Get
		End Property
		Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
			Dim ee As DXMouseEventArgs = DXMouseEventArgs.GetMouseArgs(e)
			MyBase.OnMouseUp(ee)
			If ee.Handled Then
				Return
			End If
			' The built-in menu appears only when no ContextMenu is assigned, the right button was
			' used, ShowMenu is True and the editor is not ReadOnly.
			If Me.ContextMenu Is Nothing AndAlso e.Button = MouseButtons.Right AndAlso Properties.ShowMenu AndAlso (Not Properties.ReadOnly) Then
				Dim pt As New Point(e.X, e.Y)
				Dim hi As EditHitInfo = Me.ViewInfo.CalcHitInfo(pt)
				' Clicks outside the edit area show no menu.
				If hi.IsInEdit Then
					' At run time a MenuManager, if present, shows the menu. In design mode, or
					' without a MenuManager, the standard helper is used.
					If (Not IsDesignMode) AndAlso MenuManager IsNot Nothing Then
						MenuManager.ShowPopupMenu(Me.Menu, Me, pt)
					Else
						MenuManagerHelper.StandardEx.ShowPopupMenu(Me.Menu, Me, pt)
					End If
				End If
			End If
		End Sub

	End Class
End Namespace
