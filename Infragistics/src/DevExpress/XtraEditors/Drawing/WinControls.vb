' Paints and hit-tests a date-picking calendar, and draws an image combo box editor and its popup
' list with a glyph beside each item's text. DateEditPainter measures header titles and the
' clear/today buttons into a DateEditInfoArgs. That object's MinClientSize, FullButtonsHeight and
' MonthNumbersRect then feed back into the base calendar layout and the drawing of the underline
' and header arrows. DateEditCalendar takes its button, week-number and style settings from a
' RepositoryItemDateEdit. ImageComboBoxEdit unwraps ImageComboBoxItem values, opens a popup form
' whose list box draws images from the item's image lists, and ImageComboBoxEditPainter draws the
' selected glyph inside the editor.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.ViewInfo

Namespace DevExpress.XtraEditors.Drawing
    ''' <summary>
    ''' Calendar painter that adds a month/year header with four scroll arrows, and an optional
    ''' strip of clear/today buttons under an underline.
    ''' </summary>
    Public Class DateEditPainter
        Inherits DevExpress.XtraEditors.Calendar.CalendarBasePainter
        Private fCalendar As DevExpress.XtraEditors.Controls.DateEditCalendarBase
        ''' <summary>
        ''' When False, CalcFirstVisibleDate skips the base computation, so whatever first visible
        ''' date the info already holds is kept.
        ''' </summary>
        Public CalcCurrentMonth As Boolean
        ''' <summary>
        ''' The calendar must not be Nothing, because its LookAndFeel is read before the base
        ''' constructor runs. fCalendar is assigned only after the base constructor returns, so
        ''' Calendar is still Nothing during it.
        ''' </summary>
        Public Sub New(ByVal calendar As DevExpress.XtraEditors.Controls.DateEditCalendarBase)
            MyBase.New(calendar.LookAndFeel)
            Me.fCalendar = calendar
            ' Stored in the protected field so the overridable ArrowPainter property can hand it
            ' out or a subclass can replace it.
            fArrowPainter = New DevExpress.XtraEditors.ViewInfo.ScrollBarArrowPainter()
            CalcCurrentMonth = True
        End Sub
        Public ReadOnly Property Calendar() As DevExpress.XtraEditors.Controls.DateEditCalendarBase
            Get
                Return fCalendar
            End Get
        End Property
        Protected Overridable ReadOnly Property ArrowPainter() As DevExpress.Utils.Drawing.ObjectPainter
            Get
                Return fArrowPainter
            End Get
        End Property
        Protected fArrowPainter As DevExpress.XtraEditors.ViewInfo.ScrollBarArrowPainter
        ''' <summary>
        ''' Button sizes are settled before the base bounds are computed, because MinClientSize adds
        ''' FullButtonsHeight, which depends on TodayButtonSize. IsReady is set only after the
        ''' layout has finished.
        ''' </summary>
        Public Overrides Function CalcObjectBounds(e As DevExpress.Utils.Drawing.ObjectInfoArgs) As System.Drawing.Rectangle
            Dim info As DateEditInfoArgs = TryCast(e, DateEditInfoArgs)
            CalcButtonSize(info)
            Dim result As Rectangle = MyBase.CalcObjectBounds(e)
            info.IsReady = True
            Return result
        End Function
        Protected Overrides Function CreateBorderPainter() As DevExpress.Utils.Drawing.BorderPainter
            ' Covers calls made while fCalendar is still unassigned, by falling back to the base
            ' border painter.
            If Calendar Is Nothing Then Return MyBase.CreateBorderPainter()
            Return BorderHelper.GetPainter(Calendar.BorderStyle, LookAndFeel)
        End Function
        ''' <summary>
        ''' Title widths are measured only while they are still zero, so each info object measures
        ''' them once. The year width uses the year of Date.MaxValue in the current format, plus 4
        ''' pixels. The month width is the widest month name plus 4; for example, names measuring
        ''' 40, 55 and 62 pixels give 66.
        ''' </summary>
        Protected Overrides Sub CalcElementSize(info As DevExpress.XtraEditors.Calendar.CalendarObjectInfoArgs)
            MyBase.CalcElementSize(info)
            Dim dinfo As DateEditInfoArgs = TryCast(info, DateEditInfoArgs)
            If dinfo.YearTitleWidth = 0 Then
                dinfo.YearTitleWidth = dinfo.HeaderStyle.CalcTextSize(dinfo.Graphics, Date.MaxValue.ToString("yyyy", dinfo.DateFormat), 0).ToSize.Width + 4
            End If
            If dinfo.MonthTitleWidth = 0 Then
                Dim i As Integer
                For i = 0 To dinfo.DateFormat.MonthNames.Length - 1
                    dinfo.MonthTitleWidth = Math.Max(dinfo.MonthTitleWidth, dinfo.HeaderStyle.CalcTextSize(dinfo.Graphics, dinfo.DateFormat.MonthNames(i), 0).ToSize.Width + 4)
                Next i
            End If
            CalcButtonSize(dinfo)
        End Sub
        ''' <summary>
        ''' Each button is measured only while its size is empty. Both buttons then get one shared
        ''' size: the larger width and height of the two, with the width at least 70. For example,
        ''' clear 50x20 and today 64x22 both become 70x22. Because the sizes are no longer empty
        ''' afterwards, the second call during layout reuses them without measuring again.
        ''' </summary>
        Protected Overridable Sub CalcButtonSize(ByVal args As DateEditInfoArgs)
            If args.ClearButtonSize.IsEmpty Then args.ClearButtonSize = args.Calendar.ClearButton.CalcBestFit(args.Graphics)
            If args.TodayButtonSize.IsEmpty Then args.TodayButtonSize = args.Calendar.TodayButton.CalcBestFit(args.Graphics)
            Dim sz As Size = New Size(Math.Max(args.ClearButtonSize.Width, args.TodayButtonSize.Width), Math.Max(args.ClearButtonSize.Height, args.TodayButtonSize.Height))
            sz.Width = Math.Max(sz.Width, 70)
            args.ClearButtonSize = sz
            args.TodayButtonSize = sz
        End Sub
        Protected Overrides Sub CalcFirstVisibleDate(info As DevExpress.XtraEditors.Calendar.CalendarObjectInfoArgs)
            If CalcCurrentMonth Then MyBase.CalcFirstVisibleDate(info)
        End Sub
        ''' <summary>
        ''' The underline sits at the top of the button strip, i.e. content top plus minimum height
        ''' minus the strip height. For example, 0 + 200 - 31 gives 160. It is skipped when neither
        ''' button is shown, since FullButtonsHeight would then be 0.
        ''' </summary>
        Protected Overrides Sub DrawContent(info As DevExpress.XtraEditors.Calendar.CalendarObjectInfoArgs)
            MyBase.DrawContent(info)
            Dim dinfo As DateEditInfoArgs = TryCast(info, DateEditInfoArgs)
            If dinfo.Calendar.ShowClearButton OrElse dinfo.Calendar.ShowTodayButton Then
                DrawUnderline(dinfo, dinfo.Content.Top + dinfo.MinClientSize.Height - dinfo.FullButtonsHeight)
            End If
        End Sub
        ''' <summary>
        ''' Month and year text go into the EditMonth and EditYear rectangles. One arrow args object
        ''' is reused for all four arrows. The decrement arrows are drawn pointing left, and the
        ''' direction is switched to Right before the two increment arrows, so this order of
        ''' assignments matters. Every arrow is drawn in the Normal state.
        ''' </summary>
        Protected Overrides Sub DrawHeader(ByVal info As DevExpress.XtraEditors.Calendar.CalendarObjectInfoArgs)
            DrawHeaderButton(info)
            Dim dinfo As DateEditInfoArgs = TryCast(info, DateEditInfoArgs)
            dinfo.HeaderStyle.DrawString(dinfo.Graphics, dinfo.EditDate.ToString("MMMM", dinfo.DateFormat), dinfo.EditMonth)
            dinfo.HeaderStyle.DrawString(dinfo.Graphics, dinfo.EditDate.ToString("yyyy", dinfo.DateFormat), dinfo.EditYear)
            Dim args As New DevExpress.XtraEditors.ViewInfo.ScrollBarArrowArgs(dinfo.Cache, dinfo.DecMonth, DevExpress.Utils.Drawing.ObjectState.Normal, System.Windows.Forms.ScrollButton.Left)
            ArrowPainter.DrawObject(args)
            args.Bounds = dinfo.DecYear
            ArrowPainter.DrawObject(args)
            args.Bounds = dinfo.IncMonth
            args.ScrollButton = System.Windows.Forms.ScrollButton.Right
            ArrowPainter.DrawObject(args)
            args.Bounds = dinfo.IncYear
            ArrowPainter.DrawObject(args)
        End Sub
    End Class
End Namespace
Namespace DevExpress.XtraEditors.ViewInfo
    ''' <summary>
    ''' Result of a hit test: which header part or day was hit, the date under the point, and the
    ''' tested point.
    ''' </summary>
    Public Class DateEditHitInfo
        Private fInfoType As DateEditHitInfoType
        Private fHitDate As DateTime
        Private fPt As Point
        ''' <summary>
        ''' Clear resets the point to Point.Empty, so it has to run before the point is stored.
        ''' </summary>
        Public Sub New(ByVal pt As Point)
            Clear()
            Me.fPt = pt
        End Sub
        ''' <summary>
        ''' Restores the "nothing hit" state: Unknown type, the calendar's invalid date and an empty
        ''' point.
        ''' </summary>
        Public Sub Clear()
            fInfoType = DateEditHitInfoType.Unknown
            fHitDate = DevExpress.XtraEditors.Calendar.CalendarObjectInfoArgs.InvalidDate
            fPt = Point.Empty
        End Sub
        Public Property InfoType() As DateEditHitInfoType
            Get
                Return fInfoType
            End Get
            Set(ByVal Value As DateEditHitInfoType)
                fInfoType = Value
            End Set
        End Property
        Public Property HitDate() As Date
            Get
                Return fHitDate
            End Get
            Set(ByVal Value As Date)
                fHitDate = Value
            End Set
        End Property
        Public ReadOnly Property Pt() As Point
            Get
                Return Me.fPt
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Layout and measurement state for one calendar paint. It is shared between the painter, which
    ''' fills in the widths and button sizes, and hit testing, which reads the header rectangles.
    ''' </summary>
    Public Class DateEditInfoArgs
        Inherits DevExpress.XtraEditors.Calendar.CalendarObjectInfoArgs
        Private fCalendar As DevExpress.XtraEditors.Controls.DateEditCalendarBase
        Private fTodayButtonSize As Size
        Private fClearButtonSize As Size

        ''' <summary>
        ''' Header hot zones for the arrows and the month/year text. While they are empty they
        ''' contain no point, so hit tests fall through to the day grid.
        ''' </summary>
        Public DecMonth, IncMonth, DecYear, IncYear, EditMonth, EditYear As Rectangle
        ''' <summary>
        ''' Zero means not yet measured; CalcElementSize fills this in.
        ''' </summary>
        Public YearTitleWidth As Integer
        ''' <summary>
        ''' Zero means not yet measured; CalcElementSize sets it to the widest month name plus 4.
        ''' </summary>
        Public MonthTitleWidth As Integer
        Public Sub New(ByVal calendar As DevExpress.XtraEditors.Controls.DateEditCalendarBase)
            Me.fCalendar = calendar
            ' Copied once here, so a later change to the calendar's setting is not seen by this
            ' object.
            Me.ShowWeekNumbers = calendar.ShowWeekNumbers
            Me.fClearButtonSize = Size.Empty
            Me.fTodayButtonSize = Size.Empty
            Me.EditYear = Rectangle.Empty
            Me.EditMonth = Rectangle.Empty
            Me.IncYear = Rectangle.Empty
            Me.DecYear = Rectangle.Empty
            Me.IncMonth = Rectangle.Empty
            Me.DecMonth = Rectangle.Empty
            Me.MonthTitleWidth = 0
            Me.YearTitleWidth = 0
            Me.fIsReady = False
        End Sub
        ''' <summary>
        ''' Rectangles are checked in a fixed order, and the first one containing the point wins.
        ''' Failing all of them, the point counts as a day only if GetDateByPoint reports no error;
        ''' otherwise it is Unknown.
        ''' </summary>
        Public Overridable Function GetInfoTypeByPoint(ByVal pt As Point) As DateEditHitInfoType
            If DecMonth.Contains(pt) Then Return DateEditHitInfoType.DecMonth
            If EditMonth.Contains(pt) Then Return DateEditHitInfoType.EditMonth
            If IncMonth.Contains(pt) Then Return DateEditHitInfoType.IncMonth
            If DecYear.Contains(pt) Then Return DateEditHitInfoType.DecYear
            If IncYear.Contains(pt) Then Return DateEditHitInfoType.IncYear
            If EditYear.Contains(pt) Then Return DateEditHitInfoType.EditYear
            Dim err As Boolean = False
            GetDateByPoint(pt, err)
            If Not err Then Return DateEditHitInfoType.MonthNumber
            Return DateEditHitInfoType.Unknown
        End Function
        ''' <summary>
        ''' For day hits the date is looked up a second time, and an error from that lookup
        ''' downgrades the result to Unknown.
        ''' </summary>
        Public Overridable Function GetHitInfo(ByVal pt As Point) As DateEditHitInfo
            Dim info As New DateEditHitInfo(pt)
            info.InfoType = GetInfoTypeByPoint(pt)
            If info.InfoType = DateEditHitInfoType.MonthNumber Then
                Dim err As Boolean = False
                info.HitDate = GetDateByPoint(pt, err)
                If err Then info.InfoType = DateEditHitInfoType.Unknown
            End If
            Return info
        End Function
        Public Overrides ReadOnly Property MinClientSize() As System.Drawing.Size
            Get
                ' Width grows to fit the header when it is wider than the day grid; height grows
                ' by the button strip, or by 0 when no button is shown.
                Return New Size(Math.Max(MyBase.MinClientSize.Width, FullHeaderWidth), MyBase.MinClientSize.Height + FullButtonsHeight)
            End Get
        End Property
        ''' <summary>
        ''' Example: UnderlineHeight 1, button height 22 and TextIndent 2 give 1 + 22 + 8 = 31. Only
        ''' the today button's height is used, which CalcButtonSize makes equal to the clear
        ''' button's.
        ''' </summary>
        Public Overridable ReadOnly Property FullButtonsHeight() As Integer
            Get
                If Not Calendar.ShowClearButton AndAlso Not Calendar.ShowTodayButton Then Return 0
                Return UnderlineHeight + fTodayButtonSize.Height + 4 * TextIndent
            End Get
        End Property
        ''' <summary>
        ''' Both titles plus four header text heights plus one indent. For example, 40 + 66 + 4*14 +
        ''' 2 = 164.
        ''' </summary>
        Public Overridable ReadOnly Property FullHeaderWidth() As Integer
            Get
                Return YearTitleWidth + MonthTitleWidth + 4 * HeaderTextHeight + TextIndent
            End Get
        End Property
        Public Property TodayButtonSize() As Size
            Get
                Return fTodayButtonSize
            End Get
            Set(ByVal Value As Size)
                fTodayButtonSize = Value
            End Set
        End Property
        Public Property ClearButtonSize() As Size
            Get
                Return fClearButtonSize
            End Get
            Set(ByVal Value As Size)
                fClearButtonSize = Value
            End Set
        End Property
        ''' <summary>
        ''' Becomes True at the end of DateEditPainter.CalcObjectBounds.
        ''' </summary>
        Protected fIsReady As Boolean
        Public Property IsReady() As Boolean
            Get
                Return fIsReady
            End Get
            Set(ByVal Value As Boolean)
                fIsReady = Value
            End Set
        End Property
        Public ReadOnly Property Calendar() As DevExpress.XtraEditors.Controls.DateEditCalendarBase
            Get
                Return fCalendar
            End Get
        End Property
        ''' <summary>
        ''' Returns -10000 when no button is shown, placing the panel far outside any drawn area.
        ''' Otherwise the panel starts below the day grid, past the underline and three indents.
        ''' </summary>
        Public Overridable ReadOnly Property ButtonPanelTop() As Integer
            Get
                If Not Calendar.ShowClearButton AndAlso Not Calendar.ShowTodayButton Then Return -10000
                Return MonthNumbersRect.Bottom + UnderlineHeight + 3 * TextIndent
            End Get
        End Property
        ''' <summary>
        ''' When the header is wider than the base grid, the grid shifts right by half the
        ''' difference to stay centred. For example, header 164 and grid 150 shift it by 7.
        ''' </summary>
        Public Overrides ReadOnly Property MonthNumbersRect() As Rectangle
            Get
                Dim rect As Rectangle = MyBase.MonthNumbersRect
                If MyBase.MinClientSize.Width < FullHeaderWidth Then
                    rect.X += (FullHeaderWidth - MyBase.MinClientSize.Width) \ 2
                End If
                Return rect
            End Get
        End Property
    End Class
End Namespace
Namespace DevExpress.XtraEditors.Controls
    ''' <summary>
    ''' Calendar whose show-button, week-number and button-style getters always read the repository
    ''' item. Their setters store into the base class, which these getters do not read back.
    ''' </summary>
    Public Class DateEditCalendar
        Inherits DevExpress.XtraEditors.Controls.DateEditCalendarBase

        ''' <summary>
        ''' The item is stored first, because every overridden getter here dereferences Properties,
        ''' and Init and the EditDate assignment follow. Look-and-feel is parented to the item's
        ''' before Init.
        ''' </summary>
        Public Sub New(ByVal item As RepositoryItemDateEdit, ByVal editDate As Object)
            Me.item = item
            Me.LookAndFeel.ParentLookAndFeel = item.LookAndFeel
            Init()
            Me.EditDate = editDate
        End Sub

        Private item As RepositoryItemDateEdit
        Public ReadOnly Property Properties() As RepositoryItemDateEdit
            Get
                Return item
            End Get
        End Property
        Public Overrides Property ShowTodayButton As Boolean
            Get
                Return Properties.ShowToday
            End Get
            Set(ByVal value As Boolean)
                MyBase.ShowTodayButton = value
            End Set
        End Property
        Public Overrides Property ShowClearButton As Boolean
            Get
                Return Properties.ShowClear
            End Get
            Set(ByVal value As Boolean)
                MyBase.ShowClearButton = value
            End Set
        End Property
        Public Overrides Property ButtonsStyle() As BorderStyles
            Get
                Return Properties.ButtonsStyle
            End Get
            Set(ByVal value As BorderStyles)
                MyBase.ButtonsStyle = value
            End Set
        End Property
        Public Overrides Property ShowWeekNumbers() As Boolean
            Get
                Return Properties.ShowWeekNumbers
            End Get
            Set(ByVal value As Boolean)
                MyBase.ShowWeekNumbers = value
            End Set
        End Property
        ''' <summary>
        ''' Both buttons are parented to the item's look-and-feel before the base update runs.
        ''' </summary>
        Protected Overrides Sub UpdateButtons()
            TodayButton.LookAndFeel.ParentLookAndFeel = Properties.LookAndFeel
            ClearButton.LookAndFeel.ParentLookAndFeel = Properties.LookAndFeel
            MyBase.UpdateButtons()
        End Sub
        ''' <summary>
        ''' Header and calendar styles come from the repository item's popup styles rather than from
        ''' the control.
        ''' </summary>
        Protected Friend Overrides ReadOnly Property HeaderStyleCore() As DevExpress.Utils.ViewStyle
            Get
                Return Properties.PopupHeaderStyle
            End Get
        End Property
        Protected Friend Overrides ReadOnly Property CalendarStyleCore() As DevExpress.Utils.ViewStyle
            Get
                Return Properties.PopupCalendarStyle
            End Get
        End Property
    End Class
End Namespace
Namespace DevExpress.XtraEditors
    ''' <summary>
    ''' Combo box editor whose items are ImageComboBoxItem objects; the edit value holds an item's
    ''' Value, not the item itself.
    ''' </summary>
    Public Class ImageComboBoxEdit
        Inherits ComboBoxEdit
        <System.ComponentModel.DescriptionAttribute("Gets the class name of the current editor.")> _
        Public Overrides ReadOnly Property EditorTypeName() As String
            Get
                Return "ImageComboBoxEdit"
            End Get
        End Property
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), System.ComponentModel.Description("Gets settings specific to the image combo box editor."), System.ComponentModel.Category("Properties")> _
        Public Shadows ReadOnly Property Properties() As DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox
            Get
                ' TryCast yields Nothing if the base properties are of another repository type.
                Return TryCast(MyBase.Properties, DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox)
            End Get
        End Property
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), System.ComponentModel.Browsable(False)> _
        <System.Obsolete("You should use the EditValue property")> _
        Public Overridable Property Value() As Object
            Get
                Return Me.EditValue
            End Get
            Set(ByVal value As Object)
                Me.EditValue = value
            End Set
        End Property
        ''' <summary>
        ''' The popup uses a list box that draws item images.
        ''' </summary>
        Protected Overrides Function CreatePopupForm() As DevExpress.XtraEditors.Popup.PopupBaseForm
            Return New DevExpress.XtraEditors.Popup.PopupImageComboBoxEditListBoxForm(Me)
        End Function

