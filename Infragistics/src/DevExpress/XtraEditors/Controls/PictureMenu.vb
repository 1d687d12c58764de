' Implements the right-click menu of a picture editor that is reached through IPictureMenu: cut,
' copy, paste, delete, load from file and save to file. The constructor subscribes to
' Localizer.ActiveChanged and builds the items at once, and every change of localizer rebuilds
' them in the same fixed order. OnBeforePopup enables items by their index, so it depends on that
' order. Every edit is written back through PasteImage, which stores either the Image itself or
' its bytes, depending on how the editor holds its value. Clipboard access is wrapped by
' ClipboardImage, and Dispose undoes the shared event subscription.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports DevExpress.Utils.Menu
Imports System.Drawing.Imaging
Imports System.IO

Namespace DevExpress.XtraEditors.Controls
    <ToolboxItem(False)> _
    Public Class PictureMenu
        Inherits DXPopupMenu

        ''' <summary>
        ''' Created once in InitializeComponent and reused by each Load, so FilterIndex and other
        ''' dialog state carry over between calls; disposed in Dispose.
        ''' </summary>
        Private openFile As OpenFileDialog
        Private saveFile As SaveFileDialog
        ''' <summary>
        ''' May be Nothing, and Dispose sets it to Nothing, so most members check it before use.
        ''' </summary>
        Private _menuControl As IPictureMenu

        ''' <summary>
        ''' InitializeComponent runs before the menu control is stored; this works because building
        ''' the items never touches MenuControl.
        ''' </summary>
        Public Sub New(ByVal menuControl As IPictureMenu)
            Me.InitializeComponent()
            Me._menuControl = menuControl
        End Sub

        Protected Overridable ReadOnly Property MenuControl() As IPictureMenu
            Get
                Return _menuControl
            End Get
        End Property

        ''' <summary>
        ''' Indexes follow the build order in LocalizatorChanged: 0 Cut, 1 Copy, 2 Paste, 3 Delete,
        ''' 4 Load, 5 Save. Load at index 4 is not changed here, and Paste depends only on whether
        ''' the clipboard holds a bitmap.
        ''' </summary>
        Protected Overrides Sub OnBeforePopup()
            Items(0).Enabled = SourceControlImage IsNot Nothing
            Items(1).Enabled = SourceControlImage IsNot Nothing
            Items(2).Enabled = ClipboardImage IsNot Nothing
            Items(3).Enabled = SourceControlImage IsNot Nothing
            Items(5).Enabled = SourceControlImage IsNot Nothing
            MyBase.OnBeforePopup()
        End Sub

        ''' <summary>
        ''' The image list is shared by every PictureMenu and is built from the embedded resource
        ''' only on first use.
        ''' </summary>
        Private Shared Sub LoadImages()
            If imageList Is Nothing Then
                imageList = Utils.Controls.ImageHelper.CreateImageListFromResources("DevExpress.XtraEditors.XtraEditors.Images.PictureMenu.bmp", GetType(PictureMenu).Assembly, New Size(16, 16))
            End If
        End Sub

        ''' <summary>
        ''' Shorthand for an item that does not start a new group.
        ''' </summary>
        Protected Overridable Function CreateMenuItem(ByVal caption As String, ByVal clickHandler As EventHandler, ByVal image As Image, ByVal tag As Object) As DXMenuItem
            Return CreateMenuItem(caption, clickHandler, image, tag, False)
        End Function

        ''' <summary>
        ''' The Tag holds the StringId, so an item can be identified whatever language its caption
        ''' is in.
        ''' </summary>
        Protected Overridable Function CreateMenuItem(ByVal caption As String, ByVal clickHandler As EventHandler, ByVal image As Image, ByVal tag As Object, ByVal beginGroup As Boolean) As DXMenuItem
            Dim menuItem As New DXMenuItem(caption, clickHandler, image)
            menuItem.BeginGroup = beginGroup
            menuItem.Tag = tag
            Return menuItem
        End Function

        ''' <summary>
        ''' Runs once from InitializeComponent and again on each Localizer.ActiveChanged. Clearing
        ''' first prevents duplicate items, and the items are rebuilt in the exact order
        ''' OnBeforePopup assumes.
        ''' </summary>
        Protected Overridable Sub LocalizatorChanged(ByVal sender As Object, ByVal e As EventArgs)
            LoadImages()

            Items.Clear()

            ' Images 0 to 5 of the shared list are matched to the items by position.
            Items.Add(CreateMenuItem(Localizer.Active.GetLocalizedString(StringId.PictureEditMenuCut), _
                New EventHandler(AddressOf OnClickedCut), TryCast(imageList.Images(0), Image), StringId.PictureEditMenuCut))
            Items.Add(CreateMenuItem(Localizer.Active.GetLocalizedString(StringId.PictureEditMenuCopy), _
                New EventHandler(AddressOf OnClickedCopy), TryCast(imageList.Images(1), Image), StringId.PictureEditMenuCopy))
            Items.Add(CreateMenuItem(Localizer.Active.GetLocalizedString(StringId.PictureEditMenuPaste), _
                New EventHandler(AddressOf OnClickedPaste), TryCast(imageList.Images(2), Image), StringId.PictureEditMenuPaste))
            Items.Add(CreateMenuItem(Localizer.Active.GetLocalizedString(StringId.PictureEditMenuDelete), _
                New EventHandler(AddressOf OnClickedDelete), TryCast(imageList.Images(3), Image), StringId.PictureEditMenuDelete))
            ' Passing True makes Load begin a group, which separates the file commands from the
            ' edit commands.
            Items.Add(CreateMenuItem(Localizer.Active.GetLocalizedString(StringId.PictureEditMenuLoad), _
                New EventHandler(AddressOf OnClickedLoad), TryCast(imageList.Images(4), Image), StringId.PictureEditMenuLoad, True))
            Items.Add(CreateMenuItem(Localizer.Active.GetLocalizedString(StringId.PictureEditMenuSave), _
                New EventHandler(AddressOf OnClickedSave), TryCast(imageList.Images(5), Image), StringId.PictureEditMenuSave))
            ' OnClickedSave reads the save dialog's FilterIndex as 1 = Bmp, 2 = Gif and anything
            ' else = Jpeg, so the localized save filter must list its entries in that order.
            openFile.Filter = Localizer.Active.GetLocalizedString(StringId.PictureEditOpenFileFilter)
            openFile.Title = Localizer.Active.GetLocalizedString(StringId.PictureEditOpenFileTitle)
            saveFile.Filter = Localizer.Active.GetLocalizedString(StringId.PictureEditSaveFileFilter)
            saveFile.Title = Localizer.Active.GetLocalizedString(StringId.PictureEditSaveFileTitle)
        End Sub

        ''' <summary>
        ''' Localizer.ActiveChanged is shared, so the handler must be removed here or the localizer
        ''' would keep this menu alive and keep rebuilding it.
        ''' </summary>
        Public Overrides Sub Dispose()
            RemoveHandler Localizer.ActiveChanged, AddressOf LocalizatorChanged
            _menuControl = Nothing
            If openFile IsNot Nothing Then
                openFile.Dispose()
            End If
            If saveFile IsNot Nothing Then
                saveFile.Dispose()
            End If
            MyBase.Dispose()
        End Sub

        Protected Overridable Sub InitializeComponent()
            AddHandler Localizer.ActiveChanged, AddressOf LocalizatorChanged
            Me.openFile = New OpenFileDialog()
            Me.saveFile = New SaveFileDialog()
            Me.openFile.FilterIndex = 5
            Me.saveFile.FilterIndex = 3
            Me.LocalizatorChanged(Nothing, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' LockFocus is held while the modal dialog is open and is always released in the Finally
        ''' block. A file that Image.FromFile cannot read shows a localized error box instead of
        ''' throwing.
        ''' </summary>
        Protected Overridable Sub OnClickedLoad(ByVal sender As Object, ByVal e As EventArgs)
            If MenuControl IsNot Nothing Then
                MenuControl.LockFocus = True
            End If
            Try
                If openFile.ShowDialog() = DialogResult.OK Then
                    Try
                        Dim loaded As Image = Image.FromFile(openFile.FileName)
                        ' In Image store mode the editor now holds this very object. In byte mode
                        ' PasteImage has already turned it into a byte array.
                        Me.PasteImage(loaded)
                        ' When the value is stored as bytes the loaded image is no longer needed.
                        If MenuControl Is Nothing OrElse MenuControl.EditValue IsNot loaded Then
                            ' The image is disposed only when the editor did not keep it as its
                            ' EditValue, so an image still on display is never disposed.
                            loaded.Dispose()
                        End If
                    Catch
                        MessageBox.Show(Localizer.Active.GetLocalizedString(StringId.PictureEditOpenFileError), Localizer.Active.GetLocalizedString(StringId.PictureEditOpenFileErrorCaption), _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                End If
            Finally
                If MenuControl IsNot Nothing Then
                    MenuControl.LockFocus = False
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Does nothing when there is no image. The chosen filter decides the format, for example
        ''' FilterIndex 2 gives Gif and 3 gives Jpeg. Exceptions from Delete or Save are not caught
        ''' here, but the Finally block still closes the stream.
        ''' </summary>
        Protected Overridable Sub OnClickedSave(ByVal sender As Object, ByVal e As EventArgs)
            If SourceControlImage Is Nothing Then
                Return
            End If
            If saveFile.ShowDialog() = DialogResult.OK Then
                Dim fi As New FileInfo(saveFile.FileName)
                Dim fs As FileStream = Nothing
                Dim format As ImageFormat = Nothing
                Try
                    If fi.Exists Then
                        fi.Delete()
                    End If
                    fs = New FileStream(saveFile.FileName, FileMode.Create)
                    Select Case saveFile.FilterIndex
                        Case 1
                            format = ImageFormat.Bmp
                            Exit Select
                        Case 2
                            format = ImageFormat.Gif
                            Exit Select
                        Case Else
                            format = ImageFormat.Jpeg
                            Exit Select
                    End Select
                    SourceControlImage.Save(fs, format)
                Finally
                    If fs IsNot Nothing Then
                        fs.Close()
                    End If
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Casts MenuControl to Control, so here the menu control must be set and must be a
        ''' Control. The image goes to the clipboard before the editor is cleared.
        ''' </summary>
        Protected Overridable Sub OnClickedCut(ByVal sender As Object, ByVal e As EventArgs)
            CType(MenuControl, Control).Refresh()
            ClipboardImage = SourceControlImage
            PasteImage(Nothing)
        End Sub

        Protected Overridable Sub OnClickedCopy(ByVal sender As Object, ByVal e As EventArgs)
            ClipboardImage = SourceControlImage
        End Sub

        ''' <summary>
        ''' When the clipboard has no bitmap, ClipboardImage is Nothing, and pasting it clears the
        ''' editor.
        ''' </summary>
        Protected Overridable Sub OnClickedPaste(ByVal sender As Object, ByVal e As EventArgs)
            PasteImage(ClipboardImage)
        End Sub

        ''' <summary>
        ''' Clears the value first, then repaints only if a control is attached.
        ''' </summary>
        Protected Overridable Sub OnClickedDelete(ByVal sender As Object, ByVal e As EventArgs)
            PasteImage(Nothing)
            If MenuControl IsNot Nothing Then
                CType(MenuControl, Control).Refresh()
            End If
        End Sub

        ''' <summary>
        ''' Nothing when no control is attached. Enabling, Save, Copy and Cut all depend on this.
        ''' </summary>
        Protected Overridable ReadOnly Property SourceControlImage() As Image
            Get
                If MenuControl IsNot Nothing Then
                    Return MenuControl.Image
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' The Image is stored as-is when the current value is already an Image or the store mode
        ''' is Image. Otherwise it is stored as bytes: its raw format is tried first, then Jpeg.
        ''' Passing Nothing yields Nothing in both branches, so Cut and Delete clear the value.
        ''' </summary>
        Protected Overridable Sub PasteImage(ByVal im As Image)
            If MenuControl IsNot Nothing Then
                If TypeOf MenuControl.EditValue Is Image OrElse MenuControl.PictureStoreMode = PictureStoreMode.Image Then
                    MenuControl.EditValue = im
                Else
                    MenuControl.EditValue = ByteImageConverter.ToByteArray(im, ImageFormat.Jpeg)
                End If
            End If
        End Sub

        ''' <summary>
        ''' The getter returns an image only when bitmap data is present, and Nothing for any other
        ''' clipboard content.
        ''' </summary>
        Private Property ClipboardImage() As Image
            Get
                Dim data As IDataObject = Clipboard.GetDataObject()
                If data Is Nothing Then
                    Return Nothing
                End If
                If data.GetDataPresent(DataFormats.Bitmap) Then
                    Return CType(data.GetData(DataFormats.Bitmap), Image)
                End If
                Return Nothing
            End Get
            Set(ByVal value As Image)
                Clipboard.SetDataObject(value)
            End Set
        End Property

        ''' <summary>
        ''' Lazily filled by LoadImages and shared by all instances.
        ''' </summary>
        Private Shared imageList As ImageList = Nothing
    End Class
End Namespace
