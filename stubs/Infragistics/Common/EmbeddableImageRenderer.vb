' Stand-in for the control vendor's EmbeddableImageRenderer (Infragistics.Win), which is not in the code base.
' An editor that shows an image value (an Image, image bytes, or an index/key into the owner's image list; the
' default image when there is none), scaled to its element when asked, with an optional shadow. It does not edit.
' Written from the callers in Infragistics.
Imports System.IO

Namespace Infragistics.Win

    Public Class EmbeddableImageRenderer
        Inherits EmbeddableEditorBase

        Private _drawBorderShadow As Boolean
        Private _borderShadowColor As Color = SystemColors.ControlDark
        Private _borderShadowDepth As Integer = 2
        Private _maintainAspectRatio As Boolean = True
        Private _scaleImage As ScaleImage = ScaleImage.OnlyWhenNeeded
        Private _defaultImage As Image

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal defaultOwner As EmbeddableEditorOwnerBase)
            MyBase.New(defaultOwner)
        End Sub

        Public Property DrawBorderShadow() As Boolean
            Get
                Return Me._drawBorderShadow
            End Get
            Set(ByVal value As Boolean)
                Me._drawBorderShadow = value
            End Set
        End Property

        Public Property BorderShadowColor() As Color
            Get
                Return Me._borderShadowColor
            End Get
            Set(ByVal value As Color)
                Me._borderShadowColor = value
            End Set
        End Property

        Public Property BorderShadowDepth() As Integer
            Get
                Return Me._borderShadowDepth
            End Get
            Set(ByVal value As Integer)
                Me._borderShadowDepth = value
            End Set
        End Property

        Public Property MaintainAspectRatio() As Boolean
            Get
                Return Me._maintainAspectRatio
            End Get
            Set(ByVal value As Boolean)
                Me._maintainAspectRatio = value
            End Set
        End Property

        Public Property ScaleImage() As ScaleImage
            Get
                Return Me._scaleImage
            End Get
            Set(ByVal value As ScaleImage)
                Me._scaleImage = value
            End Set
        End Property

        Public Property DefaultImage() As Image
            Get
                Return Me._defaultImage
            End Get
            Set(ByVal value As Image)
                Me._defaultImage = value
            End Set
        End Property

        Protected Overrides Sub InitializeFrom(ByVal source As EmbeddableEditorBase)
            Dim other As EmbeddableImageRenderer = TryCast(source, EmbeddableImageRenderer)
            If other IsNot Nothing Then
                Me._drawBorderShadow = other._drawBorderShadow
                Me._borderShadowColor = other._borderShadowColor
                Me._borderShadowDepth = other._borderShadowDepth
                Me._maintainAspectRatio = other._maintainAspectRatio
                Me._scaleImage = other._scaleImage
                Me._defaultImage = other._defaultImage
            End If
            MyBase.InitializeFrom(source)
        End Sub

        ''' <summary>The image a value stands for, or the default image.</summary>
        Public Function GetImage(ByVal value As Object, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object) As Image
            Dim image As Image = TryCast(value, Image)
            If image Is Nothing Then
                Dim bytes As Byte() = TryCast(value, Byte())
                If bytes IsNot Nothing AndAlso bytes.Length > 0 Then
                    Try
                        image = Image.FromStream(New MemoryStream(bytes))
                    Catch ex As ArgumentException
                        image = Nothing
                    End Try
                End If
            End If
            If image Is Nothing AndAlso value IsNot Nothing AndAlso owner IsNot Nothing Then
                Dim list As ImageList = owner.GetImageList(ownerContext)
                If list IsNot Nothing Then
                    If TypeOf value Is Integer AndAlso CInt(value) >= 0 AndAlso CInt(value) < list.Images.Count Then
                        image = list.Images(CInt(value))
                    ElseIf TypeOf value Is String AndAlso list.Images.ContainsKey(CStr(value)) Then
                        image = list.Images(CStr(value))
                    End If
                End If
            End If
            If image Is Nothing Then image = Me._defaultImage
            Return image
        End Function

        Public Overrides Function DataValueToText(ByVal valueToConvert As Object, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object) As String
            Return String.Empty
        End Function

        Public Overrides Function GetSize(ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object, ByVal valueOnly As Boolean, ByVal fullyVisible As Boolean, ByVal ignoreBorders As Boolean) As Size
            Dim image As Image = Me.GetImage(owner.GetValue(ownerContext), owner, ownerContext)
            Dim size As Size = If(image Is Nothing, New Size(16, 16), image.Size)
            If Me._drawBorderShadow Then size = New Size(size.Width + Me._borderShadowDepth, size.Height + Me._borderShadowDepth)
            If Not ignoreBorders Then size = New Size(size.Width + 2, size.Height + 2)
            Return size
        End Function

        Public Overrides Function CanEditType(ByVal type As Type) As Boolean
            Return False
        End Function

        Public Overrides Function GetEmbeddableElement(ByVal parentElement As UIElement, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object, ByVal includeEditElements As Boolean, ByVal reserveSpaceForEditElements As Boolean, ByVal drawOuterBorders As Boolean, ByVal isToolTip As Boolean, ByVal previousElement As EmbeddableUIElementBase) As EmbeddableUIElementBase
            Dim element As EmbeddableImageRendererUIElement = TryCast(previousElement, EmbeddableImageRendererUIElement)
            If element Is Nothing OrElse element.Editor IsNot Me Then element = New EmbeddableImageRendererUIElement(parentElement, owner, Me, ownerContext)
            element.Initialize(owner, Me, ownerContext, includeEditElements, reserveSpaceForEditElements, drawOuterBorders, isToolTip)
            Return element
        End Function

        Public Overrides Function GetEmbeddableElementType() As Type
            Return GetType(EmbeddableImageRendererUIElement)
        End Function
    End Class

End Namespace