#Region "public item's properties"
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overrides Property SelectedItem() As Object
            Get
                ' Maps the stored value back to its item through the item collection.
                Return Properties.Items.GetItem(EditValue)
            End Get
            Set(ByVal value As Object)
                ' Nothing clears the value. A value not in Items, or not an ImageComboBoxItem,
                ' leaves EditValue unchanged.
                If value Is Nothing Then
                    ' single selection combo
                    EditValue = Nothing
                    Return
                End If
                If Properties.Items.Contains(value) Then
                    Dim [item] As DevExpress.XtraEditors.Controls.ImageComboBoxItem = TryCast(value, DevExpress.XtraEditors.Controls.ImageComboBoxItem)
                    If [item] IsNot Nothing Then
                        ' single selection combo
                        EditValue = item.Value
                    End If
                End If

            End Set
        End Property
        <Browsable(False)> _
        Public Overrides Property EditValue() As Object
            Get
                Return MyBase.EditValue
            End Get
            Set(ByVal value As Object)
                ' While loading, the value is stored as given, without unwrapping.
                If IsLoading Then
                    MyBase.EditValue = value
                    Return
                End If
                Dim currVal As Object = value
                Dim [item] As DevExpress.XtraEditors.Controls.ImageComboBoxItem = TryCast(currVal, DevExpress.XtraEditors.Controls.ImageComboBoxItem)
                ' An item is replaced by its Value. For example, assigning an item whose Value is
                ' 5 stores 5. Any other object is stored unchanged.
                If [item] IsNot Nothing Then
                    ' single selection combo
                    currVal = item.Value
                    MyBase.EditValue = currVal
                    Return
                End If
                MyBase.EditValue = currVal
            End Set
        End Property
