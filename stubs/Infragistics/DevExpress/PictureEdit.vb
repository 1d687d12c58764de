' Stand-in for the other vendor's classes that Infragistics' picture editor builds on (DevExpress.Utils.Menu: the popup
' menu DXPopupMenu, its DXMenuItem and the menu manager that shows it; DevExpress.Utils.Controls.ImageHelper;
' the Controls enums PictureStoreMode, PictureSizeMode and StringId, the editors' string ids; IPictureMenu;
' IHeightAdaptable). Written from the callers in Infragistics' DevExpress folder.
Imports System.ComponentModel
Imports DevExpress.Utils.Drawing

Namespace DevExpress.Utils.Menu

    ''' <summary>A menu command: caption, image, click handler.</summary>
    Public Class DXMenuItem
        Private _caption As String
        Private _image As Image
        Private _enabled As Boolean = True
        Private _beginGroup As Boolean
        Private _tag As Object

        Public Event Click As EventHandler

        Public Sub New(ByVal caption As String, ByVal click As EventHandler, ByVal image As Image)
            _caption = caption
            _image = image
            If click IsNot Nothing Then AddHandler Me.Click, click
        End Sub

        Public Property Caption() As String
            Get
                Return _caption
            End Get
            Set(ByVal value As String)
                _caption = value
            End Set
        End Property

        Public Property Image() As Image
            Get
                Return _image
            End Get
            Set(ByVal value As Image)
                _image = value
            End Set
        End Property

        Public Property Enabled() As Boolean
            Get
                Return _enabled
            End Get
            Set(ByVal value As Boolean)
                _enabled = value
            End Set
        End Property

        Public Property BeginGroup() As Boolean
            Get
                Return _beginGroup
            End Get
            Set(ByVal value As Boolean)
                _beginGroup = value
            End Set
        End Property

        Public Property Tag() As Object
            Get
                Return _tag
            End Get
            Set(ByVal value As Object)
                _tag = value
            End Set
        End Property

        Public Sub PerformClick()
            If _enabled Then RaiseEvent Click(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class DXMenuItemCollection
        Inherits CollectionBase

        Default Public ReadOnly Property Item(ByVal index As Integer) As DXMenuItem
            Get
                Return CType(List(index), DXMenuItem)
            End Get
        End Property

        Public Function Add(ByVal item As DXMenuItem) As Integer
            Return List.Add(item)
        End Function
    End Class

    ''' <summary>A popup menu's items; OnBeforePopup runs each time it is about to show.</summary>
    Public Class DXPopupMenu
        Implements IDisposable
        Private _items As New DXMenuItemCollection()

        Public ReadOnly Property Items() As DXMenuItemCollection
            Get
                Return _items
            End Get
        End Property

        Protected Overridable Sub OnBeforePopup()
        End Sub

        Friend Sub RaiseBeforePopup()
            OnBeforePopup()
        End Sub

        Public Overridable Sub Dispose() Implements IDisposable.Dispose
            _items.Clear()
        End Sub
    End Class

    ''' <summary>Shows popup menus over controls.</summary>
    Public Interface IDXMenuManager
        Sub ShowPopupMenu(ByVal menu As DXPopupMenu, ByVal control As Control, ByVal pos As Point)
    End Interface

    ''' <summary>The standard menu manager: shows a popup menu as a context menu strip.</summary>
    Public Class MenuManagerHelper
        Implements IDXMenuManager
        Private Shared _standard As New MenuManagerHelper()

        Public Shared ReadOnly Property StandardEx() As MenuManagerHelper
            Get
                Return _standard
            End Get
        End Property

        Public Sub ShowPopupMenu(ByVal menu As DXPopupMenu, ByVal control As Control, ByVal pos As Point) Implements IDXMenuManager.ShowPopupMenu
            Dim strip As ContextMenuStrip = CreateStrip(menu)
            strip.Show(control, pos)
        End Sub

        ''' <summary>The menu as a context menu strip, after its OnBeforePopup.</summary>
        Public Function CreateStrip(ByVal menu As DXPopupMenu) As ContextMenuStrip
            menu.RaiseBeforePopup()
            Dim strip As New ContextMenuStrip()
            For Each item As DXMenuItem In menu.Items
                If item.BeginGroup AndAlso strip.Items.Count > 0 Then strip.Items.Add(New ToolStripSeparator())
                Dim current As DXMenuItem = item
                Dim menuItem As New ToolStripMenuItem(item.Caption, item.Image, Sub(s, e) current.PerformClick())
                menuItem.Enabled = item.Enabled
                strip.Items.Add(menuItem)
            Next
            Return strip
        End Function
    End Class

End Namespace

Namespace DevExpress.Utils.Controls

    Public NotInheritable Class ImageHelper
        Private Sub New()
        End Sub

        ''' <summary>An image list cut from a strip image embedded under the given name.</summary>
        Public Shared Function CreateImageListFromResources(ByVal name As String, ByVal asm As System.Reflection.Assembly, ByVal size As Size) As ImageList
            Dim list As New ImageList()
            list.ImageSize = size
            Using stream As IO.Stream = asm.GetManifestResourceStream(name)
                If stream Is Nothing Then Return list
                Using strip As New Bitmap(stream)
                    For x As Integer = 0 To strip.Width - size.Width Step size.Width
                        list.Images.Add(strip.Clone(New Rectangle(x, 0, size.Width, Math.Min(size.Height, strip.Height)), strip.PixelFormat))
                    Next
                End Using
            End Using
            Return list
        End Function
    End Class

