' Shows an image by handing the drawing to an embeddable image renderer, which gets the image and
' its display settings from an owner object tied to the control. Each property setter follows the
' same steps: store the value, copy it into any renderer that already exists, dirty the child UI
' elements once a handle exists, and raise a property-change notification. OnPropertyChanged
' reacts to the properties that affect layout by clearing the cached preferred size and, when
' AutoSize is on, resizing the control. The control UI element asks the renderer for an embeddable
' element and stretches it over the area inside the borders. The nested owner class answers the
' renderer's queries from the control's current state, and the accessible object exposes the
' renderer's accessible object as its single child.
#Region " Namespaces "

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports Infragistics.Shared

#End Region

Namespace Infragistics.Win.UltraWinEditors

    ''' <summary>
    ''' The control cannot be selected and is not a tab stop. It lazily holds two separate
    ''' renderers: ImageRenderer paints the control and is what the owner's GetEditor returns, while
    ''' ImageRendererExternal is handed out through IProvidesEmbeddableEditor. The setters keep both
    ''' renderers in sync.
    ''' </summary>
    <DesignerAttribute(GetType(Infragistics.Win.UltraWinEditors.UltraPictureBoxDesigner), GetType(System.ComponentModel.Design.IDesigner)), _
       ToolboxBitmapAttribute(GetType(Infragistics.Win.UltraWinEditors.UltraPictureBox)), _
       DefaultProperty("Image")> _
    Public Class UltraPictureBox
        Inherits UltraControlBase
        Implements IProvidesEmbeddableEditor
        Implements IUltraLicensedComponent

