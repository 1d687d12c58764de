' Stand-in for the control vendor's progress bar pieces that are not in the code base
' (Infragistics.Win.UltraWinProgressBar): the IProgressBarInfo interfaces, the percent settings, the progress bar
' editor with its owner and embeddable element, the control element that paints the bar, and the design-time
' track bar editor.
' Written from the callers in Infragistics (UltraProgressBar, ProgressBarValueTypeEditor); only the members they use.
' The label text and the appearances are UltraProgressBar's own (FormatText, ResolveAppearance).
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.Design
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinProgressBar

    Public Interface IProgressBarInfo
        ReadOnly Property Appearance() As AppearanceBase
        ReadOnly Property FillAppearance() As AppearanceBase
        ReadOnly Property Minimum() As Integer
        ReadOnly Property Maximum() As Integer
        ReadOnly Property Value() As Integer
        ReadOnly Property Label() As String
        ReadOnly Property ShowLabel() As Boolean
        ReadOnly Property Orientation() As Orientation
        ReadOnly Property BorderStyle() As UIElementBorderStyle
        ReadOnly Property PercentFormat() As String
        ReadOnly Property Style() As ProgressBarStyle
        Sub ResolveAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        Sub ResolveFillAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        ReadOnly Property FormatInfo() As IFormatProvider
        ReadOnly Property SegmentWidth() As Integer
    End Interface

    Public Interface IProgressBarInfoEx
        ReadOnly Property PercentSettings() As PercentSettingsCollection
    End Interface

    ''' <summary>Appearances that apply from a percentage of completion upward.</summary>
    Public Class PercentSetting
        Inherits SubObjectBase

        Private _percent As Decimal
        Private _appearance As AppearanceHolder
        Private _fillAppearance As AppearanceHolder
        Friend _collection As PercentSettingsCollection

        Public Sub New(ByVal percent As Decimal)
            Me._percent = percent
        End Sub

        Public Property Percent() As Decimal
            Get
                Return Me._percent
            End Get
            Set(ByVal value As Decimal)
                Me._percent = value
                Me.NotifyPropChange("Percent")
            End Set
        End Property

        Private Function GetHolder(ByRef holder As AppearanceHolder) As AppearanceHolder
            If holder Is Nothing Then
                holder = New AppearanceHolder()
                If Me._collection IsNot Nothing Then holder.Collection = Me._collection.Appearances
            End If
            Return holder
        End Function

        Public Property Appearance() As AppearanceBase
            Get
                Return Me.GetHolder(Me._appearance).Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                Me.GetHolder(Me._appearance).Appearance = value
                Me.NotifyPropChange("Appearance")
            End Set
        End Property

        Public ReadOnly Property HasAppearance() As Boolean
            Get
                Return Me._appearance IsNot Nothing AndAlso Me._appearance.HasAppearance
            End Get
        End Property

        Public Property FillAppearance() As AppearanceBase
            Get
                Return Me.GetHolder(Me._fillAppearance).Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                Me.GetHolder(Me._fillAppearance).Appearance = value
                Me.NotifyPropChange("FillAppearance")
            End Set
        End Property

        Public ReadOnly Property HasFillAppearance() As Boolean
            Get
                Return Me._fillAppearance IsNot Nothing AndAlso Me._fillAppearance.HasAppearance
            End Get
        End Property
    End Class

    ''' <summary>The percent settings; Item(percentage) is the one with the highest Percent not above it.</summary>
    Public Class PercentSettingsCollection
        Inherits SubObjectsCollectionBase

        Private _appearances As AppearancesCollection

        Public Property Appearances() As AppearancesCollection
            Get
                Return Me._appearances
            End Get
            Set(ByVal value As AppearancesCollection)
                Me._appearances = value
            End Set
        End Property

        Public Function Add(ByVal percent As Decimal) As PercentSetting
            Dim setting As New PercentSetting(percent)
            setting._collection = Me
            Me.InternalAdd(setting)
            Me.NotifyPropChange("Add")
            Return setting
        End Function

        Public Sub Clear()
            Me.InternalClear()
            Me.NotifyPropChange("Clear")
        End Sub

        Default Public ReadOnly Property Item(ByVal percentage As Decimal) As PercentSetting
            Get
                Dim best As PercentSetting = Nothing
                For Each setting As PercentSetting In Me.List
                    If setting.Percent <= percentage AndAlso (best Is Nothing OrElse setting.Percent > best.Percent) Then best = setting
                Next
                Return best
            End Get
        End Property

        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
            Me.NotifyPropChange("PercentSettings", propChange)
        End Sub
    End Class

    ''' <summary>The progress bar's settings as an editor: range, label, style and percent settings.</summary>
    Public Class ProgressBarEditor
        Inherits EmbeddableEditorBase

        Private _minimum As Integer
        Private _maximum As Integer = 100
        Private _label As String = UltraProgressBar.LABEL_FORMATTED
        Private _labelVisible As Boolean = True
        Private _style As ProgressBarStyle = ProgressBarStyle.Continuous
        Private _segmentWidth As Integer = 10
        Private _percentSettings As New PercentSettingsCollection()

        Public Sub New(ByVal defaultOwner As EmbeddableEditorOwnerBase)
            MyBase.New(defaultOwner)
        End Sub

        Public Property Minimum() As Integer
            Get
                Return Me._minimum
            End Get
            Set(ByVal value As Integer)
                Me._minimum = value
            End Set
        End Property

        Public Property Maximum() As Integer
            Get
                Return Me._maximum
            End Get
            Set(ByVal value As Integer)
                Me._maximum = value
            End Set
        End Property

        Public Property Label() As String
            Get
                Return Me._label
            End Get
            Set(ByVal value As String)
                Me._label = value
            End Set
        End Property

        Public Property LabelVisible() As Boolean
            Get
                Return Me._labelVisible
            End Get
            Set(ByVal value As Boolean)
                Me._labelVisible = value
            End Set
        End Property

        Public Property Style() As ProgressBarStyle
            Get
                Return Me._style
            End Get
            Set(ByVal value As ProgressBarStyle)
                Me._style = value
            End Set
        End Property

        Public Property SegmentWidth() As Integer
            Get
                Return Me._segmentWidth
            End Get
            Set(ByVal value As Integer)
                Me._segmentWidth = value
            End Set
        End Property

        Public ReadOnly Property PercentSettings() As PercentSettingsCollection
            Get
                Return Me._percentSettings
            End Get
        End Property

        Public Function CloneWithOwner(ByVal owner As EmbeddableEditorOwnerBase) As ProgressBarEditor
            Return CType(Me.Clone(owner), ProgressBarEditor)
        End Function

        Protected Overrides Sub InitializeFrom(ByVal source As EmbeddableEditorBase)
            MyBase.InitializeFrom(source)
            Dim other As ProgressBarEditor = TryCast(source, ProgressBarEditor)
            If other Is Nothing Then Return
            Me._minimum = other._minimum
            Me._maximum = other._maximum
            Me._label = other._label
            Me._labelVisible = other._labelVisible
            Me._style = other._style
            Me._segmentWidth = other._segmentWidth
            Me._percentSettings = New PercentSettingsCollection()
            Me._percentSettings.Appearances = other._percentSettings.Appearances
            For Each setting As PercentSetting In other._percentSettings.All
                Me._percentSettings.Add(setting.Percent)
            Next
        End Sub

        ''' <summary>The element that shows the owner's value as a progress bar (in a grid cell, for example).</summary>
        Public Overrides Function GetEmbeddableElement(ByVal parentElement As UIElement, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object, ByVal includeEditElements As Boolean, ByVal reserveSpaceForEditElements As Boolean, ByVal drawOuterBorders As Boolean, ByVal isToolTip As Boolean, ByVal previousElement As EmbeddableUIElementBase) As EmbeddableUIElementBase
            Dim element As ProgressBarEmbeddableUIElement = TryCast(previousElement, ProgressBarEmbeddableUIElement)
            If element Is Nothing OrElse element.Editor IsNot Me Then element = New ProgressBarEmbeddableUIElement(parentElement, owner, Me, ownerContext)
            element.Initialize(owner, Me, ownerContext, includeEditElements, reserveSpaceForEditElements, drawOuterBorders, isToolTip)
            Return element
        End Function

        Public Overrides Function GetEmbeddableElementType() As Type
            Return GetType(ProgressBarEmbeddableUIElement)
        End Function
    End Class

    ''' <summary>The editor's settings with an owner's value, as the progress bar information FormatText reads.</summary>
    Friend Class ProgressBarEditorInfo
        Implements IProgressBarInfo, IProgressBarInfoEx

        Private ReadOnly _editor As ProgressBarEditor
        Private ReadOnly _value As Integer

        Public Sub New(ByVal editor As ProgressBarEditor, ByVal value As Object)
            Me._editor = editor
            Dim number As Integer = editor.Minimum
            If value IsNot Nothing AndAlso Not TypeOf value Is DBNull Then
                Try
                    number = Convert.ToInt32(value)
                Catch ex As FormatException
                Catch ex As InvalidCastException
                End Try
            End If
            Me._value = Math.Max(editor.Minimum, Math.Min(editor.Maximum, number))
        End Sub

        Public ReadOnly Property Appearance() As AppearanceBase Implements IProgressBarInfo.Appearance
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property FillAppearance() As AppearanceBase Implements IProgressBarInfo.FillAppearance
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Minimum() As Integer Implements IProgressBarInfo.Minimum
            Get
                Return Me._editor.Minimum
            End Get
        End Property

        Public ReadOnly Property Maximum() As Integer Implements IProgressBarInfo.Maximum
            Get
                Return Me._editor.Maximum
            End Get
        End Property

        Public ReadOnly Property Value() As Integer Implements IProgressBarInfo.Value
            Get
                Return Me._value
            End Get
        End Property

        Public ReadOnly Property Label() As String Implements IProgressBarInfo.Label
            Get
                Return Me._editor.Label
            End Get
        End Property

        Public ReadOnly Property ShowLabel() As Boolean Implements IProgressBarInfo.ShowLabel
            Get
                Return Me._editor.LabelVisible
            End Get
        End Property

        Public ReadOnly Property Orientation() As Orientation Implements IProgressBarInfo.Orientation
            Get
                Return Orientation.Horizontal
            End Get
        End Property

        Public ReadOnly Property BorderStyle() As UIElementBorderStyle Implements IProgressBarInfo.BorderStyle
            Get
                Return UIElementBorderStyle.None
            End Get
        End Property

        Public ReadOnly Property PercentFormat() As String Implements IProgressBarInfo.PercentFormat
            Get
                Return String.Empty
            End Get
        End Property

        Public ReadOnly Property Style() As ProgressBarStyle Implements IProgressBarInfo.Style
            Get
                Return Me._editor.Style
            End Get
        End Property

        Public Sub ResolveAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags) Implements IProgressBarInfo.ResolveAppearance
        End Sub

        Public Sub ResolveFillAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags) Implements IProgressBarInfo.ResolveFillAppearance
        End Sub

        Public ReadOnly Property FormatInfo() As IFormatProvider Implements IProgressBarInfo.FormatInfo
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property SegmentWidth() As Integer Implements IProgressBarInfo.SegmentWidth
            Get
                Return Me._editor.SegmentWidth
            End Get
        End Property

        Public ReadOnly Property PercentSettings() As PercentSettingsCollection Implements IProgressBarInfoEx.PercentSettings
            Get
                Return Me._editor.PercentSettings
            End Get
        End Property
    End Class

    ''' <summary>Paints a progress bar: the filled part (continuous or in segments) and the formatted label.</summary>
    Friend NotInheritable Class ProgressBarPainter
        Private Sub New()
        End Sub

        ''' <summary>The part of rect that is filled, in the bar's orientation.</summary>
        Public Shared Function GetFillRect(ByVal info As IProgressBarInfo, ByVal rect As Rectangle) As Rectangle
            Dim range As Integer = info.Maximum - info.Minimum
            Dim fraction As Double = If(range = 0, 0.0, Math.Min(1.0, Math.Max(0.0, (info.Value - info.Minimum) / CDbl(range))))
            If info.Orientation = Orientation.Vertical Then
                Dim h As Integer = CInt(rect.Height * fraction)
                Return New Rectangle(rect.Left, rect.Bottom - h, rect.Width, h)
            End If
            Return New Rectangle(rect.Left, rect.Top, CInt(rect.Width * fraction), rect.Height)
        End Function

        Public Shared Sub Draw(ByVal graphics As Graphics, ByVal rect As Rectangle, ByVal info As IProgressBarInfo, ByVal font As Font, ByVal foreColor As Color)
            Dim fill As New AppearanceData()
            Dim flags As AppearancePropFlags = AppearancePropFlags.BackColor Or AppearancePropFlags.ForeColor
            UltraProgressBar.ResolveFillAppearance(info, fill, flags)
            Dim fillRect As Rectangle = GetFillRect(info, rect)
            Using brush As New SolidBrush(fill.BackColor)
                If info.Style = ProgressBarStyle.Continuous OrElse info.SegmentWidth <= 0 Then
                    graphics.FillRectangle(brush, fillRect)
                Else
                    Dim x As Integer = fillRect.Left
                    While x < fillRect.Right
                        graphics.FillRectangle(brush, New Rectangle(x, fillRect.Top, Math.Min(info.SegmentWidth, fillRect.Right - x), fillRect.Height))
                        x += info.SegmentWidth + 2
                    End While
                End If
            End Using
            Dim text As String = UltraProgressBar.FormatText(info, Nothing)
            If text.Length = 0 Then Return
            Dim format As New StringFormat()
            format.Alignment = StringAlignment.Center
            format.LineAlignment = StringAlignment.Center
            Using brush As New SolidBrush(If(foreColor.IsEmpty, SystemColors.ControlText, foreColor))
                graphics.DrawString(text, font, brush, RectangleF.op_Implicit(rect), format)
            End Using
        End Sub
    End Class

    ''' <summary>The progress bar editor's element in its owner (a grid cell, for example).</summary>
    Public Class ProgressBarEmbeddableUIElement
        Inherits EmbeddableUIElementBase

        Public Sub New(ByVal parentElement As UIElement, ByVal owner As EmbeddableEditorOwnerBase, ByVal editor As EmbeddableEditorBase, ByVal ownerContext As Object)
            MyBase.New(parentElement, owner, editor, ownerContext)
        End Sub

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            Dim editor As ProgressBarEditor = CType(Me.Editor, ProgressBarEditor)
            Dim info As New ProgressBarEditorInfo(editor, Me.Owner.GetValue(Me.OwnerContext))
            Dim font As Font = If(Me.Control Is Nothing, SystemFonts.DefaultFont, Me.Control.Font)
            ProgressBarPainter.Draw(drawParams.Graphics, Me.RectInsideBorders, info, font, drawParams.AppearanceData.ForeColor)
        End Sub
    End Class

    ''' <summary>The progress bar as the owner of its editor: the value is the control's.</summary>
    Public Class ProgressBarEmbeddableOwner
        Inherits EmbeddableEditorOwnerBase

        Private ReadOnly _progressBar As UltraProgressBar

        Public Sub New(ByVal progressBar As UltraProgressBar)
            Me._progressBar = progressBar
        End Sub

        Public Overrides Function GetValue(ByVal ownerContext As Object) As Object
            Return Me._progressBar.Value
        End Function

        Public Overrides Function GetControl(ByVal ownerContext As Object) As Control
            Return Me._progressBar
        End Function
    End Class

    ''' <summary>The control's element: the border, the filled part and the formatted label.</summary>
    Public Class ProgressBarControlUIElement
        Inherits ControlUIElementBase

        Public Sub New(ByVal progressBar As UltraProgressBar)
            MyBase.New(progressBar, progressBar)
        End Sub

        Private ReadOnly Property Info() As IProgressBarInfo
            Get
                Return CType(Me.Control, IProgressBarInfo)
            End Get
        End Property

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Return Me.Info.BorderStyle
            End Get
        End Property

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            UltraProgressBar.ResolveAppearance(Me.Info, appearance, requestedProps)
        End Sub

        ''' <summary>The part of the bar that is filled, in the bar's orientation.</summary>
        Public Function GetFillRect() As Rectangle
            Return ProgressBarPainter.GetFillRect(Me.Info, Me.RectInsideBorders)
        End Function

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            ProgressBarPainter.Draw(drawParams.Graphics, Me.RectInsideBorders, Me.Info, Me.Control.Font, drawParams.AppearanceData.ForeColor)
        End Sub
    End Class

End Namespace

Namespace Infragistics.Win.Design

    ''' <summary>The base class the progress bar designer names under this namespace: the suite's control designer.</summary>
    Public Class UltraControlDesigner
        Inherits Infragistics.Win.UltraControlDesigner
    End Class

    ''' <summary>A drop-down track bar for editing an integer property in the property grid.</summary>
    Public Class TrackBarEditor
        Inherits UITypeEditor

        Private _context As ITypeDescriptorContext

        Protected ReadOnly Property Context() As ITypeDescriptorContext
            Get
                Return Me._context
            End Get
        End Property

        Protected Overridable ReadOnly Property PaintPreviewSupported() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides Function GetPaintValueSupported(ByVal context As ITypeDescriptorContext) As Boolean
            Return Me.PaintPreviewSupported
        End Function

        Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
            Return UITypeEditorEditStyle.DropDown
        End Function

        Protected Overridable Sub InitializeTrackBar(ByVal trackBar As TrackBar)
        End Sub

        Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
            Dim service As IWindowsFormsEditorService = Nothing
            If provider IsNot Nothing Then service = TryCast(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
            If service Is Nothing Then Return value
            Me._context = context
            Dim trackBar As New TrackBar()
            Me.InitializeTrackBar(trackBar)
            trackBar.Value = Math.Min(trackBar.Maximum, Math.Max(trackBar.Minimum, CInt(value)))
            service.DropDownControl(trackBar)
            Return trackBar.Value
        End Function
    End Class

End Namespace
