' Holds the computed state of a progress bar for painting. OnEditValueChanged derives the clamped
' position, the filled fraction and the display text from EditValue. CalcConstants builds the text
' format, and CalcContentRect or ReCalcViewInfoCore copy the settings into ProgressInfo, which the
' painter consumes. CalcContentSize asks the painter for its minimum size and adds the text size
' only when ShowTitle is set.
Imports DevExpress.XtraEditors.Repository
Imports System.Drawing

Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.Data
Imports System.Drawing.Design
Imports DevExpress.Utils.Text
Imports DevExpress.XtraEditors.Controls


Namespace DevExpress.XtraEditors.ViewInfo
    Public Class ProgressBarViewInfo
        Inherits BaseEditViewInfo

        #Region "ctor & methods"
        Public Sub New(ByVal item As RepositoryItem)
            MyBase.New(item)
        End Sub

        ''' <summary>
        ''' Copies the computed values. The StringFormat is shared by reference, not cloned.
        ''' </summary>
        Protected Overrides Sub Assign(ByVal info As BaseControlViewInfo)
            MyBase.Assign(info)
            Dim source As ProgressBarViewInfo = TryCast(info, ProgressBarViewInfo)
            If source Is Nothing Then
                Return
            End If
            _percents = source._percents
            _position = source._position
            _strFormat = source._strFormat
        End Sub

        Protected Overrides Sub ReCalcViewInfoCore(ByVal g As Graphics, ByVal buttons As MouseButtons, ByVal mousePosition As Point, ByVal bounds As Rectangle)
            MyBase.ReCalcViewInfoCore(g, buttons, mousePosition, bounds)
            ' Refills ProgressInfo after the base layout, so the painter gets the current bounds
            ' and settings.
            UpdateProgressInfo(ProgressInfo)
        End Sub
        ''' <summary>
        ''' Zeroes the computed values and creates fresh info args bound to the current PaintStyle.
        ''' </summary>
        Public Overrides Sub Reset()
            MyBase.Reset()
            _position = 0
            _percents = 0
            _progressInfo = New ProgressBarObjectInfoArgs(PaintStyle)
        End Sub
        Public Overrides Sub Clear()
            MyBase.Clear()
        End Sub

        Protected Overrides Function GetBorderArgs(ByVal bounds As Rectangle) As ObjectInfoArgs
            Dim e As ProgressBarObjectInfoArgs = New ProgressBarObjectInfoArgs(PaintStyle)
            e.Bounds = bounds
            Return e
        End Function

        ''' <summary>
        ''' The XP text-box border painter is swapped for the progress-bar one; other painters are
        ''' kept.
        ''' </summary>
        Protected Overrides Function GetBorderPainter() As BorderPainter
            Dim p As BorderPainter = MyBase.GetBorderPainter()
            If TypeOf p Is WindowsXPTextBorderPainter Then
                p = New WindowsXPProgressBarBorderPainter()
            End If
            Return p
        End Function

        ''' <summary>
        ''' Printing always uses a plain painter, independent of the current look and feel.
        ''' </summary>
        Public Overridable ReadOnly Property ProgressPainter() As ProgressBarObjectPainter
            Get
                If IsPrinting Then
                    Return New ProgressBarObjectPainter()
                End If
                Return LookAndFeel.Painter.ProgressBar
            End Get
        End Property


        #Region "progress bar info"
        Private _progressInfo As ProgressBarObjectInfoArgs
        Private _position As Integer
        Private _percents As Single
        Private _strFormat As StringFormat

        Public Overridable ReadOnly Property ProgressInfo() As ProgressBarObjectInfoArgs
            Get
                Return _progressInfo
            End Get
        End Property
        Public Overridable ReadOnly Property Position() As Integer
            Get
                Return _position
            End Get
        End Property
        Public Overridable ReadOnly Property Percents() As Single
            Get
                Return _percents
            End Get
        End Property
        Public Overridable ReadOnly Property StrFormat() As StringFormat
            Get
                Return _strFormat
            End Get
        End Property

        #End Region

        ''' <summary>
        ''' The progress info has its own bounds, so it must be moved together with the base
        ''' rectangles.
        ''' </summary>
        Public Overrides Sub Offset(ByVal x As Integer, ByVal y As Integer)
            MyBase.Offset(x, y)
            ProgressInfo.OffsetContent(x, y)
        End Sub


        Protected Overrides Sub CalcConstants()
            ' Cloned so that the alignment and direction changes below never alter the shared
            ' PaintStyle format.
            _strFormat = TryCast(PaintStyle.StrFormat.Clone(), StringFormat)
            If PaintStyle.HAlignment = HorzAlignment.Default Then
                _strFormat.Alignment = StringAlignment.Center
            End If
            If Item.ProgressKind = ProgressKind.Vertical Then
                _strFormat.FormatFlags = _strFormat.FormatFlags Or StringFormatFlags.DirectionVertical
            End If
            MyBase.CalcConstants()

            UpdateDisplayText()
        End Sub
        ''' <summary>
        ''' In percent view the text shows Percents times 100, rounded by CInt. With range 0..200
        ''' and position 50, it shows "25%". The "%" is appended only when no format type is set.
        ''' </summary>
        Protected Overridable Sub UpdateDisplayText()
            fDisplayText = ""
            Dim val As Integer = Position
            If Item.PercentView Then
                val = CInt(Percents * 100)
            End If
            fDisplayText = Item.GetDisplayText(Format, val)
            If Item.PercentView AndAlso Format.FormatType = DevExpress.Utils.FormatType.None Then
                fDisplayText &= "%"
            End If
        End Sub
        Protected Overrides Sub CalcContentRect(ByVal bounds As Rectangle)
            MyBase.CalcContentRect(bounds)
            UpdateProgressInfo(ProgressInfo)
        End Sub
        Protected Overridable Sub UpdateProgressInfo(ByVal info As ProgressBarObjectInfoArgs)
            info.Bounds = Me.ContentRect
            info.Style = Me.PaintStyle
            info.FillBackground = Me.FillBackground
            info.Percent = Percents
            info.IsBroken = Item.ProgressViewStyle = ProgressViewStyle.Broken
            info.IsVertical = Item.ProgressKind = ProgressKind.Vertical
            info.StartColor = Item.StartColor
            info.EndColor = Item.EndColor
        End Sub

        #End Region

        Public Shadows ReadOnly Property Item() As RepositoryItemProgressBar
            Get
                Return TryCast(MyBase.Item, RepositoryItemProgressBar)
            End Get
        End Property
        ''' <summary>
        ''' Gets or sets the value assigned to the editor.
        ''' </summary>
        Public Overrides Property EditValue() As Object
            Get
                Return MyBase.EditValue
            End Get
            Set(ByVal value As Object)
                ' Stored without conversion; OnEditValueChanged does the clamping.
                fEditValue = value
                OnEditValueChanged()
            End Set
        End Property

        ''' <summary>
        ''' The fraction is 1 when Minimum equals Maximum, which avoids dividing by zero. With range
        ''' 20..120 and position 70, it is 50 / 100 = 0.5.
        ''' </summary>
        Protected Overrides Sub OnEditValueChanged()
            _position = Item.ConvertValue(EditValue)
            _percents = 1.0F
            If Item.Maximum <> Item.Minimum Then
                _percents = Math.Abs(CSng((Position - Item.Minimum)) / CSng((Item.Maximum - Item.Minimum)))
            End If
            UpdateDisplayText()
        End Sub

        ''' <summary>
        ''' Starts from 10 x 2 and grows to the painter's minimum bounds. Graphics are released in
        ''' the Finally block. The base content size, which includes the text, counts only when
        ''' ShowTitle is set.
        ''' </summary>
        Protected Overrides Function CalcContentSize(ByVal g As Graphics) As Size
            Dim res As Size = MyBase.CalcContentSize(g)
            Dim progressBarSize As New Size(10, 2)
            GInfo.AddGraphics(g)
            Try
                Dim ee As New ProgressBarObjectInfoArgs(PaintStyle)
                UpdateProgressInfo(ee)
                ee.Cache = GInfo.Cache
                Dim s As Size = ProgressPainter.CalcObjectMinBounds(ee).Size
                progressBarSize.Width = Math.Max(s.Width, progressBarSize.Width)
                progressBarSize.Height = Math.Max(s.Height, progressBarSize.Height)
            Finally
                GInfo.ReleaseGraphics()
            End Try
            res.Width = Math.Max(progressBarSize.Width, res.Width)
            res.Height = Math.Max(progressBarSize.Height, res.Height)
            If Item.ShowTitle Then
                Return res
            End If
            Return progressBarSize
        End Function
    End Class

End Namespace