#Region "Member Vars"

        ''' <summary>
        ''' Both dimensions are Integer.MinValue, so this value marks "not computed" or "not saved"
        ''' without clashing with a real size such as 0x0.
        ''' </summary>
        Private Shared ReadOnly UninitializedSize As Size = New Size(Integer.MinValue, Integer.MinValue)

        ''' <summary>
        ''' Stays Nothing when validation throws FileNotFoundException or when the returned license
        ''' is not an UltraLicense, because TryCast yields Nothing in that case.
        ''' </summary>
        Private m_license As UltraLicense = Nothing

        ''' <summary>
        ''' Both renderers are created on first access. InitializeEditor copies the current field
        ''' values into them at that point, and the setters push later changes only into renderers
        ''' that already exist.
        ''' </summary>
        Private m_imageRenderer As EmbeddableImageRenderer = Nothing
        Private m_imageRendererExternal As EmbeddableImageRenderer = Nothing
        Private m_editorOwner As UltraPictureBoxEmbeddableEditorOwner = Nothing
        ''' <summary>
        ''' Typed as Object so data binding can supply any value. ApplyAutoSize treats both Nothing
        ''' and DBNull as "no image".
        ''' </summary>
        Private m_image As Object = Nothing
        Private controlElement As UltraPictureBoxControlUIElement = Nothing
        Private m_drawBorderShadow As Boolean = False
        Private m_borderShadowColor As Color = Color.Empty
        ''' <summary>
        ''' Starts at 5, which matches the DefaultValue attribute on BorderShadowDepth, so the
        ''' designer does not serialize an unchanged depth.
        ''' </summary>
        Private m_borderShadowDepth As Byte = 5
        Private m_maintainAspectRatio As Boolean = True
        Private m_scaleImage As ScaleImage = Infragistics.Win.ScaleImage.OnlyWhenNeeded
        Private m_borderStyle As UIElementBorderStyle = UIElementBorderStyle.Default
        Private m_appearanceHolder As AppearanceHolder = Nothing
        Private m_subObjectPropChangeHandler As SubObjectPropChangeEventHandler = Nothing
        Private m_autoSize As Boolean = False
        ''' <summary>
        ''' Cache for PreferredSize. DirtyPreferredSize resets it to the sentinel so that the next
        ''' read recomputes it.
        ''' </summary>
        Private m_preferredSize As Size = UltraPictureBox.UninitializedSize
        ''' <summary>
        ''' Size the control had just before AutoSize was turned on. It is restored when AutoSize is
        ''' turned off, but only if it was actually saved.
        ''' </summary>
        Private nonAutoSize As Size = UltraPictureBox.UninitializedSize
        Private m_imageTransparentColor As Color = Color.Empty
        ''' <summary>
        ''' Handed to the renderer through the owner's GetPadding. It is not copied into the
        ''' renderers.
        ''' </summary>
        Private m_padding As Size = System.Drawing.Size.Empty
        Private m_defaultImage As Image = Nothing

#End Region

        Public Sub New()
            MyBase.New()

            ' Validate license
            Try
                ' LicenseManager.Validate throws LicenseException when no valid license is found.
                ' That exception is not caught here, so it leaves the constructor.
                m_license = TryCast(System.ComponentModel.LicenseManager.Validate(GetType(UltraPictureBox), Me), UltraLicense)
            Catch ex As System.IO.FileNotFoundException
                ' Do Nothing - the Validate method throws a FileNotFoundException, not a
                ' LicenseException, if it can't find the .lic file.
            End Try

            ' Pairs with turning off the Selectable style and with the hidden Enter, Leave and key
            ' events further down: the picture box is display-only.
            Me.TabStop = False

            Me.SetStyle(ControlStyles.Selectable, False)
            ' ResizeRedraw repaints the whole client area on resize, because the image is laid out
            ' over the entire area inside the borders.
            Me.SetStyle(ControlStyles.ResizeRedraw, True)
            Me.SetStyle(ControlStyles.DoubleBuffer, False)
            ' UserPaint together with AllPaintingInWmPaint sends all drawing through the control's
            ' UI element tree instead of the default background paint.
            Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            Me.SetStyle(ControlStyles.UserPaint, True)
            ' Lets a transparent BackColor show the parent behind the image.
            Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        End Sub

#Region "Properties"

#Region "ImageRenderer"

        ''' <summary>
        ''' Returns the image renderer used for displaying the image.
        ''' </summary>
        Protected Friend ReadOnly Property ImageRenderer() As EmbeddableImageRenderer
            Get
                ' Creating the renderer on first access and running InitializeEditor straight away
                ' means a renderer made after properties were set still picks up those values.
                If Me.m_imageRenderer Is Nothing Then
                    Me.m_imageRenderer = New EmbeddableImageRenderer(Me.EditorOwner)
                    Me.InitializeEditor(Me.m_imageRenderer)
                End If

                Return Me.m_imageRenderer
            End Get
        End Property

        ''' <summary>
        ''' The setters check this so that changing a property never forces a renderer to be created
        ''' just to receive the value.
        ''' </summary>
        Protected ReadOnly Property HasImageRenderer() As Boolean
            Get
                Return Me.m_imageRenderer IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' A second, independent renderer exposed through IProvidesEmbeddableEditor.Editor. It
        ''' shares the same owner and the same initial settings as ImageRenderer.
        ''' </summary>
        Protected Friend ReadOnly Property ImageRendererExternal() As EmbeddableImageRenderer
            Get
                If Me.m_imageRendererExternal Is Nothing Then
                    Me.m_imageRendererExternal = New EmbeddableImageRenderer(Me.EditorOwner)
                    Me.InitializeEditor(Me.m_imageRendererExternal)
                End If

                Return Me.m_imageRendererExternal
            End Get
        End Property

        Protected ReadOnly Property HasImageRendererExternal() As Boolean
            Get
                Return Me.m_imageRendererExternal IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' One owner per control, shared by both renderers, so every query they make resolves
        ''' against this same control.
        ''' </summary>
        Protected Friend Overridable ReadOnly Property EditorOwner() As UltraPictureBoxEmbeddableEditorOwner
            Get
                If Me.m_editorOwner Is Nothing Then
                    Me.m_editorOwner = New UltraPictureBoxEmbeddableEditorOwner(Me)
                End If

                Return Me.m_editorOwner
            End Get
        End Property

        ''' <summary>
        ''' Copies only the six settings that the renderer keeps itself. BorderStyle,
        ''' ImageTransparentColor and Padding are not copied, because the owner reads them from the
        ''' control each time they are needed.
        ''' </summary>
        Private Sub InitializeEditor(ByVal editor As EmbeddableImageRenderer)

            editor.DrawBorderShadow = Me.m_drawBorderShadow
            editor.BorderShadowColor = Me.m_borderShadowColor
            editor.BorderShadowDepth = Me.m_borderShadowDepth
            editor.MaintainAspectRatio = Me.m_maintainAspectRatio
            editor.ScaleImage = Me.m_scaleImage
            editor.DefaultImage = Me.m_defaultImage

        End Sub

#End Region

        ''' <summary>
        ''' Created once. Its DirtyChildElements is what makes PositionChildElements rebuild the
        ''' image element after a property changes.
        ''' </summary>
        Protected Overrides ReadOnly Property ControlUIElement() As Infragistics.Win.ControlUIElementBase
            Get
                If Me.controlElement Is Nothing Then
                    Me.controlElement = New UltraPictureBoxControlUIElement(Me)
                End If

                Return Me.controlElement
            End Get
        End Property

        ''' <summary>
        ''' A new control starts at 100 by 50 pixels until it is resized or auto-sized.
        ''' </summary>
        Protected Overrides ReadOnly Property DefaultSize() As System.Drawing.Size
            Get
                Return New Size(100, 50)
            End Get
        End Property

        ''' <summary>
        ''' The delegate is created once and cached, so AddHandler in the Appearance accessors and
        ''' RemoveHandler in Dispose use the same instance.
        ''' </summary>
        Protected ReadOnly Property SubObjectPropChangeHandler() As SubObjectPropChangeEventHandler
            Get
                If Me.m_subObjectPropChangeHandler Is Nothing Then
                    Me.m_subObjectPropChangeHandler = New SubObjectPropChangeEventHandler(AddressOf Me.OnSubObjectPropChange)
                End If

                Return Me.m_subObjectPropChangeHandler
            End Get
        End Property

        ''' <summary>
        ''' Bindable, so a data source can push values into Image directly. Whatever type is stored
        ''' here reaches the renderer unchanged through the owner's GetValue.
        ''' </summary>
        <LocalizedDescription("LD_UltraPictureBox_P_Image"), _
        LocalizedCategory("LC_Appearance"), _
        DefaultValue(CType(Nothing, String)), _
        Bindable(BindableSupport.Yes), _
        Editor(GetType(ImageEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property Image() As Object
            Get
                Return Me.m_image
            End Get
            Set(ByVal value As Object)
                ' The comparison is by reference, so assigning the same instance again raises
                ' neither the notification nor ImageChanged. A different object with equal content
                ' still counts as a change.
                If Object.ReferenceEquals(value, Me.m_image) Then
                    Return
                End If

                Me.m_image = value

                ' Dirtying is skipped before the handle exists; notifying and raising the event
                ' still happen.
                If Me.IsHandleCreated Then
                    Me.ControlUIElement.DirtyChildElements()
                End If

                ' Image is one of the ids for which OnPropertyChanged clears the preferred-size
                ' cache. ImageChanged is raised only after that notification.
                Me.NotifyPropChange(UltraPictureBoxPropertyIds.Image)
                Me.OnImageChanged(EventArgs.Empty)
            End Set
        End Property

        <LocalizedDescription("LD_UltraPictureBox_P_DrawBorderShadow"), _
        LocalizedCategory("LC_Appearance"), _
        DefaultValue(False)> _
        Public Property DrawBorderShadow() As Boolean
            Get
                Return Me.m_drawBorderShadow
            End Get

            Set(ByVal value As Boolean)

                ' Nothing happens when the value is unchanged. Otherwise the value is stored,
                ' copied into whichever renderers exist, the elements are dirtied and a
                ' notification is raised. The other renderer-backed setters follow the same order.
                If Me.m_drawBorderShadow <> value Then

                    Me.m_drawBorderShadow = value

                    If Me.HasImageRenderer Then
                        Me.ImageRenderer.DrawBorderShadow = value
                    End If

                    If Me.HasImageRendererExternal Then
                        Me.ImageRendererExternal.DrawBorderShadow = value
                    End If

                    If Me.IsHandleCreated Then
                        Me.ControlUIElement.DirtyChildElements()
                    End If

                    Me.NotifyPropChange(UltraPictureBoxPropertyIds.DrawBorderShadow)
                End If
            End Set
        End Property

        <LocalizedDescription("LD_UltraPictureBox_P_BorderShadowColor"), _
          LocalizedCategory("LC_Appearance"), _
          DefaultValue(GetType(Color), Nothing)> _
        Public Property BorderShadowColor() As Color
            Get
                Return Me.m_borderShadowColor
            End Get

            Set(ByVal value As Color)

                ' Color equality also compares how a color was made, so a named color and a color
                ' with the same ARGB value count as different and take this branch.
                If Me.m_borderShadowColor <> value Then
                    Me.m_borderShadowColor = value

                    If Me.HasImageRenderer Then
                        Me.ImageRenderer.BorderShadowColor = value
                    End If
                    If Me.HasImageRendererExternal Then
                        Me.ImageRendererExternal.BorderShadowColor = value
                    End If

                    If Me.IsHandleCreated Then
                        Me.ControlUIElement.DirtyChildElements()
                    End If

                    Me.NotifyPropChange(UltraPictureBoxPropertyIds.BorderShadowColor)
                End If
            End Set
        End Property

        <LocalizedDescription("LD_UltraPictureBox_P_BorderShadowDepth"), _
          LocalizedCategory("LC_Appearance"), _
          DefaultValue(CType(5, Byte))> _
        Public Property BorderShadowDepth() As Byte
            Get
                Return Me.m_borderShadowDepth
            End Get
            Set(ByVal value As Byte)
                ' BorderShadowDepth is in the id list that OnPropertyChanged uses to clear the
                ' preferred size, because the depth can change the measured size.
                ' BorderShadowColor is not in that list.
                If Me.m_borderShadowDepth <> value Then
                    Me.m_borderShadowDepth = value

                    If Me.HasImageRenderer Then
                        Me.ImageRenderer.BorderShadowDepth = value
                    End If
                    If Me.HasImageRendererExternal Then
                        Me.ImageRendererExternal.BorderShadowDepth = value
                    End If

                    If Me.IsHandleCreated Then
                        Me.ControlUIElement.DirtyChildElements()
                    End If

                    Me.NotifyPropChange(UltraPictureBoxPropertyIds.BorderShadowDepth)
                End If
            End Set
        End Property

        <LocalizedDescription("LD_UltraPictureBox_P_MaintainAspectRatio"), _
           LocalizedCategory("LC_Appearance"), _
           DefaultValue(True)> _
        Public Property MaintainAspectRatio() As Boolean
            Get
                Return Me.m_maintainAspectRatio
            End Get

            Set(ByVal value As Boolean)

                If Me.m_maintainAspectRatio <> value Then
                    Me.m_maintainAspectRatio = value

                    If Me.HasImageRenderer Then
                        Me.ImageRenderer.MaintainAspectRatio = value
                    End If
                    If Me.HasImageRendererExternal Then
                        Me.ImageRendererExternal.MaintainAspectRatio = value
                    End If

                    If Me.IsHandleCreated Then
                        Me.ControlUIElement.DirtyChildElements()
                    End If

                    Me.NotifyPropChange(UltraPictureBoxPropertyIds.MaintainAspectRatio)
                End If
            End Set
        End Property

        <LocalizedDescription("LD_UltraPictureBox_P_ScaleImage"), _
          LocalizedCategory("LC_Appearance"), _
          DefaultValue(Infragistics.Win.ScaleImage.OnlyWhenNeeded)> _
        Public Property ScaleImage() As ScaleImage
            Get
                Return Me.m_scaleImage
            End Get

            Set(ByVal value As ScaleImage)

                ' This setter returns early on an equal value before validating. An undefined
                ' value then throws InvalidEnumArgumentException and leaves the field and the
                ' renderers unchanged.
                If Me.m_scaleImage = value Then
                    Return
                End If

                If Not System.Enum.IsDefined(GetType(ScaleImage), value) Then
                    Throw New InvalidEnumArgumentException("ScaleImage", CInt(value), GetType(ScaleImage))
                End If

                Me.m_scaleImage = value

                ' ScaleImage is not among the ids that clear the preferred-size cache, so changing
                ' it alone does not re-run AutoSize.
                If Me.HasImageRenderer Then
                    Me.ImageRenderer.ScaleImage = value
                End If
                If Me.HasImageRendererExternal Then
                    Me.ImageRendererExternal.ScaleImage = value
                End If

                If Me.IsHandleCreated Then
                    Me.ControlUIElement.DirtyChildElements()
                End If

                Me.NotifyPropChange(UltraPictureBoxPropertyIds.ScaleImage)
            End Set
        End Property

        <LocalizedDescription("LD_UltraPictureBox_P_BorderStyle"), _
          LocalizedCategory("LC_Appearance"), _
          DefaultValue(UIElementBorderStyle.Default)> _
        Public Property BorderStyle() As UIElementBorderStyle
            Get
                Return Me.m_borderStyle
            End Get
            Set(ByVal value As UIElementBorderStyle)
                ' Validation runs only when the value actually differs. An undefined value throws
                ' before anything is stored.
                If Me.m_borderStyle <> value Then
                    If Not System.Enum.IsDefined(GetType(UIElementBorderStyle), value) Then
                        Throw New InvalidEnumArgumentException("BorderStyle", CInt(value), GetType(UIElementBorderStyle))
                    End If

                    Me.m_borderStyle = value

                    ' BorderStyle is not copied into the renderers. The owner's GetBorderStyle
                    ' reads BorderStyleResolved from the control whenever the element is built.
                    If Me.IsHandleCreated Then
                        Me.ControlUIElement.DirtyChildElements()
                    End If

                    Me.NotifyPropChange(UltraPictureBoxPropertyIds.BorderStyle)
                End If
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        Browsable(False)> _
        Public ReadOnly Property BorderStyleResolved() As UIElementBorderStyle
            Get
                ' Maps Default to None and passes every other style through. For example, Default
                ' gives None, while Solid stays Solid.
                Return If(Me.m_borderStyle = UIElementBorderStyle.Default, UIElementBorderStyle.None, Me.m_borderStyle)
            End Get
        End Property

        <LocalizedDescription("LD_UltraPictureBox_P_Appearance"), _
           LocalizedCategory("LC_Appearance"), _
           DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property Appearance() As AppearanceBase
            Get
                ' Reading Appearance creates the holder and subscribes to its changes.
                ' HasAppearance can be used to check for an appearance without creating one.
                If Me.m_appearanceHolder Is Nothing Then
                    Me.m_appearanceHolder = New AppearanceHolder()
                    AddHandler Me.m_appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Return Me.m_appearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)

                ' The value is assigned when there is no holder yet, when the holder has no
                ' appearance, or when a different instance is passed in. Setting the appearance it
                ' already holds does nothing and raises no notification.
                If Me.m_appearanceHolder Is Nothing OrElse Not Me.m_appearanceHolder.HasAppearance OrElse value IsNot Me.m_appearanceHolder.Appearance Then
                    If Me.m_appearanceHolder Is Nothing Then
                        Me.m_appearanceHolder = New AppearanceHolder()
                        AddHandler Me.m_appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me.m_appearanceHolder.Appearance = value
                    Me.NotifyPropChange(UltraPictureBoxPropertyIds.Appearance)
                End If
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
          Browsable(False)> _
        Public ReadOnly Property HasAppearance() As Boolean
            Get
                ' Short-circuits on a missing holder, so this check never creates one.
                Return Not Me.m_appearanceHolder Is Nothing AndAlso Me.m_appearanceHolder.HasAppearance
            End Get
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Function ShouldSerializeAppearance() As Boolean
            ' Follows the ShouldSerialize naming convention that the designer uses to decide
            ' whether to write Appearance into generated code.
            Return Me.HasAppearance AndAlso Me.m_appearanceHolder.ShouldSerialize()
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAppearance()

            ' Resets the holder only when an appearance exists, so resetting an untouched control
            ' raises no notification.
            If Me.HasAppearance Then
                Me.m_appearanceHolder.Reset()
                Me.NotifyPropChange(UltraPictureBoxPropertyIds.Appearance)
            End If
        End Sub


        <LocalizedDescription("LD_UltraPictureBox_P_AutoSize"), _
          LocalizedCategory("LC_Behavior"), _
          DefaultValue(False)> _
        Public Property AutoSize() As Boolean
            Get
                Return Me.m_autoSize
            End Get
            Set(value As Boolean)
                If Me.m_autoSize <> value Then
                    Me.m_autoSize = value

                    ' FixedHeight and FixedWidth are turned on together with AutoSize and turned
                    ' off with it, so the size can only be changed in code while AutoSize is on.
                    SetStyle(ControlStyles.FixedHeight, value)
                    SetStyle(ControlStyles.FixedWidth, value)

                    ' Turning AutoSize on saves the current size. Turning it off restores that
                    ' size only if it is non-negative, which means it was saved. For example, a
                    ' 200x100 box auto-sized to 64x64 returns to 200x100.
                    If value Then
                        nonAutoSize = MyBase.Size
                    Else
                        If nonAutoSize.Width >= 0 AndAlso nonAutoSize.Height >= 0 Then
                            MyBase.Size = nonAutoSize
                        End If
                    End If

                    ' AutoSize is in OnPropertyChanged's id list, so turning it on clears the
                    ' cache and, once the control is created, resizes it to the image.
                    Me.NotifyPropChange(UltraPictureBoxPropertyIds.AutoSize)
                End If
            End Set
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Overloads ReadOnly Property PreferredSize() As Size
            Get
                ' Computed on the first read after a reset and served from the cache after that,
                ' until DirtyPreferredSize puts the sentinel back.
                If UltraPictureBox.UninitializedSize = Me.m_preferredSize Then
                    Me.m_preferredSize = Me.CalculatePreferredSize()
                End If

                Return Me.m_preferredSize
            End Get
        End Property

        <LocalizedDescription("LD_UltraTextEditor_P_ImageTransparentColor"), _
          LocalizedCategory("LC_Appearance"), _
          DefaultValue(GetType(Color), "")> _
        Public Property ImageTransparentColor() As Color
            Get
                Return Me.m_imageTransparentColor
            End Get

            Set(ByVal value As Color)

                ' Not copied into the renderers. The owner's GetImageTransparentColor returns the
                ' current value whenever the renderer asks for it.
                If Me.m_imageTransparentColor <> value Then
                    Me.m_imageTransparentColor = value

                    If Me.IsHandleCreated Then
                        Me.ControlUIElement.DirtyChildElements()
                    End If

                    Me.NotifyPropChange(UltraPictureBoxPropertyIds.ImageTransparentColor)
                End If
            End Set
        End Property

        <LocalizedDescription("LD_UltraPictureBox_P_Padding"), _
          LocalizedCategory("LC_Appearance"), _
          DefaultValue(GetType(Size), "0,0")> _
        Public Property Padding() As Size
            Get
                Return Me.m_padding
            End Get
            Set(ByVal value As Size)
                ' Padding is in the preferred-size id list, so a change resizes an auto-sized
                ' control.
                If Me.m_padding <> value Then
                    Me.m_padding = value

                    If Me.IsHandleCreated Then
                        Me.ControlUIElement.DirtyChildElements()
                    End If

                    Me.NotifyPropChange(UltraPictureBoxPropertyIds.Padding)
                End If
            End Set
        End Property

        <LocalizedDescription("LD_UltraPictureBox_P_DefaultImage"), _
          LocalizedCategory("LC_Appearance"), _
          DefaultValue(CType(Nothing, String))> _
        Public Property DefaultImage() As Image
            Get
                Return Me.m_defaultImage
            End Get
            Set(ByVal value As Image)
                ' Compared by reference like Image. When Image is Nothing or DBNull, a non-Nothing
                ' DefaultImage is enough for ApplyAutoSize to resize the control.
                If Object.ReferenceEquals(Me.m_defaultImage, value) = False Then
                    Me.m_defaultImage = value

                    If Me.HasImageRenderer Then
                        Me.ImageRenderer.DefaultImage = value
                    End If
                    If Me.HasImageRendererExternal Then
                        Me.ImageRendererExternal.DefaultImage = value
                    End If

                    If Me.IsHandleCreated Then
                        Me.ControlUIElement.DirtyChildElements()
                    End If

                    Me.NotifyPropChange(UltraPictureBoxPropertyIds.DefaultImage)
                End If
            End Set
        End Property


#Region "Shadowed Properties"

#Region "Shadowed Public Properties"

        ''' <summary>
        ''' These overrides change only designer and editor visibility. Getting and setting pass
        ''' straight to the base control.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never), _
         Browsable(False)> _
        Public Overrides Property BackgroundImage() As Image
            Get
                Return MyBase.BackgroundImage
            End Get
            Set(ByVal value As Image)
                MyBase.BackgroundImage = value
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never), _
         Browsable(False)> _
        Public Overrides Property Font() As Font
            Get
                Return MyBase.Font
            End Get
            Set(ByVal value As Font)
                MyBase.Font = value
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never), _
         Browsable(False)> _
        Public Overrides Property ForeColor() As Color
            Get
                Return MyBase.ForeColor
            End Get
            Set(ByVal value As Color)
                MyBase.ForeColor = value
            End Set
        End Property

        ''' <summary>
        ''' The DefaultValue of False matches the constructor's TabStop = False, so the designer
        ''' writes TabStop only when it is turned back on.
        ''' </summary>
        <DefaultValue(False)> _
        Public Overloads Property TabStop() As Boolean
            Get
                Return MyBase.TabStop
            End Get
            Set(ByVal value As Boolean)
                MyBase.TabStop = value
            End Set
        End Property

#End Region ' Shadowed Public Properties

#Region "Shadowed Protected Properties"

        ''' <summary>
        ''' A control that takes no text input starts with input method editing disabled.
        ''' </summary>
        Protected Overrides ReadOnly Property DefaultImeMode() As ImeMode
            Get
                Return ImeMode.Disable
            End Get
        End Property

#End Region ' Shadowed Protected Properties

#Region "Shadowed Public Properties"

        <EditorBrowsable(EditorBrowsableState.Never), _
         Browsable(False)> _
        Public Overloads Property ImeMode() As ImeMode
            Get
                Return MyBase.ImeMode
            End Get
            Set(ByVal value As ImeMode)
                MyBase.ImeMode = value
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never), _
         Browsable(False)> _
        Public Overrides Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                MyBase.Text = value
            End Set
        End Property

