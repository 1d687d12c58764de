' Holds the per-button drawing state for editor buttons and a painter that draws a spin control as
' two buttons. A SpinButtonObjectInfoArgs owns an up and a down child EditorButtonObjectInfoArgs
' and passes its cache, background flag, offsets and comparisons down to them.
' SpinButtonObjectPainter splits the parent bounds between the two children, then defers bounds,
' client area and drawing to one EditorButtonPainter. CalcObjectBounds has to run before
' DrawObject for the children to have bounds.
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.Controls

Namespace DevExpress.XtraEditors.Drawing

#Region "SpinButtonObjectPainter"
	Public Class SpinButtonObjectPainter
		Inherits ObjectPainter

		Private _buttonPainter As EditorButtonPainter

		Public Sub New(ByVal buttonPainter As EditorButtonPainter)
			Me._buttonPainter = buttonPainter
		End Sub

		Public ReadOnly Property ButtonPainter() As EditorButtonPainter
			Get
				Return _buttonPainter
			End Get
		End Property

		Public Overrides Function CalcObjectBounds(ByVal e As ObjectInfoArgs) As Rectangle
			Dim info As SpinButtonObjectInfoArgs = TryCast(e, SpinButtonObjectInfoArgs)
			Dim rect, rect2 As Rectangle
			rect2 = info.Bounds
			rect = rect2
			' Splits the bounds in half with integer division, giving any odd pixel to the second
			' button: a vertical spin of height 21 at Y 0 yields an up part of height 10 and a
			' down part at Y 10 with height 11.
			If info.SpinStyle = SpinStyles.Vertical Then
				rect.Height = info.Bounds.Height \ 2
				rect2.Y = rect.Bottom
				rect2.Height = info.Bounds.Bottom - rect2.Y
			Else
				rect.Width = info.Bounds.Width \ 2
				rect2.X = rect.Right
				rect2.Width = info.Bounds.Right - rect2.X
			End If
			info.UpButtonInfo.Bounds = rect
			info.DownButtonInfo.Bounds = rect2

			' The button painter then refines each half on its own; the spin's own bounds are
			' returned unchanged.
			ButtonPainter.CalcObjectBounds(info.UpButtonInfo)
			ButtonPainter.CalcObjectBounds(info.DownButtonInfo)
			Return e.Bounds
		End Function

		Public Overrides Function GetObjectClientRectangle(ByVal e As ObjectInfoArgs) As Rectangle
			Return ButtonPainter.GetObjectClientRectangle(e)
		End Function

		Public Overrides Function CalcBoundsByClientRectangle(ByVal e As ObjectInfoArgs) As Rectangle
			Return ButtonPainter.CalcBoundsByClientRectangle(e)
		End Function

		Public Overrides Function CalcObjectMinBounds(ByVal e As ObjectInfoArgs) As Rectangle
			Dim info As SpinButtonObjectInfoArgs = TryCast(e, SpinButtonObjectInfoArgs)
			Dim minSize As Size = Size.Empty
			Dim upSize As Size = ButtonPainter.CalcObjectMinBounds(info.UpButtonInfo).Size
			Dim downSize As Size = ButtonPainter.CalcObjectMinBounds(info.DownButtonInfo).Size
			' Vertically the width is the wider child and the height is the average of the two
			' heights, e.g. 8 and 9 give (8 + 9) \ 2 = 8; horizontally the widths add and the
			' taller height wins.
			If info.SpinStyle = SpinStyles.Vertical Then
				minSize.Width = Math.Max(upSize.Width, downSize.Width)
				minSize.Height = (upSize.Height + downSize.Height) \ 2
			Else
				minSize.Height = Math.Max(upSize.Height, downSize.Height)
				minSize.Width = upSize.Width + downSize.Width
			End If
			Return New Rectangle(Point.Empty, minSize)
		End Function

		Public Overrides Sub DrawObject(ByVal e As ObjectInfoArgs)
			' Draws only the two children, up first, and paints nothing for the spin area itself.
			Dim info As SpinButtonObjectInfoArgs = TryCast(e, SpinButtonObjectInfoArgs)
			ButtonPainter.DrawObject(info.UpButtonInfo)
			ButtonPainter.DrawObject(info.DownButtonInfo)
		End Sub
	End Class
#End Region
End Namespace

