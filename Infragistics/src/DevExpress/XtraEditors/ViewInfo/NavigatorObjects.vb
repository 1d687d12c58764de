' Describes the clickable buttons and the record-position text of a data navigator. Each object
' holds the NavigatorButtonsViewInfo it belongs to and a bounds rectangle set during layout. A
' button view wraps an EditorButton glyph and reuses one info-args object whose state and bounds
' are refreshed on each read. Its visual state comes from the shared pressed, hot-tracked and
' focused references. The text view formats the record position through Localizer.Active, and asks
' for a new layout when the new text no longer fits. The two collections are typed wrappers over
' CollectionBase.
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors.ViewInfo
	'
	' * NavigatorObject
	'
	Public MustInherit Class NavigatorObjectViewInfo
		Private fViewInfo As NavigatorButtonsViewInfo

		Public Sub New(ByVal viewInfo As NavigatorButtonsViewInfo)
			Me.fViewInfo = viewInfo
			Me.boundsCore = Rectangle.Empty
		End Sub

		Public ReadOnly Property ViewInfo() As NavigatorButtonsViewInfo
			Get
				Return Me.fViewInfo
			End Get
		End Property

		Public ReadOnly Property Buttons() As NavigatorButtonsBase
			Get
				Return Me.ViewInfo.Buttons
			End Get
		End Property

		Private boundsCore As Rectangle
		Public MustOverride Property Bounds() As Rectangle
		Public MustOverride ReadOnly Property MinSize() As System.Drawing.Size
	End Class

	Public Class NavigatorButtonViewInfo
		Inherits NavigatorObjectViewInfo
		'
		' * NavigatorButton
		'
		Private _button As NavigatorButton
		Private _infoArgs As EditorButtonObjectInfoArgs
		Private ebi As EditorButton

		Public Sub New(ByVal viewInfo As NavigatorButtonsViewInfo, ByVal button As NavigatorButton)
			MyBase.New(viewInfo)
			Me.boundsCore = Rectangle.Empty
			Me._button = button
			ebi = New EditorButton(ButtonPredefines.Glyph)
			Me._infoArgs = New EditorButtonObjectInfoArgs(ebi, Me.Buttons.Style)
			' A button is enabled only when both its own flag and its default flag allow it.
			Me.ebi.Enabled = button.Enabled AndAlso button.DefaultEnabled
			' The custom image list is used only when the button has a non-negative index and an
			' image list is set; otherwise the built-in list and the button's default index are
			' used.
			If button.ImageIndex > -1 AndAlso Me.Buttons.ImageList IsNot Nothing Then
				Me.ebi.ImageList = Me.Buttons.ImageList
				Me.ebi.ImageIndex = button.ImageIndex
			Else
				Me.ebi.ImageList = NavigatorButtonsBase.DefaultImageList
				Me.ebi.ImageIndex = button.DefaultIndex
			End If
		End Sub

		Private boundsCore As Rectangle
		Public Overrides Property Bounds() As Rectangle
			Get
				Return Me.boundsCore
			End Get
			Set(ByVal value As Rectangle)
				Me.boundsCore = value
			End Set
		End Property

		Public ReadOnly Property Button() As NavigatorButton
			Get
				Return Me._button
			End Get
		End Property

		Public Property Enabled() As Boolean
			Get
				Return Me.ebi.Enabled
			End Get
			Set(ByVal value As Boolean)
				' Invalidates only on an actual change, so repeated updates with the same value do
				' not repaint.
				If Enabled = value Then
					Return
				End If
				Me.ebi.Enabled = value
				Me.Buttons.InvalidateButton(Me)
			End Set
		End Property

		Public ReadOnly Property Hint() As String
			Get
				Return Me.Button.Hint
			End Get
		End Property

		Public ReadOnly Property ImageIndex() As Integer
			Get
				Return Me.ebi.ImageIndex
			End Get
		End Property

		Public ReadOnly Property ImageLocation() As Point
			Get
				' Centers the image in the bounds using integer division: X 10, width 24 and a
				' 16-pixel image give 10 + 4 = 14. A pressed button shifts by one pixel to look
				' pushed in.
				Dim p As New Point(Bounds.X + (Bounds.Width - Me.ImageList.ImageSize.Width) \ 2, Bounds.Y + (Bounds.Height - Me.ImageList.ImageSize.Height) \ 2)
				If Me.State = ObjectState.Pressed Then
					p.Offset(1, 1)
				End If
				Return p
			End Get
		End Property

		Public ReadOnly Property ImageList() As System.Windows.Forms.ImageList
			Get
				Return Me.ebi.ImageList
			End Get
		End Property

		Public Overrides ReadOnly Property MinSize() As System.Drawing.Size
			Get
				Return Me.Painter.CalcObjectMinBounds(InfoArgs).Size
			End Get
		End Property

		Public ReadOnly Property State() As Utils.Drawing.ObjectState
			Get
				' Checked in priority order: disabled, then pressed, then hot, then normal.
				If Not Me.Enabled Then
					Return ObjectState.Disabled
				End If
				' A pressed button looks pressed only while the mouse is still over it or it is
				' the focused button; otherwise it falls through to the hot check.
				If Me Is Me.Buttons.PressedButtonViewInfo Then
					If Me Is Me.Buttons.HottrackButtonViewInfo OrElse Me.Button Is Me.ViewInfo.FocusedButton Then
						Return ObjectState.Pressed
					End If
				End If
				If Me Is Me.Buttons.HottrackButtonViewInfo Then
					Return ObjectState.Hot
				End If
				Return ObjectState.Normal
			End Get
		End Property

		Public ReadOnly Property Painter() As EditorButtonPainter
			Get
				Return EditorButtonHelper.GetPainter(Me.Buttons.Owner.ButtonStyle, Me.ViewInfo.LookAndFeel)
			End Get
		End Property

		Public ReadOnly Property InfoArgs() As EditorButtonObjectInfoArgs
			Get
				' Each read refreshes state and bounds; passing Nothing keeps whatever cache was
				' last assigned.
				UpdateInfoArgs(Nothing)
				Return Me._infoArgs
			End Get
		End Property
		Public Sub UpdateInfoArgs(ByVal cache As GraphicsCache)
			Me._infoArgs.State = Me.State
			Me._infoArgs.Bounds = Me.Bounds
			If cache IsNot Nothing Then
				Me._infoArgs.Cache = cache
			End If
			' The focus rectangle is drawn only on the focused button, and only while the owner
			' control has focus or mouse capture.
			Me._infoArgs.DrawFocusRectangle = Me.Button Is Me.ViewInfo.FocusedButton AndAlso (Me.Buttons.Owner.OwnerControl.ContainsFocus OrElse Me.Buttons.Owner.OwnerControl.Capture)
		End Sub
	End Class

	Public Class NavigatorTextViewInfo
		Inherits NavigatorObjectViewInfo
		'
		' * NavigatorText
		'
		Public Sub New(ByVal viewInfo As NavigatorButtonsViewInfo)
			MyBase.New(viewInfo)
			Me.boundsCore = Rectangle.Empty
			UpdateText()
		End Sub

		Private boundsCore As Rectangle
		Public Overrides Property Bounds() As Rectangle
			Get
				Return Me.boundsCore
			End Get
			Set(ByVal value As Rectangle)
				Me.boundsCore = value
			End Set
		End Property

		''' <summary>
		''' Adds four pixels of padding in each dimension around the measured text.
		''' </summary>
		Public Overrides ReadOnly Property MinSize() As System.Drawing.Size
			Get
				Dim ts As Size = Me.TextSize
				ts.Width +=4
				ts.Height +=4
				Return ts
			End Get
		End Property

		Public ReadOnly Property Text() As String
			Get
				Return textCore
			End Get
		End Property

		Public ReadOnly Property OffSet() As Size
			Get
				Dim ts As Size = Me.TextSize
				' Returns the top-left point, as a Size, that centers the text in the bounds.
				Return New Size(Me.Bounds.Left + (Me.Bounds.Width - ts.Width) \ 2, Me.Bounds.Top + (Me.Bounds.Height - ts.Height) \ 2)
			End Get
		End Property

		Private textCore As String
		''' <summary>
		''' Once bounds have been assigned, text wider than the current bounds triggers a full
		''' relayout. Text that becomes shorter keeps the existing bounds.
		''' </summary>
		Public Sub UpdateText()
			Me.textCore = GetText(Me.Buttons.Owner.CurrentRecordIndex, Me.Buttons.Owner.RecordCount)
			If Bounds <> Rectangle.Empty Then
				If Bounds.Width < MinSize.Width Then
					Buttons.LayoutChanged()
				End If
			End If
		End Sub

		Private Function GetText(ByVal currentRecord As Integer, ByVal count As Integer) As String
			' Negative record indexes are shown as 0, so -1 with a count of 0 gives "Record 0 of
			' 0". If the localizer returns an empty format, the text is empty.
			Return System.String.Format(Localizer.Active.GetLocalizedString(StringId.NavigatorTextStringFormat), If(currentRecord < 0, 0, currentRecord), count)
		End Function

		Private ReadOnly Property TextSize() As Size
			Get
				Dim ts As Size = Size.Empty
				' The borrowed graphics are released in Finally even if measuring throws. Sizes
				' are truncated, so 57.8 becomes 57.
				Me.ViewInfo.GInfo.AddGraphics(Nothing)
				Try
					Dim sizeF As SizeF = Me.Buttons.Style.CalcTextSize(Me.ViewInfo.GInfo.Graphics, Me.Text, 0)
					ts.Width = CInt((Math.Truncate(sizeF.Width)))
					ts.Height = CInt((Math.Truncate(sizeF.Height)))
				Finally
					Me.ViewInfo.GInfo.ReleaseGraphics()
				End Try
				Return ts
			End Get
		End Property
	End Class
	'
	' * NavigatorObjectCollection
	'
	<ListBindable(False)> _
	Public Class NavigatorObjectViewInfoCollection
		Inherits CollectionBase

		Public Sub New()
		End Sub

		Default Readonly Public Overloads Property Item(ByVal index As Integer) As NavigatorObjectViewInfo
			Get
				' TryCast returns Nothing for entries of another type instead of throwing.
				Return TryCast(List(index), NavigatorObjectViewInfo)
			End Get
		End Property

		Public Sub Add(ByVal value As NavigatorObjectViewInfo)
			List.Add(value)
		End Sub
	End Class
	'
	' * NavigatorButtonCollection
	'
	<System.ComponentModel.ListBindable(False)> _
	Public Class NavigatorButtonViewInfoCollection
		Inherits CollectionBase

		Public Sub New()
		End Sub

		Default Readonly Public Overloads Property Item(ByVal index As Integer) As NavigatorButtonViewInfo
			Get
				Return TryCast(List(index), NavigatorButtonViewInfo)
			End Get
		End Property

		Public Sub Add(ByVal value As NavigatorButtonViewInfo)
			List.Add(value)
		End Sub

		Public Function IndexOf(ByVal value As NavigatorButtonViewInfo) As Integer
			' Returns -1 when the view info is not in the collection.
			Return InnerList.IndexOf(value)
		End Function
	End Class
End Namespace