#End Region ' Shadowed Public Properties

#End Region ' Shadowed Properties

#End Region ' Properties

#Region "Methods"

        ''' <summary>
        ''' Reacts only when the change comes from the root appearance the holder owns. The incoming
        ''' change info is passed on with the notification, so listeners can see which appearance
        ''' property changed.
        ''' </summary>
        Protected Overridable Sub OnSubObjectPropChange(ByVal propChangeInfo As PropChangeInfo)

            If Me.HasAppearance AndAlso propChangeInfo.Source Is Me.m_appearanceHolder.RootAppearance Then

                If Me.IsHandleCreated Then
                    Me.ControlUIElement.DirtyChildElements()
                End If

                Me.NotifyPropChange(UltraPictureBoxPropertyIds.Appearance, propChangeInfo)
            End If
        End Sub

        ''' <summary>
        ''' The handler is removed before the holder is dropped, so the holder keeps no reference
        ''' back to this control. Each renderer that was created is disposed, and the base class is
        ''' disposed last.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)

            If disposing Then
                If Not Me.m_appearanceHolder Is Nothing Then
                    RemoveHandler Me.m_appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    Me.m_appearanceHolder = Nothing
                End If

                If Me.m_imageRenderer IsNot Nothing Then
                    Me.m_imageRenderer.Dispose()
                    Me.m_imageRenderer = Nothing
                End If

                If Me.m_imageRendererExternal IsNot Nothing Then
                    Me.m_imageRendererExternal.Dispose()
                    Me.m_imageRendererExternal = Nothing
                End If

            End If

            MyBase.Dispose(disposing)
        End Sub

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
         Protected Overrides Sub SetBoundsCore(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal specified As System.Windows.Forms.BoundsSpecified)
            If Me.Created AndAlso Me.m_autoSize Then
            End If

            MyBase.SetBoundsCore(x, y, width, height, specified)
        End Sub

        ''' <summary>
        ''' Measures through the painting renderer, passing the owner and the control as context.
        ''' Accessing ImageRenderer here creates it if it does not exist yet.
        ''' </summary>
        Private Function CalculatePreferredSize() As Size

            Return Me.ImageRenderer.GetSize(Me.EditorOwner, Me, False, True, True)

        End Function

        ''' <summary>
        ''' The cache is always cleared first, so the PreferredSize read inside ApplyAutoSize
        ''' recomputes the size. Before the control is created, only the cache is cleared, and
        ''' OnCreateControl applies AutoSize later.
        ''' </summary>
        Private Sub DirtyPreferredSize()
            Me.m_preferredSize = UltraPictureBox.UninitializedSize

            If Not Me.Created Then Return

            If Me.AutoSize Then
                Me.ApplyAutoSize()
            End If
        End Sub

        ''' <summary>
        ''' When there is neither an Image nor a DefaultImage, the control keeps its current size
        ''' instead of shrinking to an empty measurement.
        ''' </summary>
        Private Sub ApplyAutoSize()

            If Me.Image Is Nothing OrElse TypeOf Me.Image Is System.DBNull Then
                If Me.DefaultImage Is Nothing Then
                    Return  ' No image so just return that no image is available
                End If
            End If

            ' Sets the base Size directly, using the cached or freshly computed PreferredSize.
            MyBase.Size = PreferredSize
        End Sub

        ''' <summary>
        ''' Applies any AutoSize request that DirtyPreferredSize deferred because the control was
        ''' not yet created.
        ''' </summary>
        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()

            If Me.AutoSize Then
                Me.ApplyAutoSize()
            End If
        End Sub

        ''' <summary>
        ''' Handles two id families: this control's own property ids and the base control's ids,
        ''' where FlatMode also affects the measured size. Ids not listed, such as ScaleImage,
        ''' MaintainAspectRatio, Appearance and the color properties, leave the cache as it is. The
        ''' base handler runs after the size has been updated.
        ''' </summary>
        Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)

            If TypeOf e.ChangeInfo.PropId Is UltraPictureBoxPropertyIds Then
                Dim propid As UltraPictureBoxPropertyIds = CType(e.ChangeInfo.PropId, UltraPictureBoxPropertyIds)
                Select Case propid
                    Case UltraPictureBoxPropertyIds.Image, _
                        UltraPictureBoxPropertyIds.DrawBorderShadow, _
                        UltraPictureBoxPropertyIds.BorderStyle, _
                        UltraPictureBoxPropertyIds.BorderShadowDepth, _
                        UltraPictureBoxPropertyIds.AutoSize, _
                        UltraPictureBoxPropertyIds.Padding, _
                        UltraPictureBoxPropertyIds.DefaultImage

                        Me.DirtyPreferredSize()

                    Case Else
                        ' Do nothing!
                End Select
            ElseIf TypeOf e.ChangeInfo.PropId Is UltraControlPropIds Then
                Dim propid As UltraControlPropIds = CType(e.ChangeInfo.PropId, UltraControlPropIds)
                Select Case propid
                    Case UltraControlPropIds.FlatMode
                        Me.DirtyPreferredSize()
                    Case Else
                        ' Do nothing!
                End Select
            End If

            MyBase.OnPropertyChanged(e)
        End Sub

        Protected Overrides Function CreateAccessibilityInstance() As System.Windows.Forms.AccessibleObject
            Return New UltraPictureBoxControlAccessibleObject(Me)
        End Function

        ''' <summary>
        ''' Only Reorder and ValueChange are forwarded, with child id 0, and nothing is sent before
        ''' the handle exists.
        ''' </summary>
        Protected Friend Overridable Sub OnEditorAccessibleEventOccurred(ByVal eventId As AccessibleEvents)
            If Not Me.IsHandleCreated Then Return

            Select Case eventId
                Case AccessibleEvents.Reorder, AccessibleEvents.ValueChange
                    MyBase.AccessibilityNotifyClients(eventId, 0)

            End Select
        End Sub