Namespace DevExpress.XtraEditors.Drawing
#Region "EditorButtonObjectInfoArgs"
	Public Class EditorButtonObjectInfoArgs
		Inherits StyleObjectInfoArgs

		Private _fillBackground, _drawFocusRectangle As Boolean
		Private _parentButtonInfo As EditorButtonObjectInfoArgs
		Private _button As EditorButton

		Public Sub New(ByVal button As EditorButton, ByVal backStyle As ViewStyle)
			Me.New(Nothing, button, backStyle)
		End Sub

		''' <summary>
		''' Starts with empty bounds, Normal state and the button's style; background fill and focus
		''' drawing stay off until set.
		''' </summary>
		Public Sub New(ByVal cache As GraphicsCache, ByVal button As EditorButton, ByVal backStyle As ViewStyle)
			MyBase.New(cache, Rectangle.Empty, Nothing, backStyle, ObjectState.Normal)
			_fillBackground = False
			_drawFocusRectangle = False
			Style = button.Style
			Me._button = button
			Me._parentButtonInfo = Nothing
		End Sub

		Protected Overridable Function CreateInstance() As EditorButtonObjectInfoArgs
			' Subclasses override this so Clone builds an instance of their own type before Assign
			' copies state into it.
			Return New EditorButtonObjectInfoArgs(_button, Nothing)
		End Function

		Protected Friend Overridable Function Clone() As EditorButtonObjectInfoArgs
			Dim res As EditorButtonObjectInfoArgs = CreateInstance()
			res.Assign(Me)
			Return res
		End Function

		''' <summary>
		''' Copies the flags, indent, hot-key setting and button reference, but not
		''' ParentButtonInfo, so a copy is not linked to the source's parent. A source of another
		''' type stops after the base copy.
		''' </summary>
		Public Overrides Sub Assign(ByVal info As ObjectInfoArgs)
			MyBase.Assign(info)
			Dim bi As EditorButtonObjectInfoArgs = TryCast(info, EditorButtonObjectInfoArgs)
			If bi Is Nothing Then Return
			Me._fillBackground = bi._fillBackground
			Me._drawFocusRectangle = bi._drawFocusRectangle
			Me._button = bi._button
			Me._indent = bi._indent
			Me._showHotKeyPrefix = bi._showHotKeyPrefix
		End Sub

		Private _indent As Size = Size.Empty
		Public Overridable Property Indent() As Size
			Get
				Return _indent
			End Get
			Set(ByVal value As Size)
				_indent = value
			End Set
		End Property

		Public Overridable Property FillBackground() As Boolean
			Get
				Return _fillBackground
			End Get
			Set(ByVal value As Boolean)
				_fillBackground = value
			End Set
		End Property

		Private _showHotKeyPrefix As Boolean = True
		Public Overridable Property ShowHotKeyPrefix() As Boolean
			Get
				Return _showHotKeyPrefix
			End Get
			Set(ByVal value As Boolean)
				_showHotKeyPrefix = value
			End Set
		End Property

		Public Overridable Property DrawFocusRectangle() As Boolean
			Get
				Return _drawFocusRectangle
			End Get
			Set(ByVal value As Boolean)
				_drawFocusRectangle = value
			End Set
		End Property

		Public Overridable ReadOnly Property Button() As EditorButton
			Get
				Return _button
			End Get
		End Property

		Public Property ParentButtonInfo() As EditorButtonObjectInfoArgs
			Get
				Return _parentButtonInfo
			End Get
			Set(ByVal value As EditorButtonObjectInfoArgs)
				_parentButtonInfo = value
			End Set
		End Property

		Public Overridable Function Compare(ByVal info As EditorButtonObjectInfoArgs) As Boolean
			If info Is Nothing Then Return False
			If Not Me.GetType().Equals(info.GetType()) Then Return False
			' Equal only for the same runtime type with the same bounds and state; style, button
			' and flags are not compared.
			Return (Bounds = info.Bounds AndAlso State = info.State)
		End Function

		Public Overridable ReadOnly Property IsImageExists() As Boolean
			Get
				If Button.Kind <> ButtonPredefines.Glyph Then Return False
				If Button.Image IsNot Nothing Then Return True
				' A glyph counts as having an image when it has a direct Image, or an ImageList
				' whose index is in range; other kinds never have one.
				If Button.ImageList IsNot Nothing AndAlso Button.ImageIndex >= 0 AndAlso Button.ImageIndex < Button.ImageList.Images.Count Then Return True
				Return False
			End Get
		End Property

		Public Overridable ReadOnly Property IsCustomWidth() As Boolean
			Get
				If Button.Kind = ButtonPredefines.Glyph Then Return True
				Return False
			End Get
		End Property

		Public Overridable ReadOnly Property ImageSize() As Size
			Get
				' A direct Image gives its own size and takes priority; otherwise the image is
				' taken at the list's common ImageSize.
				If Not IsImageExists Then Return Size.Empty
				If Button.Image IsNot Nothing Then Return Button.Image.Size
				If Button.ImageList IsNot Nothing Then Return Button.ImageList.ImageSize
				Return Size.Empty
			End Get
		End Property
	End Class
#End Region

#Region "SpinButtonObjectInfoArgs"
	Public Class SpinButtonObjectInfoArgs
		Inherits EditorButtonObjectInfoArgs

		Private _upButtonInfo, _downButtonInfo As EditorButtonObjectInfoArgs
		Private _spinStyle As DevExpress.XtraEditors.Controls.SpinStyles

		Public Sub New(ByVal button As EditorButton, ByVal backStyle As ViewStyle, ByVal spinStyle As DevExpress.XtraEditors.Controls.SpinStyles)
			Me.New(Nothing, button, backStyle, spinStyle)
		End Sub

		Public Sub New(ByVal cache As GraphicsCache, ByVal button As EditorButton, ByVal backStyle As ViewStyle, ByVal spinStyle As DevExpress.XtraEditors.Controls.SpinStyles)
			MyBase.New(cache, button, backStyle)
			' The spin style is stored before the children are made, because the SpinStyle
			' property read below picks vertical Up/Down or horizontal Left/Right kinds from it.
			Me._spinStyle = spinStyle
			Style = button.Style
			Me._upButtonInfo = New EditorButtonObjectInfoArgs( _
				New EditorButton(If(Me.SpinStyle = DevExpress.XtraEditors.Controls.SpinStyles.Vertical, _
				ButtonPredefines.SpinUp, ButtonPredefines.SpinLeft)), backStyle)

			Me._downButtonInfo = New EditorButtonObjectInfoArgs( _
				New EditorButton(If(Me.SpinStyle = DevExpress.XtraEditors.Controls.SpinStyles.Vertical, _
				ButtonPredefines.SpinDown, ButtonPredefines.SpinRight)), backStyle)
			' Each child gets its own new EditorButton, whose style is copied from the parent
			' button so both halves look like it.
			_upButtonInfo.Button.Style.Assign(button.Style)
			_downButtonInfo.Button.Style.Assign(button.Style)
			UpButtonInfo.ParentButtonInfo = Me
			DownButtonInfo.ParentButtonInfo = Me
		End Sub

		Protected Overrides Function CreateInstance() As EditorButtonObjectInfoArgs
			Return New SpinButtonObjectInfoArgs(Button, Nothing, SpinStyle)
		End Function

		Public Overrides Sub Assign(ByVal info As ObjectInfoArgs)
			MyBase.Assign(info)
			Dim bi As SpinButtonObjectInfoArgs = TryCast(info, SpinButtonObjectInfoArgs)
			If bi Is Nothing Then Return
			Me._spinStyle = bi._spinStyle
			' Children are assigned in place; since the base Assign copies the button reference,
			' they then point at the source children's EditorButton objects.
			Me._upButtonInfo.Assign(bi._upButtonInfo)
			Me._downButtonInfo.Assign(bi._downButtonInfo)
		End Sub

		''' <summary>
		''' Moving the spin also moves both children, so their bounds shift by the same x and y.
		''' </summary>
		Public Overrides Sub OffsetContent(ByVal x As Integer, ByVal y As Integer)
			MyBase.OffsetContent(x, y)
			UpButtonInfo.OffsetContent(x, y)
			DownButtonInfo.OffsetContent(x, y)
		End Sub

		Public Overrides Function Compare(ByVal info As EditorButtonObjectInfoArgs) As Boolean
			Dim res As Boolean = MyBase.Compare(info)
			If Not res Then Return False
			Dim si As SpinButtonObjectInfoArgs = TryCast(info, SpinButtonObjectInfoArgs)
			If si Is Nothing Then Return False
			' The spin matches only if both children also match in bounds and state.
			Return UpButtonInfo.Compare(si.UpButtonInfo) AndAlso DownButtonInfo.Compare(si.DownButtonInfo)
		End Function

		Public Overrides Property FillBackground() As Boolean
			Get
				Return MyBase.FillBackground
			End Get
			Set(ByVal value As Boolean)
				MyBase.FillBackground = value
				UpButtonInfo.FillBackground = value
				DownButtonInfo.FillBackground = value
			End Set
		End Property

		Public Overridable ReadOnly Property SpinStyle() As DevExpress.XtraEditors.Controls.SpinStyles
			Get
				Return _spinStyle
			End Get
		End Property

		Public Overridable ReadOnly Property UpButton() As EditorButton
			Get
				Return UpButtonInfo.Button
			End Get
		End Property

		Public Overridable ReadOnly Property DownButton() As EditorButton
			Get
				Return DownButtonInfo.Button
			End Get
		End Property

		Public Overridable ReadOnly Property UpButtonInfo() As EditorButtonObjectInfoArgs
			Get
				Return _upButtonInfo
			End Get
		End Property

		Public Overridable ReadOnly Property DownButtonInfo() As EditorButtonObjectInfoArgs
			Get
				Return _downButtonInfo
			End Get
		End Property

		Public Overrides Property Cache() As DevExpress.Utils.Drawing.GraphicsCache
			Get
				Return MyBase.Cache
			End Get
			Set(ByVal value As DevExpress.Utils.Drawing.GraphicsCache)
				' The cache is shared with both children so they draw through the same graphics as
				' the parent; setting it to Nothing clears all three.
				MyBase.Cache = value
				UpButtonInfo.Cache = value
				DownButtonInfo.Cache = value
			End Set
		End Property
	End Class
#End Region
End Namespace
