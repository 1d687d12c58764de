' Supplies the item collection, item type and layout models for an image list box, where each row
' can show an image from the control's ImageList. The collection accepts only ImageListBoxItem
' objects. As each item is attached, the collection subscribes to the item's ItemChanged event and
' copies its own ImageListBox back-reference onto the item, and detaching undoes both. That
' back-reference is how an item's Images property reaches the control's ImageList. The two column
' models enlarge the base row height or column width so that the image size reported by
' ImageListBoxViewInfo fits.
Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Drawing
Imports System.Drawing.Drawing2D
Imports DevExpress.XtraEditors.Mask

Namespace DevExpress.XtraEditors.Controls
    <ListBindable(False)> _
    Public Class ImageListBoxItemCollection
        Inherits ListBoxItemCollection

        Public Sub New()
        End Sub

        <Description("Gets or sets an item at the specified position.")> _
        Default Public Overloads Property Item(ByVal index As Integer) As ImageListBoxItem
            Get
                ' TryCast gives Nothing instead of throwing when the stored object is not an
                ' ImageListBoxItem.
                Return TryCast(MyBase.List(index), ImageListBoxItem)
            End Get
            Set(ByVal value As ImageListBoxItem)
                MyBase.List(index) = value
            End Set
        End Property

        Public Overloads Sub AddRange(ByVal items() As ImageListBoxItem)
            MyBase.AddRange(items)
        End Sub

        ''' <summary>
        ''' Copied onto each item in Attach, so items attached while this is still Nothing get no
        ''' control and their Images returns Nothing.
        ''' </summary>
        Private _imageListBox As BaseImageListBoxControl = Nothing
        Protected Friend Property ImageListBox() As BaseImageListBoxControl
            Get
                Return _imageListBox
            End Get
            Set(ByVal value As BaseImageListBoxControl)
                _imageListBox = value
            End Set
        End Property

        ''' <summary>
        ''' Items are stored exactly as given, with no unwrapping or conversion.
        ''' </summary>
        Protected Overrides Function ExtractItem(ByVal item As Object) As Object
            Return item
        End Function

        Protected Overrides Sub OnValidate(ByVal value As Object)
            ' Any value that is not an ImageListBoxItem is rejected with an ArgumentException
            ' whose message is the offending type name.
            If Not (TypeOf value Is ImageListBoxItem) Then Throw New ArgumentException(value.GetType().Name)
        End Sub

        Protected Overrides Sub Attach(ByVal item As Object)
            ' Attach subscribes to the item's change notifications and gives the item the
            ' collection's control, which is what lets the item resolve its image list.
            AddHandler CType(item, ImageListBoxItem).ItemChanged, AddressOf OnItemChanged
            CType(item, ImageListBoxItem).ImageListBox = ImageListBox
        End Sub

        Protected Overrides Sub Detach(ByVal item As Object)
            ' Mirrors Attach, so a removed item stops notifying this collection and stops
            ' reporting the old control's ImageList.
            RemoveHandler CType(item, ImageListBoxItem).ItemChanged, AddressOf OnItemChanged
            CType(item, ImageListBoxItem).ImageListBox = Nothing
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Controls
    <TypeConverter("DevExpress.XtraEditors.Design.ImageListBoxItemTypeConverter, DevExpress.XtraEditors.Design")> _
    Public Class ImageListBoxItem
        Inherits ListBoxItem

        ''' <summary>
        ''' Starts at -1 when the shorter constructors are used, matching the DefaultValue(-1) on
        ''' ImageIndex.
        ''' </summary>
        Protected fImageIndex As Integer
        <DefaultValue(-1), _
        DevExpress.Utils.ImageList("Images"), _
        Editor("DevExpress.Utils.Design.ImageIndexesEditor, DevExpress.Utils", GetType(UITypeEditor)), _
        Description("Specifies the index of the item's image.")> _
        Public Overridable Property ImageIndex() As Integer
            Get
                Return fImageIndex
            End Get
            Set(ByVal value As Integer)
                ' Returning early on an equal value means Changed runs only when the index really
                ' changes.
                If ImageIndex = value Then Return
                fImageIndex = value
                Changed()
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
         Browsable(False)> _
        Public ReadOnly Property Images() As System.Windows.Forms.ImageList
            Get
                ' Stays Nothing until the item has been attached through a collection whose
                ' ImageListBox is set.
                If ImageListBox Is Nothing Then Return Nothing
                Return ImageListBox.ImageList
            End Get
        End Property

        Public Sub New()
            Me.New(Nothing)
        End Sub

        Public Sub New(ByVal value As Object)
            Me.New(value, -1)
        End Sub

        Public Sub New(ByVal value As Object, ByVal imageIndex As Integer)
            MyBase.New(value)
            ' Assigned directly instead of through ImageIndex, so construction never calls
            ' Changed.
            fImageIndex = imageIndex
        End Sub

        Private _imageListBox As BaseImageListBoxControl = Nothing
        Protected Friend Property ImageListBox() As BaseImageListBoxControl
            Get
                Return _imageListBox
            End Get
            Set(ByVal value As BaseImageListBoxControl)
                _imageListBox = value
            End Set
        End Property

    End Class

End Namespace

Namespace DevExpress.XtraEditors.ListControls
    Public Class ImageSingleColumnModel
        Inherits SingleColumnModel

        Public Sub New(ByVal listBox As BaseImageListBoxControl)
            MyBase.New(listBox)
        End Sub

        Protected Overrides Function GetItemSize(ByVal index As Integer, ByVal width As Integer) As Size
            Dim size As Size = MyBase.GetItemSize(index, width)
            ' Each row is at least the image height plus 2 pixels. For example, a 13-pixel text
            ' row with 16-pixel images grows to 18.
            size.Height = Math.Max(size.Height, CType(fListBox.ViewInfo, ImageListBoxViewInfo).ImageSize.Height + 2)
            Return size
        End Function
    End Class

    Public Class ImageMultiColumnModel
        Inherits MultiColumnModel

        Protected ReadOnly Property ImageListBox() As BaseImageListBoxControl
            Get
                Return TryCast(fListBox, BaseImageListBoxControl)
            End Get
        End Property

        Public Sub New(ByVal listBox As BaseImageListBoxControl)
            MyBase.New(listBox)
        End Sub


        Protected Overrides Function GetBestColumnWidth() As Integer
            ' With centered glyphs the text width is dropped (0). Otherwise the base width is
            ' kept. The full image width is added only when ColumnWidth is 0. For example, base 80
            ' and FullImageWidth 20 give 100, or 20 when centered.
            Dim res As Integer = If(ImageListBox.GlyphAlignment = DevExpress.Utils.HorzAlignment.Center, 0, MyBase.GetBestColumnWidth())
            If fListBox.ColumnWidth = 0 Then res = res + CType(fListBox.ViewInfo, ImageListBoxViewInfo).FullImageWidth
            Return res
        End Function
    End Class
End Namespace