#Region "IProvidesEmbeddableEditor Interface Implementation"

        ''' <summary>
        ''' Outside consumers receive ImageRendererExternal, not the instance that paints this
        ''' control.
        ''' </summary>
        Private ReadOnly Property Editor() As EmbeddableEditorBase Implements IProvidesEmbeddableEditor.Editor
            Get
                Return Me.ImageRendererExternal
            End Get
        End Property

#End Region ' IProvidesEmbeddableEditor Interface Implementation

#End Region ' Methods

#Region "Overrides"

#Region "Hiding Property About"

        ''' <summary>
        ''' Always returns Nothing. The property exists only so the design-time editor can show its
        ''' dialog from the property grid.
        ''' </summary>
        <LocalizedDescription("LD_UltraProgressBar_P_About"), _
         DesignOnly(True), _
         EditorBrowsable(EditorBrowsableState.Never), _
         LocalizedCategory("LC_Design"), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
         ParenthesizePropertyName(True), _
         Editor(GetType(AboutDialogEditor), GetType(UITypeEditor))> _
        Public ReadOnly Property About() As Object
            Get
                Return Nothing
            End Get
        End Property
#End Region

#Region "Implementation of IUltraLicensedComponent"

        ''' <summary>
        ''' Returns whatever the constructor's validation produced, which may be Nothing.
        ''' </summary>
        Private ReadOnly Property License() As UltraLicense Implements IUltraLicensedComponent.License
            Get
                Return Me.m_license
            End Get
        End Property

#End Region

#End Region

#Region "Events"

        ''' <summary>
        ''' Occurs when the Image property has been modified.
        ''' </summary>
        <LocalizedDescription("LD_UltraPictureBoxControlAccessibleObject_P_ImageChanged"), _
         LocalizedCategory("LC_Property Changed")> _
        Public Event ImageChanged As EventHandler

        ''' <summary>
        ''' Called from the Image setter after the property-change notification. An override must
        ''' call this base method for ImageChanged to be raised.
        ''' </summary>
        Protected Overridable Sub OnImageChanged(ByVal e As EventArgs)
            RaiseEvent ImageChanged(Me, e)
        End Sub

