' Stand-in for the other vendor's date calendar control base and image combo box core (DevExpress.XtraEditors:
' Controls.DateEditCalendarBase, the date hit types, the scroll arrow painter and args, the image combo box's
' repository item, items and view info, the text/glyph draw modes, and BorderHelper). Written from Infragistics'
' WinControls.vb, the one caller: the calendar holds the edited date and its Today and Clear buttons; the image
' combo box shows an item's image from the editor's image list beside its text.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.Utils.Drawing

    ''' <summary>Whether an editor shows its item's text, its glyph, or both.</summary>
    Public Enum TextGlyphDrawModeEnum
        Text = 0
        Glyph = 1
        TextGlyph = 2
    End Enum

End Namespace

Namespace DevExpress.XtraEditors.ViewInfo

    ''' <summary>What a point of the date calendar lies on.</summary>
    Public Enum DateEditHitInfoType
        Unknown = 0
        DecMonth = 1
        EditMonth = 2
        IncMonth = 3
        DecYear = 4
        IncYear = 5
        MonthNumber = 6
        EditYear = 7
    End Enum

    ''' <summary>A scroll arrow to draw: where, in which state, pointing which way.</summary>
    Public Class ScrollBarArrowArgs
        Inherits ObjectInfoArgs
        Private _scrollButton As ScrollButton

        Public Sub New(ByVal cache As GraphicsCache, ByVal bounds As Rectangle, ByVal state As ObjectState, ByVal scrollButton As ScrollButton)
            MyBase.New(cache, bounds, state)
            _scrollButton = scrollButton
        End Sub

        Public Property ScrollButton() As ScrollButton
            Get
                Return _scrollButton
            End Get
            Set(ByVal value As ScrollButton)
                _scrollButton = value
            End Set
        End Property
    End Class

    ''' <summary>Draws a scroll arrow button.</summary>
    Public Class ScrollBarArrowPainter
        Inherits ObjectPainter

        Public Overrides Sub DrawObject(ByVal e As ObjectInfoArgs)
            Dim args As ScrollBarArrowArgs = TryCast(e, ScrollBarArrowArgs)
            If args Is Nothing OrElse e.Graphics Is Nothing OrElse e.Bounds.Width <= 0 OrElse e.Bounds.Height <= 0 Then Return
            ControlPaint.DrawScrollButton(e.Graphics, e.Bounds, args.ScrollButton, If(e.State = ObjectState.Pressed, ButtonState.Pushed, ButtonState.Flat))
        End Sub
    End Class

    ''' <summary>The image combo box's layout: the text area, and the image of the item for the edit value.</summary>
    Public Class ImageComboBoxEditViewInfo
        Inherits ComboBoxViewInfo

        Public Sub New(ByVal item As RepositoryItem)
            MyBase.New(item)
        End Sub

        Public Shadows ReadOnly Property Item() As RepositoryItemImageComboBox
            Get
                Return TryCast(MyBase.Item, RepositoryItemImageComboBox)
            End Get
        End Property

        Public ReadOnly Property GlyphDrawMode() As TextGlyphDrawModeEnum
            Get
                Return TextGlyphDrawModeEnum.TextGlyph
            End Get
        End Property

        Public ReadOnly Property GlyphAlignment() As HorzAlignment
            Get
                Return If(Item Is Nothing, HorzAlignment.Near, Item.GlyphAlignment)
            End Get
        End Property

        Public ReadOnly Property Images() As ImageList
            Get
                Return If(Item Is Nothing, Nothing, Item.SmallImages)
            End Get
        End Property

        Public ReadOnly Property ImageIndex() As Integer
            Get
                If Item Is Nothing Then Return -1
                Dim comboItem As ImageComboBoxItem = Item.Items.GetItem(EditValue)
                Return If(comboItem Is Nothing, -1, comboItem.ImageIndex)
            End Get
        End Property

        Public ReadOnly Property ImageSize() As Size
            Get
                Return If(Images Is Nothing, Size.Empty, Images.ImageSize)
            End Get
        End Property

        Public ReadOnly Property IsExistImage() As Boolean
            Get
                Return Images IsNot Nothing AndAlso ImageIndex >= 0 AndAlso ImageIndex < Images.Images.Count
            End Get
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Controls

    ''' <summary>An image combo box item: the value it stands for, its text and its image index.</summary>
    Public Class ImageComboBoxItem
        Private _description As String
        Private _value As Object
        Private _imageIndex As Integer

        Public Sub New(ByVal description As String, ByVal value As Object, ByVal imageIndex As Integer)
            _description = description
            _value = value
            _imageIndex = imageIndex
        End Sub

        Public ReadOnly Property Description() As String
            Get
                Return _description
            End Get
        End Property

        Public ReadOnly Property Value() As Object
            Get
                Return _value
            End Get
        End Property

        Public ReadOnly Property ImageIndex() As Integer
            Get
                Return _imageIndex
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return _description
        End Function
    End Class

    ''' <summary>The items of an image combo box; an item is found by the value it stands for.</summary>
    Public Class ImageComboBoxItemCollection
        Inherits ComboBoxItemCollection

        Public Sub New(ByVal properties As RepositoryItemImageComboBox)
            MyBase.New(properties)
        End Sub

        Public Function GetItem(ByVal value As Object) As ImageComboBoxItem
            For Each item As Object In Me
                Dim comboItem As ImageComboBoxItem = TryCast(item, ImageComboBoxItem)
                If comboItem IsNot Nothing AndAlso Object.Equals(comboItem.Value, value) Then Return comboItem
            Next
            Return Nothing
        End Function

        Public Function Contains(ByVal item As Object) As Boolean
            Return List.Contains(item)
        End Function
    End Class

    ''' <summary>The calendar a date editor drops down: the edited date, with Today and Clear buttons below.</summary>
    <ToolboxItem(False)> _
    Public Class DateEditCalendarBase
        Inherits Control
        Private _lookAndFeel As New UserLookAndFeel()
        Private _borderStyle As BorderStyles = BorderStyles.Default
        Private _buttonsStyle As BorderStyles = BorderStyles.Default
        Private _todayButton As New SimpleButton()
        Private _clearButton As New SimpleButton()
        Private _showToday As Boolean = True
        Private _showClear As Boolean = True
        Private _showWeekNumbers As Boolean
        Private _editDate As Object
        Private _headerStyle As New ViewStyle("Header")
        Private _calendarStyle As New ViewStyle("Calendar")

        Public ReadOnly Property LookAndFeel() As UserLookAndFeel
            Get
                Return _lookAndFeel
            End Get
        End Property

        Public Property BorderStyle() As BorderStyles
            Get
                Return _borderStyle
            End Get
            Set(ByVal value As BorderStyles)
                _borderStyle = value
            End Set
        End Property

        Public ReadOnly Property TodayButton() As SimpleButton
            Get
                Return _todayButton
            End Get
        End Property

        Public ReadOnly Property ClearButton() As SimpleButton
            Get
                Return _clearButton
            End Get
        End Property

        Public Overridable Property ShowTodayButton() As Boolean
            Get
                Return _showToday
            End Get
            Set(ByVal value As Boolean)
                _showToday = value
            End Set
        End Property

        Public Overridable Property ShowClearButton() As Boolean
            Get
                Return _showClear
            End Get
            Set(ByVal value As Boolean)
                _showClear = value
            End Set
        End Property

        Public Overridable Property ButtonsStyle() As BorderStyles
            Get
                Return _buttonsStyle
            End Get
            Set(ByVal value As BorderStyles)
                _buttonsStyle = value
            End Set
        End Property

        Public Overridable Property ShowWeekNumbers() As Boolean
            Get
                Return _showWeekNumbers
            End Get
            Set(ByVal value As Boolean)
                _showWeekNumbers = value
            End Set
        End Property

        Protected Friend Overridable ReadOnly Property HeaderStyleCore() As ViewStyle
            Get
                Return _headerStyle
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property CalendarStyleCore() As ViewStyle
            Get
                Return _calendarStyle
            End Get
        End Property

        ''' <summary>The date shown (Nothing: none).</summary>
        Public Property EditDate() As Object
            Get
                Return _editDate
            End Get
            Set(ByVal value As Object)
                _editDate = value
                Invalidate()
            End Set
        End Property

        ''' <summary>Puts the Today and Clear buttons on the calendar.</summary>
        Protected Sub Init()
            _todayButton.Text = "Today"
            _clearButton.Text = "Clear"
            AddHandler _todayButton.Click, Sub(s, e) EditDate = DateTime.Today
            AddHandler _clearButton.Click, Sub(s, e) EditDate = Nothing
            Controls.Add(_todayButton)
            Controls.Add(_clearButton)
            UpdateButtons()
        End Sub

        ''' <summary>Shows the buttons the calendar asks for, side by side along its bottom.</summary>
        Protected Overridable Sub UpdateButtons()
            _todayButton.Visible = ShowTodayButton
            _clearButton.Visible = ShowClearButton
            Dim x As Integer = 4
            For Each button As SimpleButton In New SimpleButton() {_todayButton, _clearButton}
                If Not button.Visible Then Continue For
                button.SetBounds(x, Math.Max(0, Height - 27), 70, 23)
                x += 74
            Next
        End Sub

        Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
            MyBase.OnSizeChanged(e)
            UpdateButtons()
        End Sub
    End Class

    ''' <summary>The border painter for a border style in a look and feel.</summary>
    Public NotInheritable Class BorderHelper
        Private Sub New()
        End Sub

        Public Shared Function GetPainter(ByVal style As BorderStyles, ByVal lookAndFeel As UserLookAndFeel) As BorderPainter
            Return New BorderPainter()
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Repository

    ''' <summary>An image combo box's settings: its items and the image lists their image indexes pick from.</summary>
    Public Class RepositoryItemImageComboBox
        Inherits RepositoryItemComboBox
        Private _smallImages As ImageList
        Private _largeImages As ImageList
        Private _glyphAlignment As HorzAlignment = HorzAlignment.Near

        Public Overrides ReadOnly Property EditorTypeName() As String
            Get
                Return "ImageComboBoxEdit"
            End Get
        End Property

        Protected Overrides Function CreateItemCollection() As ComboBoxItemCollection
            Return New ImageComboBoxItemCollection(Me)
        End Function

        Public Shadows ReadOnly Property Items() As ImageComboBoxItemCollection
            Get
                Return CType(MyBase.Items, ImageComboBoxItemCollection)
            End Get
        End Property

        Public Property SmallImages() As ImageList
            Get
                Return _smallImages
            End Get
            Set(ByVal value As ImageList)
                _smallImages = value
                OnPropertiesChanged()
            End Set
        End Property

        Public Property LargeImages() As ImageList
            Get
                Return _largeImages
            End Get
            Set(ByVal value As ImageList)
                _largeImages = value
            End Set
        End Property

        Public Property GlyphAlignment() As HorzAlignment
            Get
                Return _glyphAlignment
            End Get
            Set(ByVal value As HorzAlignment)
                _glyphAlignment = value
                OnPropertiesChanged()
            End Set
        End Property
    End Class

End Namespace