End Namespace

Namespace DevExpress.Utils.Drawing

    ''' <summary>An object whose height follows its width.</summary>
    Public Interface IHeightAdaptable
        Function CalcHeight(ByVal cache As GraphicsCache, ByVal width As Integer) As Integer
    End Interface

End Namespace

Namespace DevExpress.XtraEditors.Controls

    Public Enum PictureStoreMode
        [Default] = 0
        [Object] = 1
        ByteArray = 2
        Image = 3
    End Enum

    Public Enum PictureSizeMode
        Clip = 0
        Stretch = 1
        Zoom = 2
        StretchHorizontal = 3
        StretchVertical = 4
        Squeeze = 5
    End Enum

    ''' <summary>An object with an edit value (every editor).</summary>
    Public Interface IEditValue
        Property EditValue() As Object
    End Interface

    ''' <summary>The editor whose picture the picture menu edits.</summary>
    Public Interface IPictureMenu
        Inherits IEditValue
        ReadOnly Property PictureStoreMode() As PictureStoreMode
        Property Image() As Image
        Property LockFocus() As Boolean
    End Interface

    ''' <summary>The editors' display strings, by id (Localizer.GetLocalizedString).</summary>
    Public Enum StringId
        None = 0
        CaptionError
        InvalidValueText
        CheckChecked
        CheckUnchecked
        CheckIndeterminate
        DateEditToday
        DateEditClear
        OK
        Cancel
        NavigatorFirstButtonHint
        NavigatorPreviousButtonHint
        NavigatorPreviousPageButtonHint
        NavigatorNextButtonHint
        NavigatorNextPageButtonHint
        NavigatorLastButtonHint
        NavigatorAppendButtonHint
        NavigatorRemoveButtonHint
        NavigatorEditButtonHint
        NavigatorEndEditButtonHint
        NavigatorCancelEditButtonHint
        NavigatorTextStringFormat
        PictureEditMenuCut
        PictureEditMenuCopy
        PictureEditMenuPaste
        PictureEditMenuDelete
        PictureEditMenuLoad
        PictureEditMenuSave
        PictureEditOpenFileFilter
        PictureEditSaveFileFilter
        PictureEditOpenFileTitle
        PictureEditSaveFileTitle
        PictureEditOpenFileError
        PictureEditOpenFileErrorCaption
        LookUpEditValueIsNull
        LookUpInvalidEditValueType
        MaskBoxValidateError
        UnknownPictureFormat
        DataEmpty
        NotValidArrayLength
        ImagePopupEmpty
        ImagePopupPicture
        ColorTabCustom
        ColorTabWeb
        ColorTabSystem
        CalcButtonMC
        CalcButtonMR
        CalcButtonMS
        CalcButtonMx
        CalcButtonSqrt
        CalcButtonBack
        CalcButtonCE
        CalcButtonC
        CalcError
    End Enum

End Namespace