#End Region

#Region "Hidden Public Events"

        ''' <summary>
        ''' Add and remove are forwarded to the base control's events, so handlers still run when
        ''' the base raises them. The empty RaiseEvent blocks mean a raise through these shadowed
        ''' declarations does nothing.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never), _
        Browsable(False)> _
        Public Shadows Custom Event Enter As EventHandler
            AddHandler(ByVal value As EventHandler)
                AddHandler MyBase.Enter, value
            End AddHandler
            RemoveHandler(ByVal value As EventHandler)
                RemoveHandler MyBase.Enter, value
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
            End RaiseEvent
        End Event

        <EditorBrowsable(EditorBrowsableState.Never), _
        Browsable(False)> _
        Public Shadows Custom Event Leave As EventHandler
            AddHandler(ByVal value As EventHandler)
                AddHandler MyBase.Leave, value
            End AddHandler
            RemoveHandler(ByVal value As EventHandler)
                RemoveHandler MyBase.Leave, value
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
            End RaiseEvent
        End Event

        <EditorBrowsable(EditorBrowsableState.Never), _
         Browsable(False)> _
        Public Shadows Custom Event KeyDown As KeyEventHandler
            AddHandler(ByVal value As KeyEventHandler)
                AddHandler MyBase.KeyDown, value
            End AddHandler
            RemoveHandler(ByVal value As KeyEventHandler)
                RemoveHandler MyBase.KeyDown, value
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As KeyEventArgs)
            End RaiseEvent
        End Event

        <EditorBrowsable(EditorBrowsableState.Never), _
         Browsable(False)> _
        Public Shadows Custom Event KeyUp As KeyEventHandler
            AddHandler(ByVal value As KeyEventHandler)
                AddHandler MyBase.KeyUp, value
            End AddHandler
            RemoveHandler(ByVal value As KeyEventHandler)
                RemoveHandler MyBase.KeyUp, value
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As KeyEventArgs)
            End RaiseEvent
        End Event

        <EditorBrowsable(EditorBrowsableState.Never), _
         Browsable(False)> _
        Public Shadows Custom Event KeyPress As KeyPressEventHandler
            AddHandler(ByVal value As KeyPressEventHandler)
                AddHandler MyBase.KeyPress, value
            End AddHandler
            RemoveHandler(ByVal value As KeyPressEventHandler)
                RemoveHandler MyBase.KeyPress, value
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As KeyPressEventArgs)
            End RaiseEvent
        End Event

