' Draws one image inside a UI element's borders, with optional centering, scaling, aspect-ratio
' keeping, a border shadow, disabled or shadowed rendering and color remapping. Subclasses supply
' the Image. DrawImage reads ImageRect for the natural image size, positions the target rectangle
' and asks GetImageAttributes for per-draw attributes. It then hands everything to
' drawParams.DrawImage in a single call. AdjustImageDisplayRect and GetImageAttributes are
' overridable hooks called along that path. Several setters invalidate the element so the next
' paint uses the new state.
Imports System.Drawing.Imaging

Namespace Infragistics.Win
    Public MustInherit Class ImageUIElementBase
	  Inherits UIElement

	    Public MustOverride Property Image() As Image

	  #Region "Private Vars"

	    ''' <summary>
	    ''' When True the image is drawn to the target rectangle, and DrawImage skips centering
	    ''' because centering only applies at natural size.
	    ''' </summary>
	    Private _scaled As Boolean = False
	    Private _centerImage As Boolean = False
	    Private _maintainAspectRatio As Boolean = False
	    Private _drawBorderShadow As Boolean = False

	    ' Image border shadows
	    Private _borderShadowColor As Color = Color.FromArgb(0, 0, 0)
	    ''' <summary>
	    ''' Pixels removed from the right and bottom of the target rectangle when the border shadow
	    ''' is on; also passed to the draw call as the shadow depth.
	    ''' </summary>
	    Private _borderShadowDepth As Byte = 6
	    ''' <summary>
	    ''' Start and end alpha values for the border shadow, handed to the draw call together with
	    ''' the depth.
	    ''' </summary>
	    Private borderShadowStartAlpha As Byte = 128
	    Private borderShadowEndAlpha As Byte = 0

	    ''' <summary>
	    ''' Optional remap table that GetImageAttributes applies; Nothing means no remapping.
	    ''' </summary>
	    Private _colorMaps As System.Drawing.Imaging.ColorMap() = Nothing

	    Private _shadowed As Boolean = False
	    Private _reserveShadowSpace As Boolean = False

	  #End Region 'Private Vars

	 #Region "Constructor"

	  ''' <summary>
	  ''' The base constructor runs first, and then a Nothing parent is rejected. Subclasses can
	  ''' rely on Parent being set, which the Shadowed and ReserveShadowSpace setters depend on when
	  ''' they read Parent.IsDrawing.
	  ''' </summary>
	  Protected Sub New(ByVal parent As UIElement)
	   MyBase.New(parent)

	    ' Parent cannot be null, otherwise the draw params won't be valid.
	    If parent Is Nothing Then
		   Throw New ArgumentNullException
	    End If
	  End Sub

	  #End Region 'Constructor

	  #Region "Protected Methods"

	    ''' <summary>
	    ''' Hook to move or resize the image rectangle just before drawing; the default leaves it
	    ''' unchanged. DrawImage skips it when ReserveShadowSpace is True.
	    ''' </summary>
	    Protected Overridable Sub AdjustImageDisplayRect(ByRef displayRect As Rectangle)
	    End Sub

	    ''' <summary>
	    ''' Empty override so this element paints neither a back color nor a background image of its
	    ''' own, only the image.
	    ''' </summary>
	    Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
	    End Sub

	    Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
	    End Sub

	#End Region 'Protected Methods

	#Region "Base Class Overrides"

	  ''' <summary>
	  ''' Drawing is clipped to this element's bounds unless a subclass turns it off.
	  ''' </summary>
	  Protected Overrides ReadOnly Property ClipSelf() As Boolean
	   Get
		Return True
	   End Get
	  End Property

#Region "CenterImage"

    Public Overridable Property CenterImage() As Boolean
        Get
            Return Me._centerImage
        End Get
        Set(ByVal Value As Boolean)
            Me._centerImage = Value
        End Set
    End Property

#End Region 'CenterImage

#Region "BorderShadowColor"

    Public Property BorderShadowColor() As Color
        Get
            Return Me._borderShadowColor
        End Get
        Set(ByVal Value As Color)
            Me._borderShadowColor = Value
        End Set
    End Property

#End Region 'BorderShadowColor

#Region "BorderShadowDepth"

    Public Property BorderShadowDepth() As Byte
        Get
            Return Me._borderShadowDepth
        End Get
        Set(ByVal Value As Byte)
            Me._borderShadowDepth = Value
        End Set
    End Property

#End Region 'BorderShadowDepth

#Region "DrawBorderShadow"

    Public Property DrawBorderShadow() As Boolean
        Get
            Return Me._drawBorderShadow
        End Get
        Set(ByVal Value As Boolean)
            Me._drawBorderShadow = Value
        End Set
    End Property

#End Region 'DrawBorderShadow

#Region "MaintainAspectRatio"

    Public Property MaintainAspectRatio() As Boolean
        Get
            Return Me._maintainAspectRatio
        End Get
        Set(ByVal Value As Boolean)
            Me._maintainAspectRatio = Value
        End Set
    End Property

#End Region 'MaintainAspectRatio

#Region "Scaled"

    Public Property Scaled() As Boolean
        Get
            Return Me._scaled
        End Get
        Set(ByVal Value As Boolean)
            Me._scaled = Value
        End Set
    End Property

	   ''' <summary>
	   ''' Order matters. Centering uses the natural image size, then the hook or the shadow-space
	   ''' inset adjusts the rectangle, then a disabled or shadow copy is made, then the border
	   ''' shadow depth is carved out before the single draw call. Nothing is drawn when there is no
	   ''' image or its size is empty.
	   ''' </summary>
	   Protected Overrides Sub DrawImage(ByRef drawParams As UIElementDrawParams)
		 Dim picture As Image = Me.Image
		 If (picture Is Nothing) Then
		 Else
				Dim drawRect As Rectangle = Me.RectInsideBorders
				' This rect can end up being empty.
				Dim imageRect As Rectangle = Me.ImageRect
				If imageRect.IsEmpty Then
				Else
					' Example: a 20-pixel-wide area with a 16-pixel image gives X + (20-16)\2 = X
					' + 2. An image wider than the area keeps the left edge, and the intersect
					' trims the moved rectangle back inside the borders.
					If (Me.CenterImage AndAlso (Me.Scaled = False)) Then
						If (imageRect.Width < drawRect.Width) Then
							drawRect.X = (drawRect.X + ((drawRect.Width - imageRect.Width) \ 2))
						End If

						If (imageRect.Height < drawRect.Height) Then
							drawRect.Y = (drawRect.Y + ((drawRect.Height - imageRect.Height) \ 2))
						End If
						drawRect.Intersect(Me.RectInsideBorders)
					End If

					' ReserveShadowSpace replaces the subclass hook with a 1-pixel inset on every
					' side.
					If Not Me.ReserveShadowSpace Then
						Me.AdjustImageDisplayRect(drawRect)
					Else
						drawRect.Inflate(-1, -1)
					End If

					Dim imageAttributes As System.Drawing.Imaging.ImageAttributes = Me.GetImageAttributes(drawParams)

					' A disabled copy takes precedence over a shadow copy. Either one is a
					' temporary image that is disposed after drawing.
					Dim disabledImage As System.Drawing.Image = Nothing
					If Not Me.Enabled Then
						disabledImage = Infragistics.Win.DrawUtility.CreateDisabledImage(picture, drawParams.AppearanceData.GetBackColor(Me.Enabled), imageAttributes)
					ElseIf Me.Shadowed Then
						disabledImage = Infragistics.Win.DrawUtility.CreateShadowImage(picture, drawParams.AppearanceData.GetBackColor(Me.Enabled), imageAttributes)

						' The shadow copy gets 1 more pixel on every side. When ReserveShadowSpace
						' is also set, this cancels the inset made above.
						drawRect.Inflate(1, 1)
					End If

					Dim img As Image = If(disabledImage IsNot Nothing, disabledImage, picture)

					' Example: depth 6 on a 40x30 rectangle leaves 34x24 for the image, with the
					' removed space on the right and bottom.
					If Me._drawBorderShadow Then
						drawRect.Width -= Me._borderShadowDepth
						drawRect.Height -= Me._borderShadowDepth
					End If

					drawParams.DrawImage(img, drawRect, Me.Scaled, imageAttributes, _
									   Me.MaintainAspectRatio, Me.DrawBorderShadow, _
									   Me.BorderShadowColor, Me.borderShadowStartAlpha, _
									   Me.borderShadowEndAlpha, Me._borderShadowDepth)


					' The temporary image and the attributes are both created per draw, so they
					' are released here; the source picture is left alone.
					If disabledImage IsNot Nothing Then
						disabledImage.Dispose()
					End If

					If imageAttributes IsNot Nothing Then
						imageAttributes.Dispose()
					End If

				End If
		 End If
	  End Sub

	  ''' <summary>
	  ''' Natural image size placed at the origin. It is empty when there is no image or when
	  ''' reading the size throws.
	  ''' </summary>
	  Public ReadOnly Property ImageRect() As Rectangle
	   Get
		 Dim img As Image = Me.Image
		 If (img Is Nothing) Then
		  Return Rectangle.Empty
		 End If

		 Try
		  Return New Rectangle(0, 0, img.Width, img.Height)
		 Catch
		  Return Rectangle.Empty
		 End Try
	   End Get
	  End Property

	    ''' <summary>
	    ''' Lets other code in the assembly get the same attributes the overridable hook produces;
	    ''' the caller owns the result and must dispose it.
	    ''' </summary>
	    Friend Function InternalGetImageAttributes(ByRef drawParams As UIElementDrawParams) As Imaging.ImageAttributes
	        Return Me.GetImageAttributes(drawParams)
	    End Function

        ''' <summary>
        ''' Builds a new attributes object on each call, with no color key, and applies ColorMaps
        ''' when set; DrawImage disposes it after use.
        ''' </summary>
        Protected Overridable Function GetImageAttributes(ByRef drawParams As UIElementDrawParams) As Imaging.ImageAttributes
            Dim imageAttributes As New Imaging.ImageAttributes

            imageAttributes.ClearColorKey()

            If Not Me._colorMaps Is Nothing Then
                imageAttributes.SetRemapTable(Me._colorMaps)
            End If

            Return imageAttributes
        End Function


        ''' <summary>
        ''' Replacing the table repaints the element unless it is in the middle of painting.
        ''' </summary>
        Public Property ColorMaps() As System.Drawing.Imaging.ColorMap()
            Get
                Return Me._colorMaps
            End Get
            Set(ByVal Value As System.Drawing.Imaging.ColorMap())
                Me._colorMaps = Value

                If Not Me.IsDrawing Then
                    Me.Invalidate()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Setting the same value is ignored, so no needless repaint happens; a new value repaints
        ''' unless the parent is painting.
        ''' </summary>
        Public Property Shadowed() As Boolean
            Get
                Return Me._shadowed
            End Get
            Set(ByVal Value As Boolean)
                If Me._shadowed = Value Then
                    Return
                End If

                Me._shadowed = Value

                If Not Me.Parent.IsDrawing Then
                    Me.Invalidate()
                End If
            End Set
        End Property


        ''' <summary>
        ''' When True, DrawImage insets the rectangle by 1 pixel instead of calling
        ''' AdjustImageDisplayRect. The same early exit and repaint rule as Shadowed applies.
        ''' </summary>
        Public Property ReserveShadowSpace() As Boolean
            Get
                Return Me._reserveShadowSpace
            End Get
            Set(ByVal Value As Boolean)
                If Value = Me._reserveShadowSpace Then
                    Exit Property
                End If

                Me._reserveShadowSpace = Value

                If Not Me.Parent.IsDrawing Then
                    Me.Invalidate()
                End If
            End Set
        End Property

        Protected Overridable ReadOnly Property CanRenderDisabled() As Boolean
            Get
                Return True
            End Get
        End Property

