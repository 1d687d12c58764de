' Stand-in for the other vendor's color editor parts that Infragistics' ColorEdit.vb (RepositoryItemColorEdit, ColorEdit)
' and PopupColorEditForm.vb build on (DevExpress.XtraEditors.Popup: ColorCellsControl, the grid of standard and
' custom colors, with its view info; ColorListBox, the list of web or system colors, with its view info;
' EnterColorEventArgs; Controls.ColorText; the popup form's focus and click members; the look and feel's
' parent). Written from the callers in Infragistics' DevExpress folder.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.XtraEditors.ListControls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.ViewInfo

Namespace DevExpress.XtraEditors.Controls

    ''' <summary>How a color is shown as text: its ARGB number (Native) or its name.</summary>
    Public Enum ColorText
        Native = 0
        [Integer] = 1
    End Enum

End Namespace

Namespace DevExpress.LookAndFeel

    Partial Public Class UserLookAndFeel
        Private _parent As UserLookAndFeel

        ''' <summary>The look and feel in force: the parent's when this one follows a parent.</summary>
        Public ReadOnly Property ActiveLookAndFeel() As UserLookAndFeel
            Get
                If _parent IsNot Nothing Then Return _parent.ActiveLookAndFeel
                Return Me
            End Get
        End Property

        ''' <summary>The look and feel this one follows.</summary>
        Public Property ParentLookAndFeel() As UserLookAndFeel
            Get
                Return _parent
            End Get
            Set(ByVal value As UserLookAndFeel)
                If value Is Me Then Return
                _parent = value
            End Set
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Repository

    Partial Public Class RepositoryItem
        Private _propertyStore As New Hashtable()

        ''' <summary>Values kept for the editor between uses of its popup.</summary>
        Public ReadOnly Property PropertyStore() As Hashtable
            Get
                Return _propertyStore
            End Get
        End Property

        ''' <summary>Whether FormatEditValue handlers are asked for the shown value.</summary>
        Protected Overridable ReadOnly Property AllowFormatEditValue() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>Whether ParseEditValue handlers are asked for an entered value.</summary>
        Protected Overridable ReadOnly Property AllowParseEditValue() As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Popup

    Partial Public Class PopupBaseForm

        ''' <summary>Whether a click on control (outside the popup) leaves the popup open.</summary>
        Public Overridable Function AllowMouseClick(ByVal control As Control, ByVal mousePosition As Point) As Boolean
            Return control IsNot Nothing AndAlso (control Is Me OrElse Contains(control))
        End Function

        Public Overridable ReadOnly Property FormContainsFocus() As Boolean
            Get
                Return ContainsFocus
            End Get
        End Property

        ''' <summary>The control the popup hosts (it takes the keys first).</summary>
        Protected Overridable ReadOnly Property EmbeddedControl() As Control
            Get
                Return Nothing
            End Get
        End Property
    End Class

    Public Class EnterColorEventArgs
        Inherits EventArgs
        Private _color As Color

        Public Sub New(ByVal color As Color)
            _color = color
        End Sub

        Public ReadOnly Property Color() As Color
            Get
                Return _color
            End Get
        End Property
    End Class

    Public Delegate Sub EnterColorEventHandler(ByVal sender As Object, ByVal e As EnterColorEventArgs)

    ''' <summary>The grid of 48 standard and 16 custom colors: 8 by 8 cells.</summary>
    Public Class ColorCellsControlViewInfo
        Inherits BaseControlViewInfo
        Public Const CellSize As Integer = 18
        Public Const CellGap As Integer = 4
        Private Shared ReadOnly _cellColors As Color() = CreateCellColors()
        Private _customColors As Color()
        Private _selectedCellIndex As Integer = -1
        Private _cellBorderPainter As New BorderPainter()

        Public Sub New(ByVal owner As ColorCellsControl)
            MyBase.New(owner)
        End Sub

        Private Shared Function CreateCellColors() As Color()
            Dim list As New List(Of Color)()
            For Each value As Integer In New Integer() {&HFFFFFF, &HFFC0C0, &HFFE0C0, &HFFFFC0, &HC0FFC0, &HC0FFFF, &HC0C0FF, &HFFC0FF, _
                                                       &HE0E0E0, &HFF8080, &HFFC080, &HFFFF80, &H80FF80, &H80FFFF, &H8080FF, &HFF80FF, _
                                                       &HC0C0C0, &HFF0000, &HFF8000, &HFFFF00, &HFF00, &HFFFF, &HFF, &HFF00FF, _
                                                       &H808080, &HC00000, &HC04000, &HC0C000, &HC000, &HC0C0, &HC0, &HC000C0, _
                                                       &H404040, &H800000, &H804000, &H808000, &H8000, &H8080, &H80, &H800080, _
                                                       &H0, &H400000, &H804040, &H404000, &H4000, &H4040, &H40, &H400040}
                list.Add(Color.FromArgb(255, Color.FromArgb(value)))
            Next
            Return list.ToArray()
        End Function

        Public Shared ReadOnly Property CellColors() As Color()
            Get
                Return _cellColors
            End Get
        End Property

        Public Shared ReadOnly Property BestSize() As Size
            Get
                Return New Size(8 * (CellSize + CellGap) + CellGap, 8 * (CellSize + CellGap) + CellGap)
            End Get
        End Property

        Public Property CustomColors() As Color()
            Get
                Return _customColors
            End Get
            Set(ByVal value As Color())
                _customColors = value
            End Set
        End Property

        Public Property SelectedCellIndex() As Integer
            Get
                Return _selectedCellIndex
            End Get
            Set(ByVal value As Integer)
                _selectedCellIndex = value
            End Set
        End Property

        Public ReadOnly Property CellBorderPainter() As BorderPainter
            Get
                Return _cellBorderPainter
            End Get
        End Property

        Public Function GetCellRect(ByVal index As Integer) As Rectangle
            Return New Rectangle(CellGap + (index Mod 8) * (CellSize + CellGap), CellGap + (index \ 8) * (CellSize + CellGap), CellSize, CellSize)
        End Function

        Public Function GetCellColor(ByVal index As Integer) As Color
            If index < _cellColors.Length Then Return _cellColors(index)
            Dim custom As Integer = index - _cellColors.Length
            If _customColors Is Nothing OrElse custom >= _customColors.Length OrElse _customColors(custom).IsEmpty Then Return Color.White
            Return _customColors(custom)
        End Function

        Public Function GetCellIndex(ByVal pt As Point) As Integer
            For i As Integer = 0 To 63
                If GetCellRect(i).Contains(pt) Then Return i
            Next
            Return -1
        End Function

        Protected Overrides Function GetBorderPainter() As BorderPainter
            Return New EmptyBorderPainter()
        End Function
    End Class

    ''' <summary>A grid of color cells; a click or Enter on a cell enters its color.</summary>
    Public Class ColorCellsControl
        Inherits BaseControl
        Private _viewInfo As ColorCellsControlViewInfo
        Private _painter As New ColorCellsControlPainter()
        Private _properties As RepositoryItemColorEdit
        Private _lockFocus As Boolean

        Public Event EnterColor As EnterColorEventHandler

        Public Sub New()
            _viewInfo = New ColorCellsControlViewInfo(Me)
            Size = ColorCellsControlViewInfo.BestSize
        End Sub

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

        Public Property Properties() As RepositoryItemColorEdit
            Get
                Return _properties
            End Get
            Set(ByVal value As RepositoryItemColorEdit)
                _properties = value
            End Set
        End Property

        ''' <summary>Whether the popup keeps the focus (while a custom color is chosen).</summary>
        Public Property LockFocus() As Boolean
            Get
                Return _lockFocus
            End Get
            Set(ByVal value As Boolean)
                _lockFocus = value
            End Set
        End Property

        Public Property SelectedCellIndex() As Integer
            Get
                Return _viewInfo.SelectedCellIndex
            End Get
            Set(ByVal value As Integer)
                _viewInfo.SelectedCellIndex = Math.Max(-1, Math.Min(63, value))
                Invalidate()
            End Set
        End Property

        Protected Overridable Sub OnEnterColor(ByVal color As Color)
            RaiseEvent EnterColor(Me, New EnterColorEventArgs(color))
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If e.Button <> MouseButtons.Left Then Return
            Dim index As Integer = _viewInfo.GetCellIndex(e.Location)
            If index < 0 Then Return
            SelectedCellIndex = index
            OnEnterColor(_viewInfo.GetCellColor(index))
        End Sub

        ''' <summary>Arrows move the selected cell; Enter enters its color.</summary>
        Public Sub ProcessKeyDown(ByVal e As KeyEventArgs)
            Dim index As Integer = Math.Max(0, SelectedCellIndex)
            Select Case e.KeyCode
                Case Keys.Left : SelectedCellIndex = Math.Max(0, index - 1)
                Case Keys.Right : SelectedCellIndex = Math.Min(63, index + 1)
                Case Keys.Up : If index >= 8 Then SelectedCellIndex = index - 8
                Case Keys.Down : If index < 56 Then SelectedCellIndex = index + 8
                Case Keys.Enter : OnEnterColor(_viewInfo.GetCellColor(index))
                Case Else : Return
            End Select
            e.Handled = True
        End Sub
    End Class

    ''' <summary>The view info of a color list: the web and system colors it lists.</summary>
    Public Class ColorListBoxViewInfo
        Inherits BaseListBoxViewInfo
        Private Shared _webColors As Object()
        Private Shared _systemColors As Object()

        Public Sub New(ByVal owner As ColorListBox)
            MyBase.New(owner)
        End Sub

        ''' <summary>The named web colors (not the system ones), each boxed as a Color.</summary>
        Public Shared ReadOnly Property WebColors() As Object()
            Get
                If _webColors Is Nothing Then
                    Dim list As New List(Of Object)()
                    For Each known As KnownColor In [Enum].GetValues(GetType(KnownColor))
                        Dim c As Color = Color.FromKnownColor(known)
                        If Not c.IsSystemColor AndAlso c.A = 255 Then list.Add(c)
                    Next
                    _webColors = list.ToArray()
                End If
                Return _webColors
            End Get
        End Property

        ''' <summary>The system colors, each boxed as a Color.</summary>
        Public Shared ReadOnly Property SystemColors() As Object()
            Get
                If _systemColors Is Nothing Then
                    Dim list As New List(Of Object)()
                    For Each known As KnownColor In [Enum].GetValues(GetType(KnownColor))
                        Dim c As Color = Color.FromKnownColor(known)
                        If c.IsSystemColor Then list.Add(c)
                    Next
                    _systemColors = list.ToArray()
                End If
                Return _systemColors
            End Get
        End Property

        ''' <summary>The height nearest to height that shows whole items.</summary>
        Public Function GetNearestBestClientHeight(ByVal height As Integer) As Integer
            Dim itemHeight As Integer = Math.Max(1, OwnerControl.ItemHeight)
            Return Math.Max(itemHeight, (height \ itemHeight) * itemHeight) + 2
        End Function
    End Class

    ''' <summary>A list of colors, each drawn as a swatch and its name; a click or Enter enters it.</summary>
    Public Class ColorListBox
        Inherits ListBoxControl

        Public Event EnterColor As EnterColorEventHandler

        Protected Overrides Function CreateViewInfo() As BaseStyleControlViewInfo
            Return New ColorListBoxViewInfo(Me)
        End Function

        Protected Friend Shadows ReadOnly Property ViewInfo() As ColorListBoxViewInfo
            Get
                Return TryCast(MyBase.ViewInfo, ColorListBoxViewInfo)
            End Get
        End Property

        Public Overrides Function GetItemText(ByVal index As Integer) As String
            Dim value As Object = GetItemValue(index)
            If TypeOf value Is Color Then Return CType(value, Color).Name
            Return MyBase.GetItemText(index)
        End Function

        Protected Friend Overrides Sub RaiseDrawItem(ByVal e As ListBoxDrawItemEventArgs)
            MyBase.RaiseDrawItem(e)
            If e.Handled OrElse Not TypeOf e.Item Is Color Then Return
            Dim selected As Boolean = (e.State And DrawItemState.Selected) <> 0
            e.Graphics.FillRectangle(If(selected, SystemBrushes.Highlight, SystemBrushes.Window), e.Bounds)
            Dim swatch As New Rectangle(e.Bounds.X + 2, e.Bounds.Y + 2, 20, Math.Max(2, e.Bounds.Height - 4))
            Using brush As New SolidBrush(CType(e.Item, Color))
                e.Graphics.FillRectangle(brush, swatch)
            End Using
            e.Graphics.DrawRectangle(SystemPens.WindowText, swatch)
            TextRenderer.DrawText(e.Graphics, GetItemText(e.Index), Font, Rectangle.FromLTRB(swatch.Right + 4, e.Bounds.Y, e.Bounds.Right, e.Bounds.Bottom), If(selected, SystemColors.HighlightText, SystemColors.WindowText), TextFormatFlags.VerticalCenter Or TextFormatFlags.Left)
            e.Handled = True
        End Sub

        Protected Overridable Sub OnEnterColor(ByVal color As Color)
            RaiseEvent EnterColor(Me, New EnterColorEventArgs(color))
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If e.Button = MouseButtons.Left AndAlso TypeOf SelectedItem Is Color Then OnEnterColor(CType(SelectedItem, Color))
        End Sub

        ''' <summary>Arrows move the selection; Enter enters the selected color.</summary>
        Public Sub ProcessKeyDown(ByVal e As KeyEventArgs)
            If e.KeyCode = Keys.Enter Then
                If TypeOf SelectedItem Is Color Then OnEnterColor(CType(SelectedItem, Color))
                e.Handled = True
                Return
            End If
            OnKeyDown(e)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraTab

    Partial Public Class XtraTabControl

        ''' <summary>The control's size for a page client size (the header strip and frame added).</summary>
        Public Function CalcSizeByPageClient(ByVal pageClient As Size) As Size
            Return New Size(pageClient.Width + 2, pageClient.Height + Font.Height + 8 + 2)
        End Function
    End Class

    Partial Public Class XtraTabPageCollection

        Public Sub AddRange(ByVal pages As XtraTabPage())
            For Each page As XtraTabPage In pages
                Add(page)
            Next
        End Sub
    End Class

End Namespace