#End Region

#Region "Data Filters"
        ''' <summary>
        ''' Gets or sets the <see cref="IEditorDataFilter"/> that will be used to preprocess the data
        ''' retrieved from the datasource, before it is displayed in the editor.
        ''' </summary>
        <DefaultValue(CType(Nothing, String)), _
          DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property DataFilter() As IEditorDataFilter
            Get
                ' Reads only from the painting renderer, which is created if it does not exist
                ' yet.
                Dim filter As IEditorDataFilter = Me.ImageRenderer.DataFilter

                Return filter
            End Get
            Set(ByVal value As IEditorDataFilter)
                ' The setter writes the filter into both renderers, creating each one if needed,
                ' so painting and outside use process values the same way.
                Me.ImageRenderer.DataFilter = value
                Me.ImageRendererExternal.DataFilter = value
            End Set
        End Property
#End Region

#Region "UltraPictureBoxEmbeddableEditorOwner class"

        ''' <summary>
        ''' Connects the renderers to the control. Every override answers from the control's current
        ''' state and ignores ownerContext, because there is only one value to show.
        ''' </summary>
        Protected Friend Class UltraPictureBoxEmbeddableEditorOwner
            Inherits EmbeddableEditorOwnerBase

            Private m_control As UltraPictureBox

            Public Sub New(ByVal pictureBox As UltraPictureBox)
                Me.m_control = pictureBox
            End Sub

            Public ReadOnly Property Control() As UltraPictureBox
                Get
                    Return Me.m_control
                End Get
            End Property