#End Region
        Public Sub New()
            MyBase.New()
        End Sub
    End Class
End Namespace
Namespace DevExpress.XtraEditors.Drawing
    ''' <summary>
    ''' Button-edit painter that draws the current item's image after the base content.
    ''' </summary>
    Public Class ImageComboBoxEditPainter
        Inherits ButtonEditPainter
        Protected Overrides Sub DrawContent(ByVal info As ControlGraphicsInfoArgs)
            MyBase.DrawContent(info)
            DrawGlyph(info)
        End Sub
        ''' <summary>
        ''' Nothing is drawn in text-only mode or when the text editor is hidden.
        ''' </summary>
        Protected Overridable Sub DrawGlyph(ByVal info As ControlGraphicsInfoArgs)
            Dim viewInfo As ImageComboBoxEditViewInfo = TryCast(info.ViewInfo, ImageComboBoxEditViewInfo)
            Dim glyphDrawMode As DevExpress.Utils.Drawing.TextGlyphDrawModeEnum = viewInfo.GlyphDrawMode
            If glyphDrawMode = DevExpress.Utils.Drawing.TextGlyphDrawModeEnum.Text OrElse viewInfo.Item.TextEditStyle = TextEditStyles.HideTextEditor Then
                Return
            End If
            ' The glyph rectangle starts at the content rectangle's left, the client rectangle's
            ' top, and the image size.
            Dim rect As Rectangle = viewInfo.ContentRect
            rect.Y = viewInfo.ClientRect.Y
            rect.Size = viewInfo.ImageSize
            ' Glyph-only mode centres the image horizontally; for example, content width 100 and
            ' image width 16 give X + 42. Otherwise Far alignment moves it to the right edge.
            If glyphDrawMode = DevExpress.Utils.Drawing.TextGlyphDrawModeEnum.Glyph Then
                rect.X += (viewInfo.ContentRect.Width - viewInfo.ImageSize.Width) \ 2
            Else
                If viewInfo.GlyphAlignment = DevExpress.Utils.HorzAlignment.Far Then
                    rect.X = viewInfo.ContentRect.Right - rect.Width
                End If
            End If
            ' Centres the image vertically in the client area; for example, height 20 and image 16
            ' give Y + 2.
            rect.Y += (viewInfo.ClientRect.Height - viewInfo.ImageSize.Height) \ 2
            ' The image is drawn only if one exists and CheckRectangle accepts it against the
            ' client area, dimmed when the state is Disabled. Otherwise the area may be filled
            ' with the background brush.
            If viewInfo.IsExistImage AndAlso CheckRectangle(viewInfo.ClientRect, rect) Then
                info.Cache.Paint.DrawImage(info, viewInfo.Images, viewInfo.ImageIndex, rect, viewInfo.State <> DevExpress.Utils.Drawing.ObjectState.Disabled)
            Else
                If viewInfo.FillBackground Then
                    info.Cache.Paint.FillRectangle(info.Graphics, viewInfo.PaintStyle.BackBrush, UpdateRectangle(viewInfo.ClientRect, rect))
                End If
            End If
        End Sub
        Public Sub New()
            MyBase.New()
        End Sub
    End Class
