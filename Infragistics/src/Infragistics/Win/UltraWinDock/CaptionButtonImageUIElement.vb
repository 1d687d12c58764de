' Shows the glyph of a dock pane caption button. The image comes from the owning
' PaneCaptionButtonUIElement through GetImage and is scaled from the constructor on. It is shifted
' by the draw cache's offset for the button's state, style and type, and recolored so black pixels
' take the current fore color. Setting Image directly throws.
Namespace Infragistics.Win.UltraWinDock

	Public Class CaptionButtonImageUIElement
		Inherits ImageUIElementBase

		Private captionElement As PaneCaptionButtonUIElement = Nothing

		Public Sub New(ByVal parent As PaneCaptionButtonUIElement)
			MyBase.New(parent)
			Me.captionElement = parent
			Me.Scaled = True
		End Sub

		Public Overrides Property Image() As Image
			Get
				Return Me.captionElement.GetImage()
			End Get
			Set(ByVal value As Image)
				Throw New NotSupportedException(SR.GetString("LE_V2_Exception_37"))
			End Set
		End Property

		Protected Overrides ReadOnly Property ClipSelf() As Boolean
			Get
				Return False
			End Get
		End Property

		Protected Overrides ReadOnly Property CanRenderDisabled() As Boolean
			Get
				Return False
			End Get
		End Property

		''' <summary>
		''' Returning True reports the element as already drawn by the theme.
		''' </summary>
		Protected Overrides Function DrawTheme(ByRef drawParams As UIElementDrawParams) As Boolean
			Return True
		End Function

		''' <summary>
		''' An empty offset leaves the rectangle as it is; any other offset moves the glyph without
		''' resizing it.
		''' </summary>
		Protected Overrides Sub AdjustImageDisplayRect(ByRef displayRect As Rectangle)
			Dim offset As Size = Infragistics.Win.DrawCache.GetButtonImageOffset(Me.captionElement.ButtonState, Me.captionElement.ButtonStyle, Me.captionElement.ButtonType, False)
			If Not offset.IsEmpty Then
				displayRect.Offset(offset.Width, offset.Height)
			End If
		End Sub

		''' <summary>
		''' The base attributes already carry any ColorMaps table. Setting this one-entry table
		''' replaces it, so only black is remapped, to the fore color for the current enabled state.
		''' </summary>
		Protected Overrides Function GetImageAttributes(ByRef drawParams As UIElementDrawParams) As System.Drawing.Imaging.ImageAttributes
			Dim imgAttributes As System.Drawing.Imaging.ImageAttributes

			imgAttributes = MyBase.GetImageAttributes(drawParams)

			If Not imgAttributes Is Nothing Then
				Dim colorMap As New System.Drawing.Imaging.ColorMap
				colorMap.OldColor = Color.Black
				colorMap.NewColor = drawParams.AppearanceData.GetForeColor(Me.Enabled)

				imgAttributes.SetRemapTable(New System.Drawing.Imaging.ColorMap() {colorMap})
			End If

			Return imgAttributes
		End Function


	End Class

End Namespace