#Region "Base Class Overrides"

            Public Overrides ReadOnly Property DesignMode() As Boolean
                Get
                    Return Me.m_control.DesignMode
                End Get
            End Property

            ''' <summary>
            ''' Returns the painting renderer no matter which of the two renderers is asking.
            ''' </summary>
            Public Overrides Function GetEditor(ByVal ownerContext As Object) As EmbeddableEditorBase

                Return Me.m_control.ImageRenderer
            End Function

            ''' <summary>
            ''' Returns the Image value as stored, which may be Nothing, DBNull or any bound object.
            ''' </summary>
            Public Overrides Function GetValue(ByVal ownerContext As Object) As Object

                Return Me.m_control.Image
            End Function

            ''' <summary>
            ''' Merges the control's appearance first. Then, for ImageHAlign and ImageVAlign only, a
            ''' requested property that the appearance left unset defaults to Center or Middle. For
            ''' example, an appearance that sets ImageHAlign to Left keeps Left, while its unset
            ''' ImageVAlign becomes Middle.
            ''' </summary>
            Public Overrides Function ResolveAppearance(ByVal ownerContext As Object, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal area As EmbeddableEditorArea, ByVal hotTracking As Boolean, ByVal customArea As String) As Boolean

                Select Case area
                    Case EmbeddableEditorArea.Default
                        If Me.Control.HasAppearance Then
                            Me.Control.Appearance.MergeData(appearance, requestedProps)
                        End If
                        If (requestedProps And AppearancePropFlags.ImageHAlign) <> 0 Then
                            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.ImageHAlign) Then
                                appearance.ImageHAlign = HAlign.Center
                                ' Clearing the bit marks the property as resolved, so the base
                                ' resolution below does not replace the default.
                                requestedProps = requestedProps And Not AppearancePropFlags.ImageHAlign
                            End If
                        End If

                        If (requestedProps And AppearancePropFlags.ImageVAlign) <> 0 Then
                            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.ImageVAlign) Then
                                appearance.ImageVAlign = VAlign.Middle
                                requestedProps = requestedProps And Not AppearancePropFlags.ImageVAlign
                            End If
                        End If

                End Select

                ' The base resolves whatever flags are still requested after the control's
                ' appearance and the alignment defaults have been applied.
                Return MyBase.ResolveAppearance(ownerContext, appearance, requestedProps, area, hotTracking, customArea)
            End Function

            ''' <summary>
            ''' Returns Nothing when the control has no main element yet. Otherwise it searches
            ''' below the main element for an element of the embeddable type.
            ''' </summary>
            Public Overrides Function GetEditorElement(ByVal ownerContext As Object) As EmbeddableUIElementBase
                Dim ctrlElement As UIElement = CType(Me.m_control, IUltraControlElement).MainUIElement
                If ctrlElement Is Nothing Then Return Nothing

                Return TryCast(ctrlElement.GetDescendant(GetType(EmbeddableUIElementBase)), EmbeddableUIElementBase)

            End Function

            ''' <summary>
            ''' Always reports a style, using BorderStyleResolved so Default becomes None.
            ''' </summary>
            Public Overrides Function GetBorderStyle(ByVal ownerContext As Object, ByRef borderStyle As Infragistics.Win.UIElementBorderStyle) As Boolean
                borderStyle = Me.m_control.BorderStyleResolved
                Return True
            End Function

            Public Overrides Function GetImageTransparentColor(ByVal ownerContext As Object) As System.Drawing.Color
                Return Me.m_control.ImageTransparentColor
            End Function

            ''' <summary>
            ''' Always reports the control's Padding, including 0,0.
            ''' </summary>
            Public Overrides Function GetPadding(ByVal ownerContext As Object, ByRef size As System.Drawing.Size) As Boolean
                size = Me.m_control.Padding
                Return True
            End Function

            Public Overrides Function GetControl(ByVal ownerContext As Object) As System.Windows.Forms.Control
                Return Me.Control
            End Function

            ''' <summary>
            ''' Sends the renderer's accessibility events back to the control, which decides which
            ''' of them reach clients.
            ''' </summary>
            Public Overrides Sub AccessibilityNotifyClients(ByVal ownerContext As Object, ByVal eventId As AccessibleEvents)
                Me.m_control.OnEditorAccessibleEventOccurred(eventId)
            End Sub

