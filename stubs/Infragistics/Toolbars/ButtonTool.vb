' Stand-in for the control vendor's ButtonTool (Infragistics.Win.UltraWinToolbars): a tool that is clicked.
' Written from its callers in UltraWinToolbars.
Imports System.ComponentModel
Imports System.Runtime.Serialization

Namespace Infragistics.Win.UltraWinToolbars

    <Serializable()> _
    Public Class ButtonTool
        Inherits ToolBase
        Implements ISerializable

        Public Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            Me.GetObjectData(info, context)
        End Sub

        Public Overrides ReadOnly Property CanActivate() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides Function GetToolbarUIElement(ByVal tool As ToolBase, ByVal parentElement As UIElement, ByVal previousElement As UIElement, ByVal drawAsActive As Boolean, ByVal drawAsPressed As Boolean) As UIElement
            Dim element As ButtonToolUIElement = TryCast(previousElement, ButtonToolUIElement)
            If element IsNot Nothing AndAlso element.GetType() Is GetType(ButtonToolUIElement) Then
                element.InitializeElement(tool)
                Return element
            End If
            Return New ButtonToolUIElement(parentElement, tool, UIElementButtonType.PushButton)
        End Function

        Protected Friend Overrides Function GetToolbarUIElementType() As Type
            Return GetType(ButtonToolUIElement)
        End Function

        ''' <summary>The size of a button showing tool: its image and/or caption, padded, inside a border.</summary>
        Friend Shared Function CalculateLogicalSizeOfToolInstanceHelper(ByVal tool As ToolBase) As Size
            Dim width As Integer = 0
            Dim height As Integer = 0
            If tool.InstanceDisplaysImage Then
                Dim imageSize As Size = tool.ImageSizeToolbarResolved
                width += imageSize.Width + 2 * ToolBase.DEFAULT_IMAGE_PADDING
                height = Math.Max(height, imageSize.Height + 2 * ToolBase.DEFAULT_IMAGE_PADDING)
            End If
            If tool.InstanceDisplaysText Then
                Dim textSize As Size = tool.GetTextSize()
                If textSize.Width > 0 Then
                    width += textSize.Width + 2 * ToolBase.DEFAULT_TEXT_PADDING
                    height = Math.Max(height, textSize.Height + 2 * ToolBase.DEFAULT_IMAGE_PADDING)
                End If
            End If
            If tool.IsVertical Then
                Dim swap As Integer = width
                width = height
                height = swap
            End If
            width += 2 * ToolBase.DEFAULT_BORDER_WIDTH
            height += 2 * ToolBase.DEFAULT_BORDER_WIDTH
            Return New Size(Math.Max(width, ToolBase.DEFAULT_TOOL_WIDTH), Math.Max(height, ToolBase.DEFAULT_TOOL_HEIGHT))
        End Function

    End Class

End Namespace