End Namespace
Namespace DevExpress.XtraEditors.Popup
    ''' <summary>
    ''' Popup form that swaps in the image-drawing list box.
    ''' </summary>
    Public Class PopupImageComboBoxEditListBoxForm
        Inherits PopupListBoxForm
        Public Sub New(ByVal ownerEdit As ComboBoxEdit)
            MyBase.New(ownerEdit)
        End Sub

        Protected Overrides Function CreateListBox() As PopupListBox
            Return New PopupImageComboBoxEditListBox(Me)
        End Function
    End Class
    <ToolboxItem(False)> _
    Public Class PopupImageComboBoxEditListBox
        Inherits PopupListBox

        ''' <summary>
        ''' Gap in pixels between glyph and text, also added to every measured item width.
        ''' </summary>
        Private Const TextGlyphIndent As Integer = 4
        Public Sub New(ByVal ownerForm As PopupListBoxForm)
            MyBase.New(ownerForm)
            ' Raises the item height so images fit.
            Me.ItemHeight = CheckMinItemSize(Me.ItemHeight)
        End Sub
        Public Shadows ReadOnly Property OwnerEdit() As ImageComboBoxEdit
            Get
                Return TryCast(MyBase.OwnerEdit, ImageComboBoxEdit)
            End Get
        End Property
        Public Shadows ReadOnly Property Properties() As DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox
            Get
                Return TryCast(MyBase.Properties, DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox)
            End Get
        End Property
        ''' <summary>
        ''' Large images take priority; small images are used only when no large list is set.
        ''' </summary>
        Public Overridable ReadOnly Property Images() As ImageList
            Get
                If Properties.LargeImages IsNot Nothing Then Return Properties.LargeImages
                Return Properties.SmallImages
            End Get
        End Property
        ''' <summary>
        ''' Items are at least the image height plus 2; for example, 16-pixel images give at least
        ''' 18.
        ''' </summary>
        Protected Overrides Function CheckMinItemSize(ByVal arg As Integer) As Integer
            arg = MyBase.CheckMinItemSize(arg)
            If Me.Images IsNot Nothing Then
                arg = Math.Max(Images.ImageSize.Height + 2, arg)
            End If
            Return arg
        End Function
        ''' <summary>
        ''' Adds the image width when a non-empty list exists, and always adds the indent. For
        ''' example, base 60 and 16-pixel images give 80, or 64 without images.
        ''' </summary>
        Public Overrides Function CalcItemWidth(ByVal gInfo As DevExpress.Utils.Drawing.GraphicsInfo, ByVal item As Object) As Integer
            Dim res As Integer = MyBase.CalcItemWidth(gInfo, item)
            Dim list As ImageList = Images
            If list IsNot Nothing Then
                If Not list.ImageSize.IsEmpty Then
                    res += list.ImageSize.Width
                End If
            End If
            Return res + TextGlyphIndent
        End Function
        ''' <summary>
        ''' The background is painted first and returns the text brush. The text area is then the
        ''' bounds shrunk by 2 horizontally and 1 vertically. For example, bounds 0,0,120,20 give
        ''' 2,1,116,18. A 16-pixel image there sits at Y 2, and with Near alignment the text starts
        ''' at X 22 with width 96.
        ''' </summary>
        Protected Overrides Sub DrawComboItem(ByVal e As ListBoxDrawItemEventArgs)

            Dim foreBrush As Brush = Me.DrawItemBackground(e)
            Dim [item] As DevExpress.XtraEditors.Controls.ImageComboBoxItem = TryCast(e.Item, DevExpress.XtraEditors.Controls.ImageComboBoxItem)
            Dim r As Rectangle = Rectangle.Inflate(e.Bounds, -2, -1)
            Dim rImage As Rectangle = Rectangle.Empty

            Dim list As ImageList = Images
            If list IsNot Nothing Then
                If Not list.ImageSize.IsEmpty Then
                    rImage.Size = list.ImageSize
                    rImage.Y = r.Y + (r.Height - rImage.Size.Height) \ 2
                    rImage.X = r.X
                    If Me.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near Then
                        r.X += rImage.Size.Width + TextGlyphIndent
                    Else
                        ' With any alignment other than Near, the image goes to the right edge and
                        ' the text keeps its left edge.
                        rImage.X = r.Right - rImage.Size.Width
                    End If
                    r.Width -= rImage.Size.Width + TextGlyphIndent
                    ' The image is drawn only when the item's index lies within the list; the text
                    ' area is narrowed even when no image is drawn.
                    If [item] IsNot Nothing AndAlso [item].ImageIndex >= 0 AndAlso [item].ImageIndex < list.Images.Count Then
                        Using cache As New DevExpress.Utils.Drawing.GraphicsCache(e.Graphics)
                            Dim ee As New DevExpress.Utils.Drawing.GraphicsInfoArgs(cache, Rectangle.Empty)
                            DevExpress.Utils.Paint.XPaint.Graphics.DrawImage(ee, list, [item].ImageIndex, rImage, True)
                        End Using
                    End If
                End If
            End If
            Style.DrawString(e.Graphics, Me.GetItemText(e.Index), r, foreBrush)
            ' Marks the item as fully drawn here.
            e.Handled = True
        End Sub
        ''' <summary>
        ''' Near here, which puts images before the text; subclasses may override this.
        ''' </summary>
        Public Overridable ReadOnly Property GlyphAlignment() As DevExpress.Utils.HorzAlignment
            Get
                Return DevExpress.Utils.HorzAlignment.Near
            End Get
        End Property
    End Class
End Namespace
Namespace DevExpress.XtraEditors.Repository
    ''' <summary>
    ''' Obsolete alias kept for compatibility; it adds nothing to RepositoryItemImageComboBox.
    ''' </summary>
    <Obsolete("You should use the 'RepositoryItemImageComboBox' control instead of 'RepositoryItemImageComboBox'")> _
    Public Class RepositoryItemPickImage
        Inherits RepositoryItemImageComboBox
        Public Sub New()
            MyBase.New()
        End Sub

    End Class
End Namespace
Namespace DevExpress.XtraEditors
    ''' <summary>
    ''' Obsolete alias of ImageComboBoxEdit, hidden from the toolbox; it adds no behaviour.
    ''' </summary>
    <ToolboxItem(False), Obsolete("You should use the 'ImageComboBoxEdit' control instead of 'PickImage'")> _
    Public Class PickImage
        Inherits ImageComboBoxEdit
        Public Sub New()
            MyBase.New()
        End Sub
    End Class
End Namespace
