' A Panel that serves as one page of an XtraTabControl. The page keeps its owner in fTabControl,
' which is set through SetTabControl. It uses the owner to look up header styles by name, to draw
' its client area with the owner's painter, and to request a relayout through OnPageChanged. The
' relayout happens whenever Text, Image, ImageIndex, PageEnabled or PageVisible actually changes.
' Dock, Anchor, TabIndex and Enabled are hidden from designers, and their setters force fixed
' values. Disposing the page removes it from its owner's TabPages.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils
Imports DevExpress.Utils.Controls
Imports DevExpress.Utils.Design
Imports DevExpress.Utils.Win

Namespace DevExpress.XtraTab
#Region "XtraTabPage"
  <System.ComponentModel.DesignerAttribute("DevExpress.XtraTab.Design.XtraTabPageDesigner, DevExpress.XtraEditors.Design"), System.ComponentModel.ToolboxItem(False)> _
  Public Class XtraTabPage
    Inherits System.Windows.Forms.Panel
    Implements IXtraTabPage
    ''' <summary>
    ''' The page starts hidden and with zero size, while its header flags start enabled and visible,
    ''' with no image and no owner.
    ''' </summary>
    Public Sub New()
      MyBase.New
      Size = System.Drawing.Size.Empty
      MyBase.Visible = False
      _pageEnabled = True
      _pageVisible = True
      Me._image = Nothing
      Me._imageIndex = -1
      Me.fTabControl = Nothing
    End Sub
    ''' <summary>
    ''' Only on an explicit dispose, the page removes itself from its owner's TabPages before the
    ''' panel itself is torn down.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      If disposing Then
        If TabControl IsNot Nothing Then
          TabControl.TabPages.Remove(Me)
        End If
      End If
      MyBase.Dispose(disposing)
    End Sub
    Private _imageIndex As Integer
    Private _pageEnabled As Boolean
    Private _pageVisible As Boolean
    Private _image As Image
    ''' <summary>
    ''' Owner reference; it is set only through SetTabControl and read through TabControl.
    ''' </summary>
    Protected fTabControl As XtraTabControl
    Public Overridable ReadOnly Property TabControl() As XtraTabControl
      Get
        Return fTabControl
      End Get
    End Property
    ''' <summary>
    ''' Once a page has an owner, another non-null owner is ignored. Passing Nothing detaches the
    ''' page, after which a new owner can be set.
    ''' </summary>
    Friend Sub SetTabControl(ByVal newOwner As XtraTabControl)
      If TabControl IsNot Nothing AndAlso newOwner IsNot Nothing Then Return
      fTabControl = newOwner
    End Sub
    Private ReadOnly Property IXtraTabPage_TabControl() As IXtraTab Implements IXtraTabPage.TabControl
      Get
        Return TabControl
      End Get
    End Property
    Public Overridable ReadOnly Property HeaderStyle() As ViewStyle Implements IXtraTabPage.HeaderStyle
      Get
        Return GetStyle(HeaderStyleName)
      End Get
    End Property
    Public Overridable ReadOnly Property HeaderPressedStyle() As ViewStyle Implements IXtraTabPage.HeaderPressedStyle
      Get
        Return GetStyle(HeaderPressedStyleName)
      End Get
    End Property
    Public Overridable ReadOnly Property HeaderHotTrackedStyle() As ViewStyle Implements IXtraTabPage.HeaderHotTrackedStyle
      Get
        Return GetStyle(HeaderHotTrackedStyleName)
      End Get
    End Property
    Public Overridable ReadOnly Property HeaderDisabledStyle() As ViewStyle Implements IXtraTabPage.HeaderDisabledStyle
      Get
        Return GetStyle(HeaderDisabledStyleName)
      End Get
    End Property
    Public Overridable ReadOnly Property HeaderStyleName() As String
      Get
        Return "PageHeader"
      End Get
    End Property
    Public Overridable ReadOnly Property HeaderPressedStyleName() As String
      Get
        Return "PageHeaderPressed"
      End Get
    End Property
    Public Overridable ReadOnly Property HeaderHotTrackedStyleName() As String
      Get
        Return "PageHeaderHotTracked"
      End Get
    End Property
    Public Overridable ReadOnly Property HeaderDisabledStyleName() As String
      Get
        Return "PageHeaderDisabled"
      End Get
    End Property
    ''' <summary>
    ''' Returns Nothing for a page without an owner, so all four header style properties are Nothing
    ''' until the page is added to a control.
    ''' </summary>
    Protected Function GetStyle(ByVal name As String) As ViewStyle
      If TabControl IsNot Nothing Then
        Return TabControl.GetStyleByViewName(name)
      End If
      Return Nothing
    End Function
    ''' <summary>
    ''' A default of Nothing means that a page without an image writes nothing during designer
    ''' serialization.
    ''' </summary>
    <System.ComponentModel.DefaultValue(CType(Nothing, String))> _
    Public Overridable Property Image() As Image Implements IXtraTabPage.Image
      Get
        Return _image
      End Get
      Set(ByVal value As Image)
        ' Compares by reference, so assigning the same Image instance does not trigger a relayout.
        If Image Is value Then Return
        _image = value
        OnPageChanged()
      End Set
    End Property
    <System.ComponentModel.DefaultValue(True)> _
    Public Overridable Property PageEnabled() As Boolean
      Get
        Return _pageEnabled
      End Get
      Set(ByVal Value As Boolean)
        ' PageEnabled and PageVisible are separate from the panel's own Enabled and Visible.
        ' Changing them only asks the owner to lay out again.
        If PageEnabled = Value Then Return
        _pageEnabled = Value
        OnPageChanged()
      End Set
    End Property
    <System.ComponentModel.DefaultValue(True)> _
    Public Overridable Property PageVisible() As Boolean
      Get
        Return _pageVisible
      End Get
      Set(ByVal Value As Boolean)
        If PageVisible = Value Then Return
        _pageVisible = Value
        OnPageChanged()
      End Set
    End Property
    <System.ComponentModel.DefaultValue(-1)> _
    Public Overridable Property ImageIndex() As Integer Implements IXtraTabPage.ImageIndex
      Get
        Return _imageIndex
      End Get
      Set(ByVal value As Integer)
        ' Any negative index becomes -1. For example, setting -5 when the value is already -1
        ' counts as no change and does not notify.
        If value < 0 Then value = -1
        If ImageIndex = value Then Return
        _imageIndex = value
        OnPageChanged()
      End Set
    End Property
    <System.ComponentModel.Browsable(False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property Visible() As Boolean
      Get
        Return MyBase.Visible
      End Get
      Set(ByVal value As Boolean)
        ' Hiding the page also collapses it to an empty size. Showing it again does not restore
        ' the old size.
        MyBase.Visible = value
        If Not value Then
          Size = System.Drawing.Size.Empty
        End If
      End Set
    End Property
    <System.ComponentModel.Browsable(False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Overrides Property Dock() As System.Windows.Forms.DockStyle
      Get
        Return MyBase.Dock
      End Get
      Set(ByVal value As System.Windows.Forms.DockStyle)
        ' Whatever value is passed, docking is set to None.
        MyBase.Dock = DockStyle.None
      End Set
    End Property
    <System.ComponentModel.Browsable(False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property TabIndex() As Integer
      Get
        Return MyBase.TabIndex
      End Get
      Set(ByVal value As Integer)
        ' Whatever value is passed, the tab index is set to 0.
        MyBase.TabIndex = 0
      End Set
    End Property
    <System.ComponentModel.Browsable(False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Shadows Property TabStop() As Boolean
      Get
        Return MyBase.TabStop
      End Get
      Set(ByVal value As Boolean)
        MyBase.TabStop = value
      End Set
    End Property
    <System.ComponentModel.Browsable(False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Shadows Property Enabled() As Boolean
      Get
        Return MyBase.Enabled
      End Get
      Set(ByVal value As Boolean)
        ' The panel always stays enabled whatever value is passed. The page-level flag is
        ' PageEnabled.
        MyBase.Enabled = True
      End Set
    End Property
    <System.ComponentModel.Browsable(False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Overrides Property Anchor() As System.Windows.Forms.AnchorStyles
      Get
        Return MyBase.Anchor
      End Get
      Set(ByVal value As System.Windows.Forms.AnchorStyles)
        ' Whatever value is passed, anchoring is set to None.
        MyBase.Anchor = AnchorStyles.None
      End Set
    End Property
    <System.ComponentModel.Browsable(False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property Location() As System.Drawing.Point
      Get
        Return MyBase.Location
      End Get
      Set(ByVal value As System.Drawing.Point)
        MyBase.Location = value
      End Set
    End Property
    <System.ComponentModel.Browsable(False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property Size() As System.Drawing.Size
      Get
        Return MyBase.Size
      End Get
      Set(ByVal value As System.Drawing.Size)
        MyBase.Size = value
      End Set
    End Property
    Public Overrides Property Text() As String
      Get
        Return MyBase.Text
      End Get
      Set(ByVal value As String)
        ' The value is compared with String.Equals, so assigning identical text does not relayout
        ' the owner.
        If String.Equals(Me.Text, value) Then Return
        MyBase.Text = value
        OnPageChanged()
      End Set
    End Property
    ''' <summary>
    ''' Without an owner, changes are stored but nothing is notified.
    ''' </summary>
    Protected Overridable Sub OnPageChanged()
      If TabControl IsNot Nothing Then
        TabControl.LayoutChanged()
      End If
    End Sub
    ''' <summary>
    ''' With an owner, the client area is drawn by the owner's painter, using a style that carries
    ''' only this page's BackColor, and the temporary GraphicsCache is disposed afterwards. Without
    ''' an owner, the panel paints its base background and then fills the client rectangle with
    ''' BackColor.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
      If TabControl IsNot Nothing Then
        Dim style As New ViewStyle()
        style.BackColor = Me.BackColor
        Dim dargs As New DevExpress.XtraTab.Drawing.TabDrawArgs(New GraphicsCache(e), TabControl.ViewInfoCore, ClientRectangle)
        TabControl.PainterCore.DrawPageClient(dargs, style)
        dargs.Cache.Dispose()
      Else
        MyBase.OnPaintBackground(e)
        Using brush As New SolidBrush(Me.BackColor)
          e.Graphics.FillRectangle(brush, ClientRectangle)
        End Using
      End If
    End Sub
    ''' <summary>
    ''' Left empty so the background is not painted in a separate pass, because OnPaint draws the
    ''' whole client area itself.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
    End Sub
  End Class
#End Region
End Namespace