#End Region 'Scaled

	#End Region 'Base Class Overrides

	#Region "ImageElementAccessibleObject"

	   ''' <summary>
	   ''' Accessibility object that reports image elements with the Graphic role; the shorter
	   ''' constructors pass Nothing for the name and description.
	   ''' </summary>
	   Public Class ImageElementAccessibleObject
		  Inherits UIElementAccessibleObject
		  
		#Region "Constructor"
		  
		  Public Sub New(ByVal element As ImageUIElementBase, ByVal defaultName As String, ByVal defaultDescription As String)
			 MyBase.New(element, defaultName, defaultDescription)
		  End Sub
		  
		  Public Sub New(ByVal element As ImageUIElementBase, ByVal defaultName As String)
			 Me.New(element, defaultName, Nothing)
		  End Sub
		  
		  Public Sub New(ByVal element As ImageUIElementBase)
			 Me.New(element, Nothing, Nothing)
		  End Sub
		  
		#End Region 'Constructor
		  
		#Region "Role"
		  
		  Public Overrides ReadOnly Property Role() As System.Windows.Forms.AccessibleRole
			 Get
				  Return System.Windows.Forms.AccessibleRole.Graphic
			 End Get
		  End Property
		  
		#End Region 'Role
		  
	   End Class

	#End Region 'ImageElementAccessibleObject
	  
   End Class
 
End Namespace