#End Region ' Base Class Overrides

        End Class ' UltraPictureBoxEmbeddableEditorOwner

#End Region ' UltraPictureBoxEmbeddableEditorOwner class

#Region "UltraPictureBoxControlAccessibleObject class"

        ''' <summary>
        ''' Exposes exactly one child, the painting renderer's accessible object, which is created
        ''' on first request and cached.
        ''' </summary>
        Protected Class UltraPictureBoxControlAccessibleObject
            Inherits System.Windows.Forms.Control.ControlAccessibleObject

            Private editor As AccessibleObject = Nothing

            Public Sub New(ByVal ownerControl As UltraPictureBox)
                MyBase.New(ownerControl)
            End Sub

            Public Overrides ReadOnly Property Role() As AccessibleRole
                Get

                    ' A role set explicitly on the control wins. Because GetChildCount always
                    ' returns 1, the renderer's role is used whenever no role is set.
                    If MyBase.Owner.AccessibleRole <> AccessibleRole.Default Then
                        Return MyBase.Owner.AccessibleRole
                    End If

                    If Me.GetChildCount() > 0 Then
                        Return Me.GetChild(0).Role
                    End If

                    Return MyBase.Role
                End Get
            End Property

            Public Overrides Function GetChild(ByVal index As Integer) As AccessibleObject
                Select Case index
                    Case 0
                        ' Created once through the painting renderer, with this object as its
                        ' parent and the control's owner as context.
                        If Me.editor Is Nothing Then
                            Dim pictureBox As UltraPictureBox = CType(MyBase.Owner, UltraPictureBox)
                            Me.editor = pictureBox.ImageRenderer.CreateAccessibilityInstance(Me, pictureBox.EditorOwner, MyBase.Owner)
                        End If

                        Return Me.editor
                    Case Else
                        Return MyBase.GetChild(index)
                End Select
            End Function

            Public Overrides Function GetChildCount() As Integer
                Return 1
            End Function

        End Class ' UltraPictureBoxControlAccessibleObject

#End Region ' UltraPictureBoxControlAccessibleObject class

    End Class ' UltraPictureBox

    ''' <summary>
    ''' The root UI element of the control. It holds a single child: the renderer's embeddable
    ''' element, sized to the area inside the borders.
    ''' </summary>
    Public Class UltraPictureBoxControlUIElement
        Inherits ControlUIElementBase

        Private m_imageRendererElement As EmbeddableUIElementBase = Nothing

        Public Sub New(ByVal pictureBox As UltraPictureBox)
            MyBase.New(pictureBox, pictureBox)
        End Sub

#Region "PictureBox"

        Public ReadOnly Property PictureBox() As UltraPictureBox
            Get
                ' Casts the element's control back to the picture box that created it.
                Return CType(Me.Control, UltraPictureBox)
            End Get
        End Property

#End Region ' PictureBox

#Region "ImageRendererElement"

        Private ReadOnly Property ImageRendererElement() As EmbeddableUIElementBase
            Get
                Dim box As UltraPictureBox = Me.PictureBox
                ' The previous element is passed back so the renderer can reuse it. The result is
                ' stored again because the renderer may return a different instance.
                Me.m_imageRendererElement = box.ImageRenderer.GetEmbeddableElement(Me, box.EditorOwner, box, True, True, True, False, Me.m_imageRendererElement)

                Return Me.m_imageRendererElement
            End Get
        End Property

#End Region 'ImageRendererElement

#Region "PositionChildElement"

        ''' <summary>
        ''' Runs after DirtyChildElements. The child list is cleared and the single image element is
        ''' re-added, so the list never holds more than one child.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            Dim rect As Rectangle = Me.RectInsideBorders

            ' Read RectInsideBorders before clearing, so the image fills exactly the area left
            ' after the resolved border style.
            MyBase.ChildElements.Clear()

            Dim element As UIElement = Me.ImageRendererElement
            element.Rect = rect

            MyBase.ChildElements.Add(element)

        End Sub

#End Region 'PositionChildElement

    End Class 'UltraPictureBoxControlUIElement


    ''' <summary>
    ''' Designer for the UltraPictureBox control.
    ''' </summary>
    Public Class UltraPictureBoxDesigner
        Inherits UltraControlDesigner

        ''' <summary>
        ''' While AutoSize is on, the sizing handles are removed in the designer and the other
        ''' selection rules, such as moving, stay as the base provides them.
        ''' </summary>
        Public Overrides ReadOnly Property SelectionRules() As System.Windows.Forms.Design.SelectionRules
            Get
                Dim ctrl As UltraPictureBox = TryCast(Me.Control, UltraPictureBox)
                If Not ctrl Is Nothing AndAlso ctrl.AutoSize Then
                    ' In this case the size of the ctrl is being controlled by the
                    ' autosize property.
                    Return MyBase.SelectionRules And Not System.Windows.Forms.Design.SelectionRules.AllSizeable
                End If

                Return MyBase.SelectionRules
            End Get
        End Property
    End Class
End Namespace
