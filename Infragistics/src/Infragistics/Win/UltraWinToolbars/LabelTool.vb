' Defines a tool that shows text and an optional image but cannot be activated. Its logical size
' starts from ButtonTool's size calculation with the button borders taken off. Its minimum width
' adds up text, image and padding. Its toolbar element is a LabelToolUIElement, reused where
' possible. LabelToolConverter lets the designer write a label as a call to the key constructor.
Imports System.ComponentModel.Design.Serialization
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinToolbars
Namespace Infragistics.Win.UltraWinToolbars

    ''' <summary>
    ''' The converter attribute makes designers use LabelToolConverter when generating code for a
    ''' label.
    ''' </summary>
    <Serializable(), TypeConverter(GetType(LabelTool.LabelToolConverter))> _
    Public Class LabelTool
        Inherits ToolBase
        Implements System.Runtime.Serialization.ISerializable

        Public Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub

        ''' <summary>
        ''' LabelTool keeps no extra fields, so serialization in both directions is left to
        ''' ToolBase.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Private Sub System_Runtime_Serialization_ISerializable_GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
            MyBase.GetObjectData(info, context)
        End Sub

        ''' <summary>
        ''' A label never becomes the active tool.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overrides ReadOnly Property CanActivate() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Friend Overrides ReadOnly Property CanSetToolWidth() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Friend Overrides Function CalculateLogicalSizeOfToolInstance() As System.Drawing.Size

            ' Reuses the button layout for text and image, then removes the border width on each
            ' side, since a label draws no border; neither dimension drops below DefaultSize. A
            ' helper width W becomes Max(DefaultSize.Width, W - 2 * DEFAULT_BORDER_WIDTH).
            Dim buttonToolSize As Size = ButtonTool.CalculateLogicalSizeOfToolInstanceHelper(Me)

            buttonToolSize.Width = Math.Max(Me.DefaultSize.Width, buttonToolSize.Width - 2 * ToolBase.DEFAULT_BORDER_WIDTH)
            buttonToolSize.Height = Math.Max(Me.DefaultSize.Height, buttonToolSize.Height - 2 * ToolBase.DEFAULT_BORDER_WIDTH)

            Return buttonToolSize

        End Function

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Protected Friend Overrides ReadOnly Property CanSetDisplayStyle() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Builds a new label with the same key and copies state through InitializeFrom, passing
        ''' cloneNewInstance on unchanged.
        ''' </summary>
        Protected Friend Overrides Function Clone(ByVal cloneNewInstance As Boolean) As ToolBase
            Dim clonedTool As New LabelTool(Me.Key)
            clonedTool.InitializeFrom(Me, cloneNewInstance)
            Return clonedTool
        End Function

        ''' <summary>
        ''' No accessible role and no default action, as suits a tool that cannot be activated.
        ''' </summary>
        Protected Overrides ReadOnly Property DefaultAccessibleRole() As System.Windows.Forms.AccessibleRole
            Get
                Return AccessibleRole.None
            End Get
        End Property

        Protected Overrides ReadOnly Property DefaultAction() As String
            Get
                Return Nothing
            End Get
        End Property

        Protected Friend Overrides ReadOnly Property DefaultTextHAlign() As HAlign
            Get
                ' Caption placement chooses the alignment only on a toolbar: text left of the
                ' image aligns left and text right of it aligns right. Every other placement, and
                ' every owner that is not a toolbar, gives centred text.
                If Me.OwnerIsToolbarInternal Then
                    Select Case Me.OwningToolbarInternal.SettingsResolved.CaptionPlacementResolved
                        Case TextPlacement.LeftOfImage : Return HAlign.Left
                        Case TextPlacement.RightOfImage : Return HAlign.Right
                    End Select
                End If
                Return HAlign.Center
            End Get
        End Property

        Protected Overrides Function GetToolbarUIElement(ByVal tool As ToolBase, ByVal parentElement As UIElement, ByVal previousElement As UIElement, ByVal drawAsActive As Boolean, ByVal drawAsPressed As Boolean) As UIElement
            Dim labelElement As LabelToolUIElement = Nothing

            ' Exact type check: an element of any other type, including a subclass, is replaced
            ' rather than re-initialized.
            If Not previousElement Is Nothing AndAlso previousElement.GetType() Is GetType(LabelToolUIElement) Then
                labelElement = TryCast(previousElement, LabelToolUIElement)
                labelElement.InitializeElement(tool)
            Else
                labelElement = New LabelToolUIElement(parentElement, tool)
            End If

            Return labelElement
        End Function

        Protected Friend Overrides Function GetToolbarUIElementType() As System.Type
            Return GetType(LabelToolUIElement)
        End Function

        ''' <summary>
        ''' Copies only base state, since a label has no state of its own.
        ''' </summary>
        Protected Friend Overrides Sub InitializeFrom(ByVal sourceTool As ToolBase, ByVal cloneNewInstance As Boolean)
            MyBase.InitializeFrom(sourceTool, cloneNewInstance)
        End Sub

        Protected Friend Overrides ReadOnly Property DefaultInstanceDisplaysTextOnToolbars() As Boolean
            Get
                Return True
            End Get
        End Property


        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overrides ReadOnly Property MinimumSize() As System.Drawing.Size
            Get
                Dim minSize As Size

                minSize = MyBase.MinimumSize

                ' Image padding counts only for an image shown on a toolbar.
                Dim imagePadding As Integer = 0
                If Me.InstanceDisplaysImage Then
                    If Me.OwnerIsToolbarInternal Then
                        imagePadding = ToolBase.DEFAULT_IMAGE_PADDING
                    End If
                End If

                Dim textPadding As Integer = 0
                If InstanceDisplaysImage Then
                    textPadding = ToolBase.DEFAULT_TEXT_PADDING
                End If


                Dim imageWidth As Integer = 0
                ' The image width likewise counts only on a toolbar.
                If InstanceDisplaysImage AndAlso Me.OwnerIsToolbarInternal Then
                    imageWidth = Me.ImageSizeToolbarResolved.Width
                End If

                Dim textWidth As Integer = 0

                ' The text width comes from GetTextSize and stays zero when no text shows.
                If Me.InstanceDisplaysText Then
                    textWidth = Me.GetTextSize().Width
                End If

                ' The image padding is added on both sides only when an image shows; the text
                ' padding always is, since LabelToolUIElement insets the text by it even without
                ' an image. Text 40 wide with no image gives 40 + 2*DEFAULT_TEXT_PADDING.
                ' The height stays the base minimum.
                minSize.Width = textWidth + imageWidth + 2 * ToolBase.DEFAULT_TEXT_PADDING + 2 * imagePadding
                Return minSize

            End Get
        End Property

        Friend Shared ReadOnly DEFAULT_LABEL_WIDTH As Integer = 100

#Region "LabelToolConverter Class"

        ''' <summary>
        ''' Converts labels to InstanceDescriptor so that generated code recreates them with New
        ''' LabelTool(key); other conversions fall through to ExpandableObjectConverter.
        ''' </summary>
        Public Class LabelToolConverter
            Inherits ExpandableObjectConverter
            Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
                If destinationType Is GetType(InstanceDescriptor) Then
                    Return True
                End If
                Return MyBase.CanConvertTo(context, destinationType)
            End Function

            Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
                If destinationType Is GetType(InstanceDescriptor) Then
                    ' Uses the constructor that takes a String key. False marks the descriptor as
                    ' incomplete, so the serializer also writes the label's other properties after
                    ' the constructor call.
                    Dim ctor As System.Reflection.ConstructorInfo = GetType(LabelTool).GetConstructor(New Type() {GetType(String)})
                    Dim label As LabelTool = CType(value, LabelTool)
                    Return New InstanceDescriptor(ctor, New Object() {label.Key}, False)
                End If
                Return MyBase.ConvertTo(context, culture, value, destinationType)
            End Function
        End Class

#End Region

    End Class
End Namespace
