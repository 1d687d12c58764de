' Lays out a resizable popup form by reserving a size bar strip at the top or bottom of the
' content bounds and placing the size grip in one corner of it, inset by 2 pixels. The grip size
' comes from the look-and-feel size grip painter, measured on a temporary Graphics. The bar height
' is the larger of the grip height and CalcSizeBarContentHeight, plus 4. CalcSizeByContentSize
' adds this height when sizing the form to its content, and CalcContentRect takes it away from the
' content area. GripObjectInfo is shared with the painter, which draws from the bounds and
' position set here.
Imports DevExpress.Utils.Drawing


Namespace DevExpress.XtraEditors.Popup
	Public Class PopupBaseSizeableFormViewInfo
		Inherits PopupBaseFormViewInfo
		Public Sub New(ByVal form As PopupBaseForm)
			MyBase.New(form)
		End Sub
		Protected Overrides Sub UpdatePainters()
			MyBase.UpdatePainters()
			' The grip painter is read again from the owner edit's look and feel each time the
			' painters update.
			_gripPainter = Form.OwnerEdit.Properties.LookAndFeel.Painter.SizeGrip
		End Sub

		''' <summary>
		''' Hit test for the grip area; it always returns False when sizing is not allowed.
		''' </summary>
		Public Overridable Function IsGripPoint(ByVal p As Point) As Boolean
			If ShowSizeGrip Then
				Return SizeGripRect.Contains(p)
			Else
				Return False
			End If
		End Function

		Public Shadows ReadOnly Property Form() As PopupBaseSizeableForm
			Get
				Return TryCast(MyBase.Form, PopupBaseSizeableForm)
			End Get
		End Property

		Public Overridable ReadOnly Property GripPainter() As SizeGripObjectPainter
			Get
				Return _gripPainter
			End Get
		End Property
		Private _gripPainter As SizeGripObjectPainter

		Public Overridable ReadOnly Property GripObjectInfo() As SizeGripObjectInfoArgs
			Get
				Return _gripObjectInfo
			End Get
		End Property
		Private _gripObjectInfo As New SizeGripObjectInfoArgs()

		Public Overridable ReadOnly Property ShowSizeGrip() As Boolean
			Get
				' The grip shows exactly when the form allows sizing. The size bar can still
				' appear without it.
				Return Form.AllowSizing
			End Get
		End Property

		Public Overridable Property ShowSizeBar() As Boolean
			Get
				Return _showSizeBar
			End Get
			Set(ByVal value As Boolean)
				_showSizeBar = value
			End Set
		End Property
		Private _showSizeBar As Boolean = True

		Public Overridable Property IsTopSizeBar() As Boolean
			Get
				Return _isTopSizeBar
			End Get
			Set(ByVal value As Boolean)
				_isTopSizeBar = value
			End Set
		End Property
		Private _isTopSizeBar As Boolean = False

		''' <summary>
		''' The base value keeps the grip in a right corner; a derived class returning True moves it
		''' to the left one.
		''' </summary>
		Protected Overridable ReadOnly Property IsLeftSizeGrip() As Boolean
			Get
				Return False
			End Get
		End Property

		Protected Overrides Sub Clear()
			MyBase.Clear()
			_sizeGripRect = Rectangle.Empty
			_sizeBarRect = Rectangle.Empty
		End Sub

		Public Overridable Property SizeGripRect() As Rectangle
			Get
				Return _sizeGripRect
			End Get
			Set(ByVal value As Rectangle)
				_sizeGripRect = value
			End Set
		End Property
		Private _sizeGripRect As Rectangle

		Public Overridable Property SizeBarRect() As Rectangle
			Get
				Return _sizeBarRect
			End Get
			Set(ByVal value As Rectangle)
				_sizeBarRect = value
			End Set
		End Property
		Private _sizeBarRect As Rectangle

		''' <summary>
		''' Copies the current SizeGripRect into the grip info, so it must run after that rectangle
		''' is set. CalcContentRect calls it after its layout.
		''' </summary>
		Protected Overridable Sub UpdateSizeGripInfo()
			_gripObjectInfo.Style = PaintStyle
			If IsTopSizeBar Then
				_gripObjectInfo.GripPosition = If(IsLeftSizeGrip, SizeGripPosition.LeftTop, SizeGripPosition.RightTop)
			Else
				_gripObjectInfo.GripPosition = If(IsLeftSizeGrip, SizeGripPosition.LeftBottom, SizeGripPosition.RightBottom)
			End If
			_gripObjectInfo.Bounds = SizeGripRect
		End Sub

		Protected Overridable Function CalcGripSize() As Size
			UpdateSizeGripInfo()
			Dim result As New Size(10, 10)
			Dim g As Graphics = GInfo.AddGraphics(Nothing)
			Try
				' The painter measures through a cache over a temporary Graphics, and that cache
				' is removed again before the Graphics is released.
				GripObjectInfo.Cache = New GraphicsCache(g)
				result = GripPainter.CalcObjectMinBounds(GripObjectInfo).Size
				GripObjectInfo.Cache = Nothing
			Finally
				GInfo.ReleaseGraphics()
			End Try
			Return result
		End Function

		Protected Overridable Function CalcSizeBarHeight(ByVal gripSize As Size) As Integer
			If (Not ShowSizeBar) Then
				Return 0
			End If
			Dim result As Integer = Math.Max(gripSize.Height, CalcSizeBarContentHeight())
			' Adds 4 pixels of padding. For example, a 12-pixel grip with no bar content gives a
			' bar height of 16.
			result += 4
			Return result
		End Function

		Protected Overridable Function CalcSizeBarContentHeight() As Integer
			Return 0
		End Function

		Public Overrides Function CalcSizeByContentSize(ByVal contentSize As Size) As Size
			Dim result As Size = contentSize
			Dim g As Graphics = GInfo.AddGraphics(Nothing)
			Try
				' The bar height is added to the content height before the base class turns it
				' into a form size.
				contentSize.Height += CalcSizeBarHeight(CalcGripSize())
				result = MyBase.CalcSizeByContentSize(contentSize)
			Finally
				GInfo.ReleaseGraphics()
			End Try
			Return result
		End Function

		Protected Overrides Sub CalcContentRect(ByVal bounds As Rectangle)
			_sizeBarRect = Rectangle.Empty
			If ShowSizeBar Then
				Dim gripSize As Size = CalcGripSize()
				Dim sizeBarHeight As Integer = CalcSizeBarHeight(gripSize)
				' Example with bounds (0,0,200,150), a bottom bar and a 12 by 12 grip. The bar
				' height is 16, so the bar becomes (0,134,200,16) and the content height shrinks
				' to 134. The grip starts at (188,138) and ends at (186,136) after the inset.
				_sizeBarRect = bounds
				_sizeBarRect.Height = sizeBarHeight
				If IsTopSizeBar Then
					bounds.Y += sizeBarHeight
				Else
					_sizeBarRect.Y = bounds.Bottom - sizeBarHeight
				End If
				bounds.Height -= sizeBarHeight
				If ShowSizeGrip Then
					_sizeGripRect = _sizeBarRect
					_sizeGripRect.Size = gripSize
					If (Not IsTopSizeBar) Then
						_sizeGripRect.Y = _sizeBarRect.Bottom - gripSize.Height
					End If
					If (Not IsLeftSizeGrip) Then
						_sizeGripRect.X = _sizeBarRect.Right - gripSize.Width
					End If
					' Moves the grip 2 pixels inward from both edges of the bar, toward the bar's
					' center.
					_sizeGripRect.Offset(If(IsLeftSizeGrip, 2, -2), If(IsTopSizeBar, 2, -2))
				End If
			End If
			UpdateSizeGripInfo()
			MyBase.CalcContentRect(bounds)
		End Sub
	End Class
End Namespace
