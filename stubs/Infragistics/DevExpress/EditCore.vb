' Stand-in for the other vendor's editor core that Infragistics' DevExpress editors build on
' (DevExpress.XtraEditors: BaseEdit, an editor whose settings are in a repository item;
' DevExpress.XtraEditors.Repository: RepositoryItem; the editor registrator that pairs each editor with its
' repository item, view info and painter; DevExpress.XtraEditors.ViewInfo: BaseEditViewInfo;
' DevExpress.XtraEditors.Drawing: BaseEditPainter; DevExpress.Utils.Paint: XPaint; the progress bar's object
' painter). Elements paint plainly. Written from the callers in Infragistics' DevExpress folder.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.ViewInfo

Namespace DevExpress.Utils.Paint

    ''' <summary>Draws text for the painters.</summary>
    Partial Public Class XPaint
        Private Shared _graphics As New XPaint()

        ''' <summary>The painter in use; printing swaps in its own.</summary>
        Public Shared Property Graphics() As XPaint
            Get
                Return _graphics
            End Get
            Set(ByVal value As XPaint)
                _graphics = value
            End Set
        End Property

        Public Overridable Sub DrawString(ByVal g As Graphics, ByVal text As String, ByVal font As Font, ByVal brush As Brush, ByVal bounds As Rectangle, ByVal format As StringFormat)
            g.DrawString(text, font, brush, bounds, format)
        End Sub

        ''' <summary>A dotted focus frame in the fore colour over the back colour.</summary>
        Public Overridable Sub DrawFocusRectangle(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal foreColor As Color, ByVal backColor As Color)
            ControlPaint.DrawFocusRectangle(g, bounds, foreColor, backColor)
        End Sub

        ''' <summary>Draws the source part of an image at a point, greyed when not enabled.</summary>
        Public Overridable Sub DrawImage(ByVal g As Graphics, ByVal image As Image, ByVal x As Integer, ByVal y As Integer, ByVal source As Rectangle, ByVal enabled As Boolean)
            DrawImage(g, image, New Rectangle(x, y, source.Width, source.Height), source, enabled)
        End Sub

        ''' <summary>Draws the source part of an image into dest, greyed when not enabled.</summary>
        Public Overridable Sub DrawImage(ByVal g As Graphics, ByVal image As Image, ByVal dest As Rectangle, ByVal source As Rectangle, ByVal enabled As Boolean)
            If enabled Then
                g.DrawImage(image, dest, source, GraphicsUnit.Pixel)
                Return
            End If
            Using attributes As New Imaging.ImageAttributes()
                Dim grey As New Imaging.ColorMatrix(New Single()() { _
                    New Single() {0.3F, 0.3F, 0.3F, 0, 0}, New Single() {0.59F, 0.59F, 0.59F, 0, 0}, _
                    New Single() {0.11F, 0.11F, 0.11F, 0, 0}, New Single() {0, 0, 0, 0.5F, 0}, New Single() {0, 0, 0, 0, 1}})
                attributes.SetColorMatrix(grey)
                g.DrawImage(image, dest, source.X, source.Y, source.Width, source.Height, GraphicsUnit.Pixel, attributes)
            End Using
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Controls

    Public Enum ProgressViewStyle
        Broken = 0
        Solid = 1
    End Enum

    Public Enum ProgressKind
        Horizontal = 0
        Vertical = 1
    End Enum

End Namespace

Namespace DevExpress.Utils.Drawing

    ''' <summary>What the progress bar painter draws: the share done and how.</summary>
    Public Class ProgressBarObjectInfoArgs
        Inherits StyleObjectInfoArgs
        Private _fillBackground As Boolean
        Private _percent As Single
        Private _isBroken As Boolean
        Private _isVertical As Boolean
        Private _startColor As Color = SystemColors.Highlight
        Private _endColor As Color = SystemColors.Highlight

        Public Sub New(ByVal style As ViewStyle)
            MyBase.New(Nothing, Rectangle.Empty, style, ObjectState.Normal)
        End Sub

        Public Property FillBackground() As Boolean
            Get
                Return _fillBackground
            End Get
            Set(ByVal value As Boolean)
                _fillBackground = value
            End Set
        End Property

        ''' <summary>The share done, 0 to 1.</summary>
        Public Property Percent() As Single
            Get
                Return _percent
            End Get
            Set(ByVal value As Single)
                _percent = value
            End Set
        End Property

        Public Property IsBroken() As Boolean
            Get
                Return _isBroken
            End Get
            Set(ByVal value As Boolean)
                _isBroken = value
            End Set
        End Property

        Public Property IsVertical() As Boolean
            Get
                Return _isVertical
            End Get
            Set(ByVal value As Boolean)
                _isVertical = value
            End Set
        End Property

        Public Property StartColor() As Color
            Get
                Return _startColor
            End Get
            Set(ByVal value As Color)
                _startColor = value
            End Set
        End Property

        Public Property EndColor() As Color
            Get
                Return _endColor
            End Get
            Set(ByVal value As Color)
                _endColor = value
            End Set
        End Property

        ''' <summary>The part of the bounds the done share fills (from the left, or from the bottom when vertical).</summary>
        Public Function GetFillBounds() As Rectangle
            Dim r As Rectangle = Bounds
            Dim share As Single = Math.Max(0.0F, Math.Min(1.0F, _percent))
            If _isVertical Then
                Dim h As Integer = CInt(Math.Round(r.Height * share))
                Return New Rectangle(r.X, r.Bottom - h, r.Width, h)
            End If
            Return New Rectangle(r.X, r.Y, CInt(Math.Round(r.Width * share)), r.Height)
        End Function
    End Class

    ''' <summary>Draws the done share of a progress bar: solid, or in blocks when broken.</summary>
    Public Class ProgressBarObjectPainter
        Inherits ObjectPainter

        Public Overrides Function CalcObjectMinBounds(ByVal e As ObjectInfoArgs) As Rectangle
            Return New Rectangle(0, 0, 10, 8)
        End Function

        Public Overrides Sub DrawObject(ByVal e As ObjectInfoArgs)
            Dim info As ProgressBarObjectInfoArgs = TryCast(e, ProgressBarObjectInfoArgs)
            If info Is Nothing OrElse e.Graphics Is Nothing Then Return
            If info.FillBackground AndAlso info.Style IsNot Nothing Then info.Style.FillRectangle(e.Graphics, e.Bounds)
            Dim fill As Rectangle = info.GetFillBounds()
            If fill.Width <= 0 OrElse fill.Height <= 0 Then Return
            Using brush As New SolidBrush(info.StartColor)
                If Not info.IsBroken Then
                    e.Graphics.FillRectangle(brush, fill)
                    Return
                End If
                Dim size As Integer = Math.Max(4, If(info.IsVertical, fill.Width, fill.Height) * 2 \ 3)
                If info.IsVertical Then
                    For y As Integer = fill.Bottom - size To fill.Top - size + 1 Step -(size + 2)
                        e.Graphics.FillRectangle(brush, Rectangle.Intersect(fill, New Rectangle(fill.X, y, fill.Width, size)))
                    Next
                Else
                    For x As Integer = fill.X To fill.Right - 1 Step size + 2
                        e.Graphics.FillRectangle(brush, Rectangle.Intersect(fill, New Rectangle(x, fill.Y, size, fill.Height)))
                    Next
                End If
            End Using
        End Sub
    End Class

    ''' <summary>A text editor's border in the Windows XP look.</summary>
    Public Class WindowsXPTextBorderPainter
        Inherits BorderPainter
    End Class

    ''' <summary>A progress bar's border in the Windows XP look.</summary>
    Public Class WindowsXPProgressBarBorderPainter
        Inherits BorderPainter
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Registrator

    ''' <summary>An editor's registration: its name and the types of its repository item, view info and painter.</summary>
    Public Class EditorClassInfo
        Private _name As String
        Private _itemType As Type
        Private _viewInfoType As Type
        Private _painterType As Type
        Private _editorType As Type
        Private _collection As EditorClassInfoCollection

        Public Sub New(ByVal name As String, ByVal editorType As Type, ByVal itemType As Type, ByVal viewInfoType As Type, ByVal painterType As Type)
            _name = name
            _editorType = editorType
            _itemType = itemType
            _viewInfoType = viewInfoType
            _painterType = painterType
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property EditorType() As Type
            Get
                Return _editorType
            End Get
        End Property

        ''' <summary>The collection the editor is registered in.</summary>
        Public Property Collection() As EditorClassInfoCollection
            Get
                Return _collection
            End Get
            Set(ByVal value As EditorClassInfoCollection)
                _collection = value
            End Set
        End Property

        Public ReadOnly Property PropertiesType() As Type
            Get
                Return _itemType
            End Get
        End Property

        Public Function CreateRepositoryItem() As RepositoryItem
            Return CType(Activator.CreateInstance(_itemType), RepositoryItem)
        End Function

        Public Function CreateViewInfo(ByVal item As RepositoryItem) As BaseEditViewInfo
            Return CType(Activator.CreateInstance(_viewInfoType, item), BaseEditViewInfo)
        End Function

        Public Function CreatePainter() As BaseEditPainter
            Return CType(Activator.CreateInstance(_painterType), BaseEditPainter)
        End Function
    End Class

    ''' <summary>The registered editors, by name.</summary>
    Public Class EditorRegistrationInfo
        Private Shared _default As EditorRegistrationInfo
        Private _editors As New EditorClassInfoCollection()

        Public Shared ReadOnly Property [Default]() As EditorRegistrationInfo
            Get
                If _default Is Nothing Then
                    _default = New EditorRegistrationInfo()
                    _default.RegisterDefaultEditors()
                End If
                Return _default
            End Get
        End Property

        Public ReadOnly Property Editors() As EditorClassInfoCollection
            Get
                Return _editors
            End Get
        End Property

        ''' <summary>The editors this assembly holds, by the name each gives as its EditorTypeName.</summary>
        Private Sub RegisterDefaultEditors()
            Dim asm As System.Reflection.Assembly = GetType(EditorRegistrationInfo).Assembly
            For Each entry As String() In New String()() { _
                New String() {"ProgressBarControl", "ProgressBarControl", "Repository.RepositoryItemProgressBar", "ViewInfo.ProgressBarViewInfo", "Drawing.ProgressBarPainter"}, _
                New String() {"CheckEdit", "CheckEdit", "Repository.RepositoryItemCheckEdit", "ViewInfo.CheckEditViewInfo", "Drawing.CheckEditPainter"}, _
                New String() {"PictureEdit", "PictureEdit", "Repository.RepositoryItemPictureEdit", "ViewInfo.PictureEditViewInfo", "Drawing.PictureEditPainter"}, _
                New String() {"TextEdit", "TextEdit", "Repository.RepositoryItemTextEdit", "ViewInfo.TextEditViewInfo", "Drawing.TextEditPainter"}, _
                New String() {"ButtonEdit", "ButtonEdit", "Repository.RepositoryItemButtonEdit", "ViewInfo.ButtonEditViewInfo", "Drawing.ButtonEditPainter"}, _
                New String() {"PopupBaseEdit", "PopupBaseEdit", "Repository.RepositoryItemPopupBase", "ViewInfo.PopupBaseEditViewInfo", "Drawing.ButtonEditPainter"}, _
                New String() {"ComboBoxEdit", "ComboBoxEdit", "Repository.RepositoryItemComboBox", "ViewInfo.ComboBoxViewInfo", "Drawing.ButtonEditPainter"}, _
                New String() {"MRUEdit", "MRUEdit", "Repository.RepositoryItemMRUEdit", "ViewInfo.MRUEditViewInfo", "Drawing.ButtonEditPainter"}, _
                New String() {"BaseSpinEdit", "BaseSpinEdit", "Repository.RepositoryItemBaseSpinEdit", "ViewInfo.BaseSpinEditViewInfo", "Drawing.ButtonEditPainter"}, _
                New String() {"TimeEdit", "TimeEdit", "Repository.RepositoryItemTimeEdit", "ViewInfo.TimeEditViewInfo", "Drawing.TimeEditPainter"}, _
                New String() {"CalcEdit", "CalcEdit", "Repository.RepositoryItemCalcEdit", "ViewInfo.CalcEditViewInfo", "Drawing.ButtonEditPainter"}, _
                New String() {"PopupContainerEdit", "PopupContainerEdit", "Repository.RepositoryItemPopupContainerEdit", "ViewInfo.PopupContainerEditViewInfo", "Drawing.ButtonEditPainter"}, _
                New String() {"ColorEdit", "ColorEdit", "Repository.RepositoryItemColorEdit", "ViewInfo.PopupBaseEditViewInfo", "Drawing.ButtonEditPainter"}, _
                New String() {"DateEdit", "DateEdit", "Repository.RepositoryItemDateEdit", "ViewInfo.PopupBaseEditViewInfo", "Drawing.ButtonEditPainter"}, _
                New String() {"LookUpEdit", "LookUpEdit", "Repository.RepositoryItemLookUpEdit", "ViewInfo.LookUpEditViewInfo", "Drawing.ButtonEditPainter"}, _
                New String() {"ImageComboBoxEdit", "ImageComboBoxEdit", "Repository.RepositoryItemImageComboBox", "ViewInfo.ImageComboBoxEditViewInfo", "Drawing.ImageComboBoxEditPainter"}}
                Dim editorType As Type = asm.GetType("DevExpress.XtraEditors." & entry(1))
                Dim itemType As Type = asm.GetType("DevExpress.XtraEditors." & entry(2))
                Dim viewInfoType As Type = asm.GetType("DevExpress.XtraEditors." & entry(3))
                Dim painterType As Type = asm.GetType("DevExpress.XtraEditors." & entry(4))
                If editorType Is Nothing OrElse itemType Is Nothing OrElse viewInfoType Is Nothing OrElse painterType Is Nothing Then Continue For
                _editors.Add(New EditorClassInfo(entry(0), editorType, itemType, viewInfoType, painterType))
            Next
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Repository

    ''' <summary>An editor's settings, kept apart from the editor so that several can share them.</summary>
    <ToolboxItem(False), DesignTimeVisible(False)> _
    Partial Public Class RepositoryItem
        Inherits Component
        Implements ISupportInitialize

        Private _ownerEdit As BaseEdit
        Private _lockUpdate As Integer
        Private _loading As Boolean
        Private _style As ViewStyle
        Private _displayFormat As New FormatInfo()
        Private _readOnly As Boolean
        Private _enabled As Boolean = True
        Private _borderStyle As BorderStyles = BorderStyles.Default
        Private _nullText As String = String.Empty
        Protected FAutoHeight As Boolean = True
        Protected fAllowFocused As Boolean = True

        Public Event PropertiesChanged As EventHandler

        Private _styles As New List(Of ViewStyle)()
        Private _editFormat As New FormatInfo()

        ''' <summary>Creates the item's styles from its style defaults (OnStyleCreate keeps each).</summary>
        Public Sub New()
            Dim defaults As StyleDefaults() = GetStyleDefaults()
            For i As Integer = 0 To defaults.Length - 1
                Dim style As ViewStyle = CreateStyleFromDefault(defaults, i)
                _styles.Add(style)
                OnStyleCreate(style, i)
                AddHandler style.Changed, AddressOf OnStyleChanged
            Next
            AddHandler _displayFormat.Changed, AddressOf OnStyleChanged
            AddHandler _editFormat.Changed, AddressOf OnStyleChanged
        End Sub

        Private Function CreateStyleFromDefault(ByVal defaults As StyleDefaults(), ByVal index As Integer) As ViewStyle
            Dim style As New ViewStyle(defaults(index).Name)
            defaults(index).AssignTo(style)
            Return style
        End Function

        ''' <summary>A new style with the initial values of style index.</summary>
        Protected Function CreateStyleFromDefault(ByVal index As Integer) As ViewStyle
            Return CreateStyleFromDefault(GetStyleDefaults(), index)
        End Function

        ''' <summary>Keeps a style made from the defaults (index 0: Style).</summary>
        Protected Overridable Sub OnStyleCreate(ByVal style As ViewStyle, ByVal defaultIndex As Integer)
            If defaultIndex = 0 Then _style = style
        End Sub

        ''' <summary>Lets go of the item's styles.</summary>
        Protected Overridable Sub DestroyStyles()
            For Each style As ViewStyle In _styles
                DestroyStyle(style)
            Next
        End Sub

        Protected Sub DestroyStyle(ByVal style As ViewStyle)
            If style IsNot Nothing Then RemoveHandler style.Changed, AddressOf OnStyleChanged
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then DestroyStyles()
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>The format of the value while it is edited.</summary>
        Public Overridable ReadOnly Property EditFormat() As FormatInfo
            Get
                Return _editFormat
            End Get
        End Property

        ''' <summary>Whether a value stands for no value.</summary>
        Protected Friend Overridable Function IsNullValue(ByVal editValue As Object) As Boolean
            Return editValue Is Nothing OrElse TypeOf editValue Is DBNull
        End Function

        ''' <summary>The text edited for a value that stands for no value.</summary>
        Protected Overridable Function GetNullEditText(ByVal editValue As Object) As String
            Return String.Empty
        End Function

        ''' <summary>The sender of the item's events: its editor, or the item itself.</summary>
        Protected Function GetEventSender() As Object
            If OwnerEdit IsNot Nothing Then Return OwnerEdit
            Return Me
        End Function

        <Browsable(False)> _
        Public Overridable ReadOnly Property EditorTypeName() As String
            Get
                Return String.Empty
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property OwnerEdit() As BaseEdit
            Get
                Return _ownerEdit
            End Get
        End Property

        Friend Sub SetOwnerEdit(ByVal edit As BaseEdit)
            _ownerEdit = edit
        End Sub

        <Browsable(False)> _
        Public ReadOnly Property IsLoading() As Boolean
            Get
                Return _loading OrElse (_ownerEdit IsNot Nothing AndAlso _ownerEdit.IsLoading)
            End Get
        End Property

        Public Overridable ReadOnly Property Style() As ViewStyle
            Get
                Return _style
            End Get
        End Property

        Public Overridable ReadOnly Property DisplayFormat() As FormatInfo
            Get
                Return _displayFormat
            End Get
        End Property

        Public Overridable Property AutoHeight() As Boolean
            Get
                Return FAutoHeight
            End Get
            Set(ByVal value As Boolean)
                If FAutoHeight = value Then Return
                FAutoHeight = value
                OnPropertiesChanged()
            End Set
        End Property

        Public Overridable Property AllowFocused() As Boolean
            Get
                Return fAllowFocused
            End Get
            Set(ByVal value As Boolean)
                If fAllowFocused = value Then Return
                fAllowFocused = value
                OnPropertiesChanged()
            End Set
        End Property

        Public Overridable Property [ReadOnly]() As Boolean
            Get
                Return _readOnly
            End Get
            Set(ByVal value As Boolean)
                If _readOnly = value Then Return
                _readOnly = value
                OnPropertiesChanged()
            End Set
        End Property

        Public Overridable Property Enabled() As Boolean
            Get
                Return _enabled
            End Get
            Set(ByVal value As Boolean)
                If _enabled = value Then Return
                _enabled = value
                OnEnabledChanged()
            End Set
        End Property

        Public Overridable Property BorderStyle() As BorderStyles
            Get
                Return _borderStyle
            End Get
            Set(ByVal value As BorderStyles)
                If _borderStyle = value Then Return
                _borderStyle = value
                OnPropertiesChanged()
            End Set
        End Property

        Public Overridable Property NullText() As String
            Get
                Return _nullText
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then value = String.Empty
                If _nullText = value Then Return
                _nullText = value
                OnPropertiesChanged()
            End Set
        End Property

        Public ReadOnly Property LookAndFeel() As DevExpress.LookAndFeel.UserLookAndFeel
            Get
                If _ownerEdit IsNot Nothing Then Return _ownerEdit.LookAndFeel
                Return DevExpress.LookAndFeel.UserLookAndFeel.Default
            End Get
        End Property

        ''' <summary>The initial values of the item's styles: Style, StyleDisabled, StyleFocused.</summary>
        Protected Overridable Function GetStyleDefaults() As StyleDefaults()
            Return New StyleDefaults() { _
                New StyleDefaults("Style", SystemColors.WindowText, SystemColors.Window, HorzAlignment.Default, VertAlignment.Center, StyleOptions.StyleEnabled, False, False, True, String.Empty), _
                New StyleDefaults("StyleDisabled", SystemColors.GrayText, SystemColors.Control, HorzAlignment.Default, VertAlignment.Center, StyleOptions.StyleEnabled, False, False, True, "Style"), _
                New StyleDefaults("StyleFocused", SystemColors.WindowText, SystemColors.Window, HorzAlignment.Default, VertAlignment.Center, StyleOptions.StyleEnabled, False, False, True, "Style")}
        End Function

        Public Overridable Sub Assign(ByVal item As RepositoryItem)
            If item Is Nothing Then Return
            BeginUpdate()
            Try
                _style.Assign(item._style)
                _displayFormat.Assign(item._displayFormat)
                _readOnly = item._readOnly
                _enabled = item._enabled
                _borderStyle = item._borderStyle
                _nullText = item._nullText
                FAutoHeight = item.FAutoHeight
            Finally
                EndUpdate()
            End Try
        End Sub

        Public Overridable Sub BeginUpdate()
            _lockUpdate += 1
        End Sub

        Public Overridable Sub EndUpdate()
            _lockUpdate -= 1
            If _lockUpdate = 0 Then OnPropertiesChanged()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            _loading = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            _loading = False
            OnPropertiesChanged()
        End Sub

        ''' <summary>The edit value as text in the format, or NullText for no value.</summary>
        Protected Friend Overridable Function GetDisplayText(ByVal format As FormatInfo, ByVal editValue As Object) As String
            If editValue Is Nothing OrElse TypeOf editValue Is DBNull Then Return NullText
            If format Is Nothing Then Return editValue.ToString()
            Return format.GetDisplayText(editValue)
        End Function

        Public Function GetDisplayText(ByVal editValue As Object) As String
            Return GetDisplayText(DisplayFormat, editValue)
        End Function

        Protected Overridable Sub OnStyleChanged(ByVal sender As Object, ByVal e As EventArgs)
            OnPropertiesChanged()
        End Sub

        Protected Overridable Sub OnEnabledChanged()
            OnPropertiesChanged()
        End Sub

        ''' <summary>A setting changed: the owning editor lays itself out again.</summary>
        Protected Overridable Sub OnPropertiesChanged()
            If _lockUpdate <> 0 Then Return
            RaiseEvent PropertiesChanged(Me, EventArgs.Empty)
            If _ownerEdit IsNot Nothing Then _ownerEdit.OnPropertiesChanged()
        End Sub

        Friend Function GetClassInfo() As DevExpress.XtraEditors.Registrator.EditorClassInfo
            Return DevExpress.XtraEditors.Registrator.EditorRegistrationInfo.Default.Editors(EditorTypeName)
        End Function

        Public Overridable Function CreateViewInfo() As BaseEditViewInfo
            Dim info As DevExpress.XtraEditors.Registrator.EditorClassInfo = GetClassInfo()
            If info Is Nothing Then Return New BaseEditViewInfo(Me)
            Return info.CreateViewInfo(Me)
        End Function

        Public Overridable Function CreatePainter() As BaseEditPainter
            Dim info As DevExpress.XtraEditors.Registrator.EditorClassInfo = GetClassInfo()
            If info Is Nothing Then Return New BaseEditPainter()
            Return info.CreatePainter()
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraEditors

    ''' <summary>An editor: its settings in a repository item (Properties), its value in EditValue.</summary>
    Partial Public Class BaseEdit
        Inherits BaseControl
        Implements ISupportInitialize, DevExpress.XtraEditors.Controls.IEditValue

        Private _properties As RepositoryItem
        Private _viewInfo As BaseEditViewInfo
        Private _painter As BaseEditPainter
        Private _loading As Boolean
        Protected fEditValue As Object
        Protected fOldEditValue As Object

        Public Event EditValueChanged As EventHandler

        Private _inplaceType As InplaceType = InplaceType.Standalone

        Public Sub New()
            _properties = CreateRepositoryItem()
            _properties.SetOwnerEdit(Me)
            _viewInfo = _properties.CreateViewInfo()
            _painter = _properties.CreatePainter()
            InitializeDefault()
            InitializeDefaultProperties()
        End Sub

        ''' <summary>Sets the editor's initial value.</summary>
        Protected Overridable Sub InitializeDefault()
        End Sub

        ''' <summary>Sets the editor's initial settings.</summary>
        Protected Overridable Sub InitializeDefaultProperties()
        End Sub

        <Browsable(False)> _
        Public Property InplaceType() As InplaceType
            Get
                Return _inplaceType
            End Get
            Set(ByVal value As InplaceType)
                _inplaceType = value
            End Set
        End Property

        ''' <summary>Whether the editor or a control of it has the focus.</summary>
        <Browsable(False)> _
        Public Overridable ReadOnly Property EditorContainsFocus() As Boolean
            Get
                Return ContainsFocus
            End Get
        End Property

        ''' <summary>The binding manager of the editor's first data binding.</summary>
        <Browsable(False)> _
        Public ReadOnly Property BindingManager() As BindingManagerBase
            Get
                If DataBindings.Count = 0 OrElse BindingContext Is Nothing Then Return Nothing
                Dim binding As Binding = DataBindings(0)
                Return BindingContext(binding.DataSource, binding.BindingMemberInfo.BindingPath)
            End Get
        End Property

        Private _menuManager As DevExpress.Utils.Menu.IDXMenuManager

        ''' <summary>Shows the editor's popup menus (Nothing: the standard one).</summary>
        <Browsable(False)> _
        Public Property MenuManager() As DevExpress.Utils.Menu.IDXMenuManager
            Get
                Return _menuManager
            End Get
            Set(ByVal value As DevExpress.Utils.Menu.IDXMenuManager)
                _menuManager = value
            End Set
        End Property

        ''' <summary>Whether the background is painted by the parent (for transparent editors).</summary>
        Protected Overridable ReadOnly Property AllowPaintBackground() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
            If AllowPaintBackground Then MyBase.OnPaintBackground(e)
        End Sub

        ''' <summary>The editor's text: its display text; set, it becomes the edit value.</summary>
        Public Overrides Property Text() As String
            Get
                If _viewInfo Is Nothing Then Return MyBase.Text
                Return _viewInfo.DisplayText
            End Get
            Set(ByVal value As String)
                If _viewInfo Is Nothing Then
                    MyBase.Text = value
                    Return
                End If
                EditValue = value
            End Set
        End Property

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If Not e.Handled Then OnEditorKeyDown(e)
        End Sub

        Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
            MyBase.OnKeyUp(e)
            If Not e.Handled Then OnEditorKeyUp(e)
        End Sub

        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            MyBase.OnKeyPress(e)
            If Not e.Handled Then OnEditorKeyPress(e)
        End Sub

        Protected Overridable Sub OnEditorKeyDown(ByVal e As KeyEventArgs)
        End Sub

        Protected Overridable Sub OnEditorKeyUp(ByVal e As KeyEventArgs)
        End Sub

        Protected Overridable Sub OnEditorKeyPress(ByVal e As KeyPressEventArgs)
        End Sub

        ''' <summary>Lets go of the hot and pressed look (when the editor loses the mouse or focus).</summary>
        Protected Overridable Sub ClearHotPressed()
            UpdateViewInfoState()
        End Sub

        Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
            MyBase.OnLostFocus(e)
            ClearHotPressed()
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            UpdateViewInfoState()
        End Sub

        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            If keyData = Keys.Space Then Return True
            Return MyBase.IsInputKey(keyData)
        End Function

        ''' <summary>The name the editor is registered under.</summary>
        <Browsable(False)> _
        Public Overridable ReadOnly Property EditorTypeName() As String
            Get
                Return "BaseEdit"
            End Get
        End Property

        Protected Overridable Function CreateRepositoryItem() As RepositoryItem
            Dim info As DevExpress.XtraEditors.Registrator.EditorClassInfo = DevExpress.XtraEditors.Registrator.EditorRegistrationInfo.Default.Editors(EditorTypeName)
            If info Is Nothing Then Throw New InvalidOperationException("No editor is registered as " & EditorTypeName & ".")
            Return info.CreateRepositoryItem()
        End Function

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Properties() As RepositoryItem
            Get
                Return _properties
            End Get
        End Property

        Protected Friend Overrides ReadOnly Property ViewInfo() As BaseControlViewInfo
            Get
                Return _viewInfo
            End Get
        End Property

        Protected Friend Overrides ReadOnly Property Painter() As BaseControlPainter
            Get
                Return _painter
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property IsLoading() As Boolean
            Get
                Return _loading
            End Get
        End Property

        Public Overrides Property BorderStyle() As BorderStyles
            Get
                Return Properties.BorderStyle
            End Get
            Set(ByVal value As BorderStyles)
                Properties.BorderStyle = value
            End Set
        End Property

        ''' <summary>The editor's value; a new value is shown and raises EditValueChanged.</summary>
        <Bindable(True)> _
        Public Overridable Property EditValue() As Object Implements DevExpress.XtraEditors.Controls.IEditValue.EditValue
            Get
                Return fEditValue
            End Get
            Set(ByVal value As Object)
                If Object.Equals(fEditValue, value) Then Return
                fOldEditValue = fEditValue
                fEditValue = value
                OnEditValueChanged()
            End Set
        End Property

        <Browsable(False)> _
        Public ReadOnly Property OldEditValue() As Object
            Get
                Return fOldEditValue
            End Get
        End Property

        Protected Overridable Sub OnEditValueChanged()
            _viewInfo.EditValue = fEditValue
            RaiseEvent EditValueChanged(Me, EventArgs.Empty)
            LayoutChanged()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            _loading = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            _loading = False
            OnPropertiesChanged()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso _properties IsNot Nothing Then
                _properties.SetOwnerEdit(Nothing)
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors.ViewInfo

    ''' <summary>The view info of an editor: its value, display text and style, taken from its repository item.</summary>
    Partial Public Class BaseEditViewInfo
        Inherits BaseControlViewInfo

        Private _item As RepositoryItem
        Private _fillBackground As Boolean = True
        Private _isPrinting As Boolean
        Protected fEditValue As Object
        Protected fDisplayText As String = String.Empty

        Public Sub New(ByVal item As RepositoryItem)
            MyBase.New(item.OwnerEdit)
            _item = item
            Reset()
        End Sub

        Public ReadOnly Property Item() As RepositoryItem
            Get
                Return _item
            End Get
        End Property

        Public Overrides ReadOnly Property OwnerControl() As BaseControl
            Get
                If _item Is Nothing Then Return Nothing
                Return _item.OwnerEdit
            End Get
        End Property

        Public ReadOnly Property OwnerEdit() As BaseEdit
            Get
                Return If(_item Is Nothing, Nothing, _item.OwnerEdit)
            End Get
        End Property

        Public ReadOnly Property LookAndFeel() As DevExpress.LookAndFeel.UserLookAndFeel
            Get
                Return _item.LookAndFeel
            End Get
        End Property

        Public Overridable ReadOnly Property PaintStyle() As ViewStyle
            Get
                Return _item.Style
            End Get
        End Property

        Public Overrides ReadOnly Property Style() As ViewStyle
            Get
                Return _item.Style
            End Get
        End Property

        Public Overridable ReadOnly Property Format() As FormatInfo
            Get
                Return _item.DisplayFormat
            End Get
        End Property

        ''' <summary>Whether the editor is drawn enabled.</summary>
        Public ReadOnly Property Enabled() As Boolean
            Get
                Return State <> ObjectState.Disabled AndAlso _item.Enabled
            End Get
        End Property

        Public Property FillBackground() As Boolean
            Get
                Return _fillBackground
            End Get
            Set(ByVal value As Boolean)
                _fillBackground = value
            End Set
        End Property

        Public Property IsPrinting() As Boolean
            Get
                Return _isPrinting
            End Get
            Set(ByVal value As Boolean)
                _isPrinting = value
            End Set
        End Property

        Public ReadOnly Property DisplayText() As String
            Get
                Return If(fDisplayText, String.Empty)
            End Get
        End Property

        Public Overridable Property EditValue() As Object
            Get
                Return fEditValue
            End Get
            Set(ByVal value As Object)
                fEditValue = value
                OnEditValueChanged()
            End Set
        End Property

        Protected Overridable Sub OnEditValueChanged()
            fDisplayText = GetDisplayText()
        End Sub

        Public Overrides Sub Reset()
            MyBase.Reset()
            If _item Is Nothing Then Return
            fEditValue = Nothing
            fDisplayText = String.Empty
        End Sub

        Public Overridable Sub Clear()
        End Sub

        ''' <summary>What the point hits: the editor, or nothing outside it.</summary>
        Public Overridable Function CalcHitInfo(ByVal pt As Point) As EditHitInfo
            Return New EditHitInfo(Bounds.Contains(pt), pt)
        End Function

        Public Overridable ReadOnly Property IsSupportFastViewInfo() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overridable ReadOnly Property DefaultAllowDrawFocusRect() As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property AllowDrawFocusRect() As Boolean
            Get
                Return DefaultAllowDrawFocusRect
            End Get
        End Property

        ''' <summary>Whether the focus rectangle is drawn now (the editor has the focus).</summary>
        Public Overridable ReadOnly Property DrawFocusRect() As Boolean
            Get
                Return OwnerEdit IsNot Nothing AndAlso _item.AllowFocused AndAlso OwnerEdit.EditorContainsFocus
            End Get
        End Property

        Public Overridable ReadOnly Property AllowDrawContent() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>Takes what the view info shows from the editor.</summary>
        Protected Overridable Sub UpdateFromEditor()
            If OwnerEdit IsNot Nothing Then UpdateEditValue()
        End Sub

        ''' <summary>Takes the edit value from the editor.</summary>
        Protected Overridable Sub UpdateEditValue()
            fEditValue = OwnerEdit.EditValue
        End Sub

        Public Overrides Sub CalcViewInfo(ByVal g As Graphics)
            Dim bounds As Rectangle = If(OwnerControl Is Nothing, Me.Bounds, OwnerControl.ClientRectangle)
            Dim buttons As MouseButtons = Control.MouseButtons
            ReCalcViewInfoCore(g, buttons, MousePosition, bounds)
        End Sub

        ''' <summary>Lays the editor out in bounds.</summary>
        Protected Overridable Sub ReCalcViewInfoCore(ByVal g As Graphics, ByVal buttons As MouseButtons, ByVal mousePosition As Point, ByVal bounds As Rectangle)
            GInfo.AddGraphics(g)
            Try
                Me.MousePosition = mousePosition
                UpdatePainters()
                Clear()
                UpdateFromEditor()
                CalcConstants()
                Me.Bounds = bounds
                CalcRects()
                If OwnerControl IsNot Nothing Then UpdateObjectState()
                IsReady = True
            Finally
                GInfo.ReleaseGraphics()
            End Try
        End Sub

        Protected Overridable Sub CalcConstants()
            OnEditValueChanged()
        End Sub

        Protected Overrides Function GetBorderPainter() As BorderPainter
            If _item.BorderStyle = BorderStyles.NoBorder Then Return New EmptyBorderPainter()
            Return New BorderPainter()
        End Function

        Protected Overridable Function CalcContentSize(ByVal g As Graphics) As Size
            GInfo.AddGraphics(g)
            Try
                Dim text As SizeF = PaintStyle.CalcTextSize(GInfo.Graphics, If(DisplayText.Length > 0, DisplayText, "Wg"), 0)
                Return New Size(CInt(Math.Ceiling(text.Width)), CInt(Math.Ceiling(text.Height)))
            Finally
                GInfo.ReleaseGraphics()
            End Try
        End Function

        Public Overrides Function CalcBestFit(ByVal g As Graphics) As Size
            Dim content As Size = CalcContentSize(g)
            Return BorderPainter.CalcBoundsByClientRectangle(New BorderObjectInfoArgs(Nothing, New Rectangle(Point.Empty, content), Nothing)).Size
        End Function

        Public Overridable Sub Offset(ByVal x As Integer, ByVal y As Integer)
            Dim b As Rectangle = Bounds
            b.Offset(x, y)
            Bounds = b
            fClientRect.Offset(x, y)
            fContentRect.Offset(x, y)
            fFocusRect.Offset(x, y)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Drawing

    ''' <summary>Draws an editor: its border and content, the border last unless the editor says otherwise.</summary>
    Public Class BaseEditPainter
        Inherits BaseControlPainter

        Public Overrides Sub Draw(ByVal info As ControlGraphicsInfoArgs)
            Dim vi As BaseEditViewInfo = TryCast(info.ViewInfo, BaseEditViewInfo)
            If vi IsNot Nothing AndAlso vi.FillBackground Then vi.PaintStyle.FillRectangle(info.Graphics, info.Bounds)
            If IsDrawBorderLast(info) Then
                DrawContent(info)
                DrawBorder(info)
            Else
                DrawBorder(info)
                DrawContent(info)
            End If
        End Sub

        Protected Overridable Function IsDrawBorderLast(ByVal info As ControlGraphicsInfoArgs) As Boolean
            Return True
        End Function

        Protected Overrides Sub DrawContent(ByVal info As ControlGraphicsInfoArgs)
            DrawFocusRect(info)
        End Sub

        Protected Overridable Sub DrawFocusRect(ByVal info As ControlGraphicsInfoArgs)
            Dim vi As BaseEditViewInfo = TryCast(info.ViewInfo, BaseEditViewInfo)
            If vi Is Nothing OrElse Not vi.AllowDrawFocusRect OrElse Not vi.DrawFocusRect OrElse vi.FocusRect.IsEmpty Then Return
            ControlPaint.DrawFocusRectangle(info.Graphics, vi.FocusRect)
        End Sub

        ''' <summary>Whether r lies wholly inside container.</summary>
        Protected Shared Function CheckRectangle(ByVal container As Rectangle, ByVal r As Rectangle) As Boolean
            Return container.Contains(r)
        End Function

        ''' <summary>The part of r inside container.</summary>
        Protected Shared Function UpdateRectangle(ByVal container As Rectangle, ByVal r As Rectangle) As Rectangle
            Return Rectangle.Intersect(container, r)
        End Function

        ''' <summary>Draws a frame of the given width inside r.</summary>
        Protected Sub DrawRectangle(ByVal info As ControlGraphicsInfoArgs, ByVal brush As Brush, ByVal r As Rectangle, ByVal width As Integer)
            info.Graphics.FillRectangle(brush, r.X, r.Y, r.Width, width)
            info.Graphics.FillRectangle(brush, r.X, r.Bottom - width, r.Width, width)
            info.Graphics.FillRectangle(brush, r.X, r.Y, width, r.Height)
            info.Graphics.FillRectangle(brush, r.Right - width, r.Y, width, r.Height)
        End Sub
    End Class

End Namespace
