' Implements a button element that hosts one image-and-text child filling the area inside its
' borders. The child is created on first use and recreated if it has been disposed.
' PositionChildElements rebuilds the child list on each layout pass. Style returns the base
' ButtonStyle while it is left at Default, and the ButtonStyle override reads back through Style.
Namespace Infragistics.Win

	Public Class ImageAndTextButtonExUIElement
		Inherits ButtonUIElementBase

#Region "Constructor"

		Public Sub New(ByVal parent As UIElement)
			MyBase.New(parent)
		End Sub

#End Region

#Region "Member Variables"
		Private imageAndTextElementValue As ImageAndTextUIElementEx = Nothing
		Private styleValue As UIElementButtonStyle = UIElementButtonStyle.Default
#End Region

#Region "Properties"

#Region "Public"

#Region "ImageAndTextElement"
		Public ReadOnly Property ImageAndTextElement() As ImageAndTextUIElementEx
			Get
				' A disposed child is replaced rather than reused, so a disposal between layout
				' passes does not leave a dead element in the tree.
				If ((Not imageAndTextElementValue Is Nothing) AndAlso (imageAndTextElementValue.Disposed = True)) OrElse IsNothing(imageAndTextElementValue) Then _
					imageAndTextElementValue = New ImageAndTextUIElementEx(Me)

				Return imageAndTextElementValue
			End Get
		End Property
#End Region   'ImageAndTextElement

#Region "Style"

		Public Property Style() As UIElementButtonStyle
			Get
				If Me.styleValue = UIElementButtonStyle.Default Then
					' Calls MyBase because this class's ButtonStyle override returns Style, so
					' going through Me would recurse.
					Return MyBase.ButtonStyle
				End If
				Return styleValue
			End Get
			Set(ByVal Value As UIElementButtonStyle)
				If Me.styleValue <> Value Then
					Me.styleValue = Value
					' Child layout is invalidated only outside a paint pass.
					If Not IsDrawing Then Me.DirtyChildElements()
				End If
			End Set
		End Property

#End Region   ' Style 

#Region "ButtonStyle"

		Public Overrides ReadOnly Property ButtonStyle() As UIElementButtonStyle
			Get
				Return Style
			End Get
		End Property

#End Region

#End Region   ' Public

#End Region   ' Properties

#Region "Methods"

#Region "Private"

#Region "PositionchildElements"

		Protected Overrides Sub PositionChildElements()
			' Dropping the old collection before adding keeps repeated layout passes from
			' accumulating copies of the child.
			Me.childElementsCollection = Nothing
			Me.ImageAndTextElement.Rect = Me.RectInsideButtonBorders
			Me.ChildElements.Add(Me.ImageAndTextElement)
		End Sub

#End Region   ' PositionChildElements 

#End Region   ' Private 

#End Region   ' Methods

	End Class

End Namespace
