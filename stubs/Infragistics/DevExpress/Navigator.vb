' Stand-in for the other vendor's navigator core that Infragistics' DataNavigator, ControlNavigator, their button sets
' and NavigatorObjects.vb build on (DevExpress.XtraEditors: NavigatorBase, a strip of record buttons with a
' "Record n of m" text; NavigatorButtonsBase and its view info; NavigatorButton; NavigatorButtonCollectionBase;
' DataNavigatorButtons, which move a CurrencyManager; the owner and navigatable-control interfaces;
' DevExpress.XtraEditors.NavigatorButtons: the button helpers; Controls.ExceptionEventArgs). Elements paint
' plainly. Written from the callers in Infragistics' DevExpress folder.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.XtraEditors.NavigatorButtons
Imports DevExpress.XtraEditors.ViewInfo

Namespace DevExpress.XtraEditors.Controls

    Public Enum ExceptionMode
        DisplayError = 0
        ThrowException = 1
        NoAction = 2
        Ignore = 3
    End Enum

    ''' <summary>An error an editor met, and what is to be done about it.</summary>
    Public Class ExceptionEventArgs
        Inherits EventArgs
        Private _errorText As String
        Private _windowCaption As String
        Private _exception As Exception
        Private _exceptionMode As ExceptionMode

        Public Sub New(ByVal errorText As String, ByVal windowCaption As String, ByVal exception As Exception, ByVal exceptionMode As ExceptionMode)
            _errorText = errorText
            _windowCaption = windowCaption
            _exception = exception
            _exceptionMode = exceptionMode
        End Sub

        Public Property ErrorText() As String
            Get
                Return _errorText
            End Get
            Set(ByVal value As String)
                _errorText = value
            End Set
        End Property

        Public Property WindowCaption() As String
            Get
                Return _windowCaption
            End Get
            Set(ByVal value As String)
                _windowCaption = value
            End Set
        End Property

        Public ReadOnly Property Exception() As Exception
            Get
                Return _exception
            End Get
        End Property

        Public Property ExceptionMode() As ExceptionMode
            Get
                Return _exceptionMode
            End Get
            Set(ByVal value As ExceptionMode)
                _exceptionMode = value
            End Set
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraEditors

    Public Enum NavigatorButtonType
        First = 0
        PrevPage = 1
        Prev = 2
        [Next] = 3
        NextPage = 4
        Last = 5
        Append = 6
        Remove = 7
        Edit = 8
        EndEdit = 9
        CancelEdit = 10
    End Enum

    ''' <summary>The control a navigator's buttons belong to: its records and button style.</summary>
    Public Interface INavigatorOwner
        ReadOnly Property OwnerControl() As Control
        ReadOnly Property ButtonStyle() As BorderStyles
        ReadOnly Property RecordCount() As Integer
        ReadOnly Property CurrentRecordIndex() As Integer
    End Interface

    ''' <summary>A navigator over a data source's currency manager.</summary>
    Public Interface IDataNavigatorOwner
        ReadOnly Property CurrencyManager() As CurrencyManager
    End Interface

    ''' <summary>A control whose records a ControlNavigator moves through.</summary>
    Public Interface INavigatableControl
        ReadOnly Property RecordCount() As Integer
        ReadOnly Property Position() As Integer
        Sub AddNavigator(ByVal owner As INavigatorOwner)
        Sub RemoveNavigator(ByVal owner As INavigatorOwner)
        Function IsActionEnabled(ByVal type As NavigatorButtonType) As Boolean
        Sub DoAction(ByVal type As NavigatorButtonType)
    End Interface

    Public Interface IGetNavigatableControl
        ReadOnly Property Control() As INavigatableControl
    End Interface

    ''' <summary>A navigator button: its kind, whether it is on, its image and hint.</summary>
    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class NavigatorButton
        Private _helper As NavigatorButtonHelper
        Private _enabled As Boolean = True
        Private _visible As Boolean = True
        Private _imageIndex As Integer = -1
        Private _hint As String

        Public Sub New(ByVal helper As NavigatorButtonHelper)
            _helper = helper
        End Sub

        Public ReadOnly Property ButtonType() As NavigatorButtonType
            Get
                Return _helper.ButtonType
            End Get
        End Property

        <DefaultValue(True)> _
        Public Property Enabled() As Boolean
            Get
                Return _enabled
            End Get
            Set(ByVal value As Boolean)
                If _enabled = value Then Return
                _enabled = value
                _helper.Buttons.LayoutChanged()
            End Set
        End Property

        <DefaultValue(True)> _
        Public Property Visible() As Boolean
            Get
                Return _visible
            End Get
            Set(ByVal value As Boolean)
                If _visible = value Then Return
                _visible = value
                _helper.Buttons.LayoutChanged()
            End Set
        End Property

        <DefaultValue(-1)> _
        Public Property ImageIndex() As Integer
            Get
                Return _imageIndex
            End Get
            Set(ByVal value As Integer)
                _imageIndex = value
                _helper.Buttons.LayoutChanged()
            End Set
        End Property

        Public Property Hint() As String
            Get
                If _hint Is Nothing Then Return _helper.DefaultHint
                Return _hint
            End Get
            Set(ByVal value As String)
                _hint = value
            End Set
        End Property

        ''' <summary>Whether the button can act now (there is a record to move to, etc.).</summary>
        Public ReadOnly Property DefaultEnabled() As Boolean
            Get
                Return _helper.IsEnabled
            End Get
        End Property

        ''' <summary>The button's image in the default image list.</summary>
        Public ReadOnly Property DefaultIndex() As Integer
            Get
                Return CInt(ButtonType)
            End Get
        End Property

        Public ReadOnly Property ShouldSerialize() As Boolean
            Get
                Return Not _enabled OrElse Not _visible OrElse _imageIndex <> -1 OrElse _hint IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property Helper() As NavigatorButtonHelper
            Get
                Return _helper
            End Get
        End Property

        Public Sub DoClick()
            If _enabled AndAlso DefaultEnabled Then _helper.DoClick()
        End Sub
    End Class

    ''' <summary>A navigator's button helpers, in display order.</summary>
    Public MustInherit Class NavigatorButtonCollectionBase
        Inherits CollectionBase

        Public Sub New(ByVal buttons As NavigatorButtonsBase)
            CreateButtons(buttons)
        End Sub

        Protected MustOverride Sub CreateButtons(ByVal buttons As NavigatorButtonsBase)

        Protected Sub AddButton(ByVal helper As NavigatorButtonHelper)
            List.Add(helper)
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As NavigatorButtonHelper
            Get
                Return CType(List(index), NavigatorButtonHelper)
            End Get
        End Property

        Public Function ButtonByButtonType(ByVal type As NavigatorButtonType) As NavigatorButton
            For Each helper As NavigatorButtonHelper In List
                If helper.ButtonType = type Then Return helper.Button
            Next
            Return Nothing
        End Function
    End Class

    ''' <summary>A navigator's buttons: their style and images, which one is hot or pressed, and their layout.</summary>
    Public MustInherit Class NavigatorButtonsBase
        Private Shared _defaultImageList As ImageList
        Private _owner As INavigatorOwner
        Private _style As New ViewStyle("NavigatorButtons")
        Private _imageList As ImageList
        Private _collection As NavigatorButtonCollectionBase
        Private _viewInfo As NavigatorButtonsViewInfo
        Private _pressed As NavigatorButtonViewInfo
        Private _hottrack As NavigatorButtonViewInfo

        Public Sub New(ByVal owner As INavigatorOwner)
            _owner = owner
            _style.BackColor = SystemColors.Control
            _style.ForeColor = SystemColors.ControlText
            _collection = CreateNavigatorButtonCollection()
            _viewInfo = New NavigatorButtonsViewInfo(Me)
        End Sub

        Protected MustOverride Function CreateNavigatorButtonCollection() As NavigatorButtonCollectionBase

        ''' <summary>The default button images (arrows, plus, minus, pencil, check, cross), drawn once.</summary>
        Public Shared ReadOnly Property DefaultImageList() As ImageList
            Get
                If _defaultImageList Is Nothing Then _defaultImageList = CreateDefaultImages()
                Return _defaultImageList
            End Get
        End Property

        Private Shared Function CreateDefaultImages() As ImageList
            Dim list As New ImageList()
            list.ImageSize = New Size(11, 11)
            For Each type As NavigatorButtonType In [Enum].GetValues(GetType(NavigatorButtonType))
                Dim bmp As New Bitmap(11, 11)
                Using g As Graphics = Graphics.FromImage(bmp)
                    g.Clear(Color.Transparent)
                    Dim b As Brush = Brushes.Black
                    Select Case type
                        Case NavigatorButtonType.First
                            g.FillRectangle(b, 2, 2, 1, 7)
                            g.FillPolygon(b, New Point() {New Point(8, 2), New Point(8, 9), New Point(4, 5)})
                        Case NavigatorButtonType.PrevPage
                            g.FillPolygon(b, New Point() {New Point(5, 2), New Point(5, 9), New Point(1, 5)})
                            g.FillPolygon(b, New Point() {New Point(9, 2), New Point(9, 9), New Point(5, 5)})
                        Case NavigatorButtonType.Prev
                            g.FillPolygon(b, New Point() {New Point(7, 2), New Point(7, 9), New Point(3, 5)})
                        Case NavigatorButtonType.Next
                            g.FillPolygon(b, New Point() {New Point(3, 2), New Point(3, 9), New Point(7, 5)})
                        Case NavigatorButtonType.NextPage
                            g.FillPolygon(b, New Point() {New Point(1, 2), New Point(1, 9), New Point(5, 5)})
                            g.FillPolygon(b, New Point() {New Point(5, 2), New Point(5, 9), New Point(9, 5)})
                        Case NavigatorButtonType.Last
                            g.FillPolygon(b, New Point() {New Point(2, 2), New Point(2, 9), New Point(6, 5)})
                            g.FillRectangle(b, 8, 2, 1, 7)
                        Case NavigatorButtonType.Append
                            g.FillRectangle(b, 5, 1, 1, 9)
                            g.FillRectangle(b, 1, 5, 9, 1)
                        Case NavigatorButtonType.Remove
                            g.FillRectangle(b, 1, 5, 9, 1)
                        Case NavigatorButtonType.Edit
                            g.DrawLine(Pens.Black, 2, 9, 9, 2)
                        Case NavigatorButtonType.EndEdit
                            g.DrawLines(Pens.Black, New Point() {New Point(1, 5), New Point(4, 8), New Point(9, 2)})
                        Case Else
                            g.DrawLine(Pens.Black, 2, 2, 8, 8)
                            g.DrawLine(Pens.Black, 2, 8, 8, 2)
                    End Select
                End Using
                list.Images.Add(bmp)
            Next
            Return list
        End Function

        Public ReadOnly Property Owner() As INavigatorOwner
            Get
                Return _owner
            End Get
        End Property

        Public ReadOnly Property Style() As ViewStyle
            Get
                Return _style
            End Get
        End Property

        <DefaultValue(CType(Nothing, String))> _
        Public Property ImageList() As ImageList
            Get
                Return _imageList
            End Get
            Set(ByVal value As ImageList)
                _imageList = value
                LayoutChanged()
            End Set
        End Property

        Public ReadOnly Property ButtonCollection() As NavigatorButtonCollectionBase
            Get
                Return _collection
            End Get
        End Property

        Public ReadOnly Property ViewInfo() As NavigatorButtonsViewInfo
            Get
                Return _viewInfo
            End Get
        End Property

        Public Function ButtonByButtonType(ByVal type As NavigatorButtonType) As NavigatorButton
            Return _collection.ButtonByButtonType(type)
        End Function

        Public Property PressedButtonViewInfo() As NavigatorButtonViewInfo
            Get
                Return _pressed
            End Get
            Set(ByVal value As NavigatorButtonViewInfo)
                _pressed = value
                _owner.OwnerControl.Invalidate()
            End Set
        End Property

        Public Property HottrackButtonViewInfo() As NavigatorButtonViewInfo
            Get
                Return _hottrack
            End Get
            Set(ByVal value As NavigatorButtonViewInfo)
                If _hottrack Is value Then Return
                _hottrack = value
                _owner.OwnerControl.Invalidate()
            End Set
        End Property

        Public Sub InvalidateButton(ByVal info As NavigatorButtonViewInfo)
            _owner.OwnerControl.Invalidate(info.Bounds)
        End Sub

        ''' <summary>The buttons changed: lays them out again.</summary>
        Public Sub LayoutChanged()
            If _viewInfo IsNot Nothing Then _viewInfo.IsReady = False
            _owner.OwnerControl.Invalidate()
        End Sub

        ''' <summary>The records changed: updates which buttons are on, and the text.</summary>
        Public Overridable Sub UpdateButtonsState()
            LayoutChanged()
        End Sub
    End Class

    ''' <summary>A navigator's buttons over a data source's currency manager.</summary>
    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class DataNavigatorButtons
        Inherits NavigatorButtonsBase
        Private _pageRecordCount As Integer = 10

        Public Sub New(ByVal owner As INavigatorOwner)
            MyBase.New(owner)
        End Sub

        Protected Overrides Function CreateNavigatorButtonCollection() As NavigatorButtonCollectionBase
            Return New DataNavigatorButtonCollection(Me)
        End Function

        Public ReadOnly Property CurrencyManager() As CurrencyManager
            Get
                Dim owner As IDataNavigatorOwner = TryCast(Me.Owner, IDataNavigatorOwner)
                Return If(owner Is Nothing, Nothing, owner.CurrencyManager)
            End Get
        End Property

        ''' <summary>How many records PrevPage and NextPage move.</summary>
        <DefaultValue(10)> _
        Public Property PageRecordCount() As Integer
            Get
                Return _pageRecordCount
            End Get
            Set(ByVal value As Integer)
                _pageRecordCount = Math.Max(1, value)
            End Set
        End Property

        Public Sub CurrencyManagerChanged()
            UpdateButtonsState()
        End Sub

        Public ReadOnly Property First() As NavigatorButton
            Get
                Return ButtonByButtonType(NavigatorButtonType.First)
            End Get
        End Property

        Public ReadOnly Property Prev() As NavigatorButton
            Get
                Return ButtonByButtonType(NavigatorButtonType.Prev)
            End Get
        End Property

        Public ReadOnly Property [Next]() As NavigatorButton
            Get
                Return ButtonByButtonType(NavigatorButtonType.Next)
            End Get
        End Property

        Public ReadOnly Property Last() As NavigatorButton
            Get
                Return ButtonByButtonType(NavigatorButtonType.Last)
            End Get
        End Property

        Public ReadOnly Property Append() As NavigatorButton
            Get
                Return ButtonByButtonType(NavigatorButtonType.Append)
            End Get
        End Property

        Public ReadOnly Property Remove() As NavigatorButton
            Get
                Return ButtonByButtonType(NavigatorButtonType.Remove)
            End Get
        End Property
    End Class

    Public Class DataNavigatorButtonCollection
        Inherits NavigatorButtonCollectionBase

        Public Sub New(ByVal buttons As NavigatorButtonsBase)
            MyBase.New(buttons)
        End Sub

        Protected Overrides Sub CreateButtons(ByVal buttons As NavigatorButtonsBase)
            For Each type As NavigatorButtonType In [Enum].GetValues(GetType(NavigatorButtonType))
                AddButton(New DataNavigatorButtonHelper(buttons, type))
            Next
        End Sub
    End Class

    ''' <summary>A strip of record buttons with the "Record n of m" text, drawn plainly.</summary>
    Public MustInherit Class NavigatorBase
        Inherits BaseControl
        Implements INavigatorOwner
        Private _buttons As NavigatorButtonsBase
        Private _buttonStyle As BorderStyles = BorderStyles.Default
        Private _textVisible As Boolean = True

        Public Event ButtonClick As NavigatorButtonClickEventHandler

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
            _buttons = CreateButtons()
        End Sub

        Protected MustOverride Function CreateButtons() As NavigatorButtonsBase
        Protected MustOverride ReadOnly Property RecordCount() As Integer
        Protected MustOverride ReadOnly Property CurrentRecordIndex() As Integer

        Protected ReadOnly Property ButtonsCore() As NavigatorButtonsBase
            Get
                Return _buttons
            End Get
        End Property

        Public ReadOnly Property Buttons() As NavigatorButtonsBase
            Get
                Return _buttons
            End Get
        End Property

        <DefaultValue(BorderStyles.Default)> _
        Public Property ButtonStyle() As BorderStyles
            Get
                Return _buttonStyle
            End Get
            Set(ByVal value As BorderStyles)
                _buttonStyle = value
                LayoutChanged()
            End Set
        End Property

        <DefaultValue(True)> _
        Public Property TextVisible() As Boolean
            Get
                Return _textVisible
            End Get
            Set(ByVal value As Boolean)
                _textVisible = value
                LayoutChanged()
            End Set
        End Property

        Private ReadOnly Property INavigatorOwner_OwnerControl() As Control Implements INavigatorOwner.OwnerControl
            Get
                Return Me
            End Get
        End Property

        Private ReadOnly Property INavigatorOwner_ButtonStyle() As BorderStyles Implements INavigatorOwner.ButtonStyle
            Get
                Return _buttonStyle
            End Get
        End Property

        Private ReadOnly Property INavigatorOwner_RecordCount() As Integer Implements INavigatorOwner.RecordCount
            Get
                Return RecordCount
            End Get
        End Property

        Private ReadOnly Property INavigatorOwner_CurrentRecordIndex() As Integer Implements INavigatorOwner.CurrentRecordIndex
            Get
                Return CurrentRecordIndex
            End Get
        End Property

        Public Overrides Sub LayoutChanged()
            If _buttons IsNot Nothing Then _buttons.ViewInfo.IsReady = False
            Invalidate()
        End Sub

        Private Sub EnsureLayout()
            If Not _buttons.ViewInfo.IsReady Then _buttons.ViewInfo.Calc(ClientRectangle)
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            EnsureLayout()
            Using cache As New GraphicsCache(e)
                cache.FillRectangle(_buttons.Style.BackColor, ClientRectangle)
                For Each info As NavigatorButtonViewInfo In _buttons.ViewInfo.ButtonViewInfos
                    info.UpdateInfoArgs(cache)
                    info.Painter.DrawObject(info.InfoArgs)
                    If info.ImageList IsNot Nothing AndAlso info.ImageIndex >= 0 AndAlso info.ImageIndex < info.ImageList.Images.Count Then
                        If info.Enabled Then
                            info.ImageList.Draw(e.Graphics, info.ImageLocation, info.ImageIndex)
                        Else
                            ControlPaint.DrawImageDisabled(e.Graphics, info.ImageList.Images(info.ImageIndex), info.ImageLocation.X, info.ImageLocation.Y, _buttons.Style.BackColor)
                        End If
                    End If
                Next
                Dim text As NavigatorTextViewInfo = _buttons.ViewInfo.TextViewInfo
                If _textVisible AndAlso text IsNot Nothing AndAlso Not text.Bounds.IsEmpty Then
                    Using brush As New SolidBrush(_buttons.Style.ForeColor)
                        e.Graphics.DrawString(text.Text, _buttons.Style.Font, brush, text.OffSet.Width, text.OffSet.Height)
                    End Using
                End If
            End Using
        End Sub

        Private Function ButtonAt(ByVal pt As Point) As NavigatorButtonViewInfo
            EnsureLayout()
            For Each info As NavigatorButtonViewInfo In _buttons.ViewInfo.ButtonViewInfos
                If info.Bounds.Contains(pt) Then Return info
            Next
            Return Nothing
        End Function

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            _buttons.HottrackButtonViewInfo = ButtonAt(e.Location)
        End Sub

        Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
            MyBase.OnMouseLeave(e)
            _buttons.HottrackButtonViewInfo = Nothing
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If e.Button <> MouseButtons.Left Then Return
            Dim info As NavigatorButtonViewInfo = ButtonAt(e.Location)
            If info IsNot Nothing AndAlso info.Enabled Then
                _buttons.ViewInfo.FocusedButton = info.Button
                _buttons.HottrackButtonViewInfo = info
                _buttons.PressedButtonViewInfo = info
            End If
        End Sub

        ''' <summary>A release over the pressed button clicks it.</summary>
        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            Dim pressed As NavigatorButtonViewInfo = _buttons.PressedButtonViewInfo
            _buttons.PressedButtonViewInfo = Nothing
            If pressed IsNot Nothing AndAlso pressed Is ButtonAt(e.Location) Then DoButtonClick(pressed.Button)
        End Sub

        ''' <summary>Raises ButtonClick; unless a handler handled it, the button acts.</summary>
        Public Sub DoButtonClick(ByVal button As NavigatorButton)
            Dim args As New NavigatorButtonClickEventArgs(button)
            RaiseEvent ButtonClick(Me, args)
            If Not args.Handled Then button.DoClick()
            _buttons.UpdateButtonsState()
        End Sub

        Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
            MyBase.OnSizeChanged(e)
            LayoutChanged()
        End Sub

        Protected Overrides ReadOnly Property DefaultSize() As Size
            Get
                Return New Size(300, 24)
            End Get
        End Property
    End Class

    Public Class NavigatorButtonClickEventArgs
        Inherits EventArgs
        Private _button As NavigatorButton
        Private _handled As Boolean

        Public Sub New(ByVal button As NavigatorButton)
            _button = button
        End Sub

        Public ReadOnly Property Button() As NavigatorButton
            Get
                Return _button
            End Get
        End Property

        Public Property Handled() As Boolean
            Get
                Return _handled
            End Get
            Set(ByVal value As Boolean)
                _handled = value
            End Set
        End Property
    End Class

    Public Delegate Sub NavigatorButtonClickEventHandler(ByVal sender As Object, ByVal e As NavigatorButtonClickEventArgs)

End Namespace

Namespace DevExpress.XtraEditors.NavigatorButtons

    ''' <summary>What one navigator button does and when it can.</summary>
    Public MustInherit Class NavigatorButtonHelper
        Private _buttons As NavigatorButtonsBase
        Private _button As NavigatorButton

        Public Sub New(ByVal buttons As NavigatorButtonsBase)
            _buttons = buttons
            _button = New NavigatorButton(Me)
        End Sub

        Public ReadOnly Property Buttons() As NavigatorButtonsBase
            Get
                Return _buttons
            End Get
        End Property

        Public ReadOnly Property Button() As NavigatorButton
            Get
                Return _button
            End Get
        End Property

        Public MustOverride ReadOnly Property ButtonType() As NavigatorButtonType
        Public MustOverride ReadOnly Property IsEnabled() As Boolean
        Public MustOverride Sub DoClick()

        Public ReadOnly Property DefaultHint() As String
            Get
                Select Case ButtonType
                    Case NavigatorButtonType.First
                        Return Localizer.Active.GetLocalizedString(StringId.NavigatorFirstButtonHint)
                    Case NavigatorButtonType.PrevPage
                        Return Localizer.Active.GetLocalizedString(StringId.NavigatorPreviousPageButtonHint)
                    Case NavigatorButtonType.Prev
                        Return Localizer.Active.GetLocalizedString(StringId.NavigatorPreviousButtonHint)
                    Case NavigatorButtonType.Next
                        Return Localizer.Active.GetLocalizedString(StringId.NavigatorNextButtonHint)
                    Case NavigatorButtonType.NextPage
                        Return Localizer.Active.GetLocalizedString(StringId.NavigatorNextPageButtonHint)
                    Case NavigatorButtonType.Last
                        Return Localizer.Active.GetLocalizedString(StringId.NavigatorLastButtonHint)
                    Case NavigatorButtonType.Append
                        Return Localizer.Active.GetLocalizedString(StringId.NavigatorAppendButtonHint)
                    Case NavigatorButtonType.Remove
                        Return Localizer.Active.GetLocalizedString(StringId.NavigatorRemoveButtonHint)
                    Case NavigatorButtonType.Edit
                        Return Localizer.Active.GetLocalizedString(StringId.NavigatorEditButtonHint)
                    Case NavigatorButtonType.EndEdit
                        Return Localizer.Active.GetLocalizedString(StringId.NavigatorEndEditButtonHint)
                    Case Else
                        Return Localizer.Active.GetLocalizedString(StringId.NavigatorCancelEditButtonHint)
                End Select
            End Get
        End Property
    End Class

    ''' <summary>A data navigator button: moves, adds, removes or ends/cancels the edit of the currency manager's record.</summary>
    Public Class DataNavigatorButtonHelper
        Inherits NavigatorButtonHelper
        Private _type As NavigatorButtonType

        Public Sub New(ByVal buttons As NavigatorButtonsBase, ByVal type As NavigatorButtonType)
            MyBase.New(buttons)
            _type = type
        End Sub

        Public Overrides ReadOnly Property ButtonType() As NavigatorButtonType
            Get
                Return _type
            End Get
        End Property

        Private ReadOnly Property Manager() As CurrencyManager
            Get
                Return CType(Buttons, DataNavigatorButtons).CurrencyManager
            End Get
        End Property

        Private ReadOnly Property PageSize() As Integer
            Get
                Return CType(Buttons, DataNavigatorButtons).PageRecordCount
            End Get
        End Property

        Public Overrides ReadOnly Property IsEnabled() As Boolean
            Get
                Dim cm As CurrencyManager = Manager
                If cm Is Nothing Then Return False
                Select Case _type
                    Case NavigatorButtonType.First, NavigatorButtonType.PrevPage, NavigatorButtonType.Prev
                        Return cm.Count > 0 AndAlso cm.Position > 0
                    Case NavigatorButtonType.Next, NavigatorButtonType.NextPage, NavigatorButtonType.Last
                        Return cm.Count > 0 AndAlso cm.Position < cm.Count - 1
                    Case NavigatorButtonType.Append
                        Return cm.List IsNot Nothing AndAlso Not cm.List.IsFixedSize AndAlso Not cm.List.IsReadOnly
                    Case NavigatorButtonType.Remove
                        Return cm.Count > 0 AndAlso Not cm.List.IsFixedSize AndAlso Not cm.List.IsReadOnly
                    Case Else
                        Return cm.Count > 0
                End Select
            End Get
        End Property

        Public Overrides Sub DoClick()
            Dim cm As CurrencyManager = Manager
            If cm Is Nothing Then Return
            Select Case _type
                Case NavigatorButtonType.First
                    cm.Position = 0
                Case NavigatorButtonType.PrevPage
                    cm.Position = Math.Max(0, cm.Position - PageSize)
                Case NavigatorButtonType.Prev
                    cm.Position -= 1
                Case NavigatorButtonType.Next
                    cm.Position += 1
                Case NavigatorButtonType.NextPage
                    cm.Position = Math.Min(cm.Count - 1, cm.Position + PageSize)
                Case NavigatorButtonType.Last
                    cm.Position = cm.Count - 1
                Case NavigatorButtonType.Append
                    cm.AddNew()
                Case NavigatorButtonType.Remove
                    cm.RemoveAt(cm.Position)
                Case NavigatorButtonType.Edit
                    Dim editable As IEditableObject = TryCast(cm.Current, IEditableObject)
                    If editable IsNot Nothing Then editable.BeginEdit()
                Case NavigatorButtonType.EndEdit
                    cm.EndCurrentEdit()
                Case NavigatorButtonType.CancelEdit
                    cm.CancelCurrentEdit()
            End Select
        End Sub
    End Class

    ''' <summary>A control navigator button: asks the navigatable control whether it can act, and has it act.</summary>
    Public MustInherit Class ControlNavigatorButtonHelperBase
        Inherits NavigatorButtonHelper

        Public Sub New(ByVal buttons As NavigatorButtonsBase)
            MyBase.New(buttons)
        End Sub

        Private ReadOnly Property Control() As INavigatableControl
            Get
                Return CType(Buttons, ControlNavigatorButtons).Control
            End Get
        End Property

        Public Overrides ReadOnly Property IsEnabled() As Boolean
            Get
                Return Control IsNot Nothing AndAlso Control.IsActionEnabled(ButtonType)
            End Get
        End Property

        Public Overrides Sub DoClick()
            If Control IsNot Nothing Then Control.DoAction(ButtonType)
        End Sub
    End Class

    Public Class ControlNavigatorFirstButtonHelper
        Inherits ControlNavigatorButtonHelperBase
        Public Sub New(ByVal buttons As NavigatorButtonsBase)
            MyBase.New(buttons)
        End Sub
        Public Overrides ReadOnly Property ButtonType() As NavigatorButtonType
            Get
                Return NavigatorButtonType.First
            End Get
        End Property
    End Class

    Public Class ControlNavigatorPrevPageButtonHelper
        Inherits ControlNavigatorButtonHelperBase
        Public Sub New(ByVal buttons As NavigatorButtonsBase)
            MyBase.New(buttons)
        End Sub
        Public Overrides ReadOnly Property ButtonType() As NavigatorButtonType
            Get
                Return NavigatorButtonType.PrevPage
            End Get
        End Property
    End Class

    Public Class ControlNavigatorPrevButtonHelper
        Inherits ControlNavigatorButtonHelperBase
        Public Sub New(ByVal buttons As NavigatorButtonsBase)
            MyBase.New(buttons)
        End Sub
        Public Overrides ReadOnly Property ButtonType() As NavigatorButtonType
            Get
                Return NavigatorButtonType.Prev
            End Get
        End Property
    End Class

    Public Class ControlNavigatorNextButtonHelper
        Inherits ControlNavigatorButtonHelperBase
        Public Sub New(ByVal buttons As NavigatorButtonsBase)
            MyBase.New(buttons)
        End Sub
        Public Overrides ReadOnly Property ButtonType() As NavigatorButtonType
            Get
                Return NavigatorButtonType.Next
            End Get
        End Property
    End Class

    Public Class ControlNavigatorNextPageButtonHelper
        Inherits ControlNavigatorButtonHelperBase
        Public Sub New(ByVal buttons As NavigatorButtonsBase)
            MyBase.New(buttons)
        End Sub
        Public Overrides ReadOnly Property ButtonType() As NavigatorButtonType
            Get
                Return NavigatorButtonType.NextPage
            End Get
        End Property
    End Class

    Public Class ControlNavigatorLastButtonHelper
        Inherits ControlNavigatorButtonHelperBase
        Public Sub New(ByVal buttons As NavigatorButtonsBase)
            MyBase.New(buttons)
        End Sub
        Public Overrides ReadOnly Property ButtonType() As NavigatorButtonType
            Get
                Return NavigatorButtonType.Last
            End Get
        End Property
    End Class

    Public Class ControlNavigatorAddButtonHelper
        Inherits ControlNavigatorButtonHelperBase
        Public Sub New(ByVal buttons As NavigatorButtonsBase)
            MyBase.New(buttons)
        End Sub
        Public Overrides ReadOnly Property ButtonType() As NavigatorButtonType
            Get
                Return NavigatorButtonType.Append
            End Get
        End Property
    End Class

    Public Class ControlNavigatorRemoveButtonHelper
        Inherits ControlNavigatorButtonHelperBase
        Public Sub New(ByVal buttons As NavigatorButtonsBase)
            MyBase.New(buttons)
        End Sub
        Public Overrides ReadOnly Property ButtonType() As NavigatorButtonType
            Get
                Return NavigatorButtonType.Remove
            End Get
        End Property
    End Class

    Public Class ControlNavigatorEditButtonHelper
        Inherits ControlNavigatorButtonHelperBase
        Public Sub New(ByVal buttons As NavigatorButtonsBase)
            MyBase.New(buttons)
        End Sub
        Public Overrides ReadOnly Property ButtonType() As NavigatorButtonType
            Get
                Return NavigatorButtonType.Edit
            End Get
        End Property
    End Class

    Public Class ControlNavigatorEndEditButtonHelper
        Inherits ControlNavigatorButtonHelperBase
        Public Sub New(ByVal buttons As NavigatorButtonsBase)
            MyBase.New(buttons)
        End Sub
        Public Overrides ReadOnly Property ButtonType() As NavigatorButtonType
            Get
                Return NavigatorButtonType.EndEdit
            End Get
        End Property
    End Class

    Public Class ControlNavigatorCancelEditButtonHelper
        Inherits ControlNavigatorButtonHelperBase
        Public Sub New(ByVal buttons As NavigatorButtonsBase)
            MyBase.New(buttons)
        End Sub
        Public Overrides ReadOnly Property ButtonType() As NavigatorButtonType
            Get
                Return NavigatorButtonType.CancelEdit
            End Get
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraEditors.ViewInfo

    ''' <summary>Where a navigator's buttons and text lie.</summary>
    Public Class NavigatorButtonsViewInfo
        Private _buttons As NavigatorButtonsBase
        Private _buttonInfos As New NavigatorButtonViewInfoCollection()
        Private _textInfo As NavigatorTextViewInfo
        Private _focusedButton As NavigatorButton
        Private _gInfo As New GraphicsInfo()
        Private _isReady As Boolean

        Public Sub New(ByVal buttons As NavigatorButtonsBase)
            _buttons = buttons
        End Sub

        Public ReadOnly Property Buttons() As NavigatorButtonsBase
            Get
                Return _buttons
            End Get
        End Property

        Public ReadOnly Property GInfo() As GraphicsInfo
            Get
                Return _gInfo
            End Get
        End Property

        Public ReadOnly Property LookAndFeel() As DevExpress.LookAndFeel.UserLookAndFeel
            Get
                Return DevExpress.LookAndFeel.UserLookAndFeel.Default
            End Get
        End Property

        Public Property FocusedButton() As NavigatorButton
            Get
                Return _focusedButton
            End Get
            Set(ByVal value As NavigatorButton)
                _focusedButton = value
            End Set
        End Property

        Public ReadOnly Property ButtonViewInfos() As NavigatorButtonViewInfoCollection
            Get
                Return _buttonInfos
            End Get
        End Property

        Public ReadOnly Property TextViewInfo() As NavigatorTextViewInfo
            Get
                Return _textInfo
            End Get
        End Property

        Public Property IsReady() As Boolean
            Get
                Return _isReady
            End Get
            Set(ByVal value As Boolean)
                _isReady = value
            End Set
        End Property

        ''' <summary>Lays the visible buttons out from the left at their least width, then the text.</summary>
        Public Sub Calc(ByVal bounds As Rectangle)
            _isReady = True
            _buttonInfos = New NavigatorButtonViewInfoCollection()
            Dim x As Integer = bounds.X
            For i As Integer = 0 To _buttons.ButtonCollection.Count - 1
                Dim button As NavigatorButton = _buttons.ButtonCollection(i).Button
                If Not button.Visible Then Continue For
                Dim info As New NavigatorButtonViewInfo(Me, button)
                Dim width As Integer = Math.Max(bounds.Height, info.MinSize.Width)
                info.Bounds = New Rectangle(x, bounds.Y, width, bounds.Height)
                _buttonInfos.Add(info)
                x += width
            Next
            _textInfo = New NavigatorTextViewInfo(Me)
            _textInfo.Bounds = Rectangle.FromLTRB(x, bounds.Y, Math.Max(x, bounds.Right), bounds.Bottom)
        End Sub
    End Class

End Namespace
