Namespace Infragistics.Win

    ''' <summary>
    ''' Simple base class that derives from <see cref="Infragistics.Shared.KeyedSubObjectBase"/> and implements <see cref="System.ICloneable"/>. This class
    ''' serves as the base for all appearance classes including <see cref="Infragistics.Win.Appearance"/>, <see cref="Infragistics.Win.LinkedAppearance"/>.
    ''' </summary>
    <System.ComponentModel.EditorAttribute(GetType(Infragistics.Win.Design.AppearanceUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
     System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
    Public MustInherit Class AppearanceBase
        Inherits Infragistics.Shared.KeyedSubObjectBase
        Implements ICloneable

#Region ">>> Abstract Properties and Methods"

#Region "Public Abstract Properties"

#Region "Data Property"

        ''' <summary>
        ''' Hidden from the property grid and from ordinary member lists; each derived appearance
        ''' supplies its own AppearanceData.
        ''' </summary>
        <System.ComponentModel.Browsable(False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public MustOverride ReadOnly Property Data() As AppearanceData

#End Region ' "Data Property" 

#Region "ShouldSerialize Method"

        ''' <summary>
        ''' Whole-object counterpart of the per-property ShouldSerialize methods below; each derived
        ''' class decides when the appearance as a whole is saved.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public MustOverride Function ShouldSerialize() As Boolean

#End Region ' "ShouldSerialize Method" 

#End Region ' "Public Abstract Properties"

#Region "Public Abstract Methods"

#Region "MergeData Public Method"

        ''' <summary>
        ''' Both arguments are ByRef, so an override can write into the caller's AppearanceData and
        ''' change the caller's flags.
        ''' </summary>
        Public MustOverride Sub MergeData(ByRef target As AppearanceData, ByRef requestedProps As AppearancePropFlags)

#End Region ' "MergeData Public Method"

#Region "Reset Method"

        ''' <summary>
        ''' Whole-object reset; the per-property Reset methods below each cover one setting.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public MustOverride Sub Reset()

#End Region ' "Reset Method"

#End Region ' "Public Abstract Methods"

#Region "ICloneable method"

        ''' <summary>
        ''' Returns Object to satisfy ICloneable, so callers cast to the concrete type.
        ''' </summary>
        Public MustOverride Function Clone() As Object Implements ICloneable.Clone


#End Region ' "ICloneable method"

#Region "Public Abstract Properties <override>"

#Region "BackColor Property"

        ''' <summary>
        ''' Gets or sets the background color for the object to which the appearance is applied.
        ''' </summary>
        <LocalizedDescription("LD_AppearanceBase_P_BackColor")> _
        Public MustOverride Property BackColor() As System.Drawing.Color

#End Region ' "BackColor Property"

#Region "BackColor2 Property"

        ''' <summary>
        ''' Gets or sets the ending background color for the object to which the appearance is applied.
        ''' </summary>
        <LocalizedDescription("LD_AppearanceBase_P_BackColor2")> _
        Public MustOverride Property BackColor2() As System.Drawing.Color

#End Region ' "BackColor2 Property"

#Region "BackColorDisabled Property"

        ''' <summary>
        ''' Gets or sets the background color for the object to which the appearance is applied when the object is disabled.
        ''' </summary>
        <LocalizedDescription("LD_AppearanceBase_P_BackColorDisabled")> _
        Public MustOverride Property BackColorDisabled() As System.Drawing.Color

#End Region ' "BackColorDisabled Property"

#Region "BackColorDisabled2 Property"

        ''' <summary>
        ''' Gets or sets the ending disabled background color for the object to which the appearance is applied.
        ''' </summary>
        <LocalizedDescription("LD_AppearanceBase_P_BackColorDisabled2")> _
        Public MustOverride Property BackColorDisabled2() As System.Drawing.Color

#End Region ' "BackColorDisabled2 Property"

#Region "BackColorAlpha Property"

        ''' <summary>
        ''' Gets or sets the <see cref="Alpha"/> level to be used in rendering the background of the object associated with this instance of <b>appearance</b>.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Any number of control elements can be associated with an <b>appearance</b>-bearing entity. For instance, a column object represents a logical grouping of one or more cells and, optionally, a label. Although the cell-associated elements of a column can be styled by setting property values on the <see cref="UltraGridColumn.CellAppearance"/> object, the label that identifies the column associates itself with an <b>appearance</b> via the <see cref="UltraGridColumn.HeaderAppearance"/> property.</p>
        ''' </remarks>
        <LocalizedDescription("LD_AppearanceBase_P_BackColorAlpha")> _
        Public MustOverride Property BackColorAlpha() As Alpha


#End Region ' "BackColorAlpha Property"

#Region "BackHatchStyle Property"

        ''' <summary>
        ''' Gets or sets a value which specifies the background hatch style for the element
        ''' </summary>
        <System.ComponentModel.EditorAttribute(GetType(Design.BackHatchStyleEditor), GetType(System.Drawing.Design.UITypeEditor)), _
         LocalizedDescription("LD_AppearanceBase_P_BackHatchStyle")> _
        Public MustOverride Property BackHatchStyle() As BackHatchStyle


#End Region ' "BackHatchStyle Property"

#Region "BackGradientAlignment Property"

        ''' <summary>
        ''' Controls the direction of background color gradient when ends colors are specified
        ''' </summary>
        <LocalizedDescription("LD_AppearanceBase_P_BackGradientAlignment")> _
        Public MustOverride Property BackGradientAlignment() As GradientAlignment

#End Region ' "BackGradientAlignment Property"

#Region "BackGradientStyle Property"

        ''' <summary>
        ''' Controls the gradient style which determines the distribution of RGB values between the surface's original color (defined by the <see cref="BackColor"/> property) and the end or secondary color (defined by the <see cref="BackColor2"/> property).
        ''' </summary>
        <LocalizedDescription("LD_AppearanceBase_P_BackGradientStyle"), _
        System.ComponentModel.EditorAttribute(GetType(Design.GradientStyleEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public MustOverride Property BackGradientStyle() As GradientStyle


#End Region ' "BackGradientStyle Property"

#Region "ForeColor Property"

        ''' <summary>
        ''' Gets or sets the foreground color for the object to which the appearance is applied.
        ''' </summary>
        <LocalizedDescription("LD_AppearanceBase_P_ForeColor")> _
        Public MustOverride Property ForeColor() As System.Drawing.Color

#End Region ' "ForeColor Property"

#Region "ForeColorDisabled Property"

        ''' <summary>
        ''' Gets or sets the foreground color for the object to which the appearance is applied when the object is disabled.
        ''' </summary>
        <LocalizedDescription("LD_AppearanceBase_P_ForeColorDisabled")> _
        Public MustOverride Property ForeColorDisabled() As System.Drawing.Color

#End Region ' "ForeColorDisabled Property"

#Region "ForegroundAlpha Property"

        ''' <summary>
        ''' Gets or sets the <see cref="Alpha"/> level to be used in rendering the foreground of the object associated with this instance of <b>appearance</b>.
        ''' </summary>
        <LocalizedDescription("LD_AppearanceBase_P_ForegroundAlpha")> _
        Public MustOverride Property ForegroundAlpha() As Alpha


#End Region ' "ForegroundAlpha Property"

#Region "BorderColor Property"

        ''' <summary>
        ''' Specifies the color of the border of the associated element.
        ''' </summary>
        <LocalizedDescription("LD_AppearanceBase_P_BorderColor")> _
        Public MustOverride Property BorderColor() As System.Drawing.Color

#End Region ' "BorderColor Property"

#Region "BorderColor3DBase Property"

        ''' <summary>
        ''' Specifies the base color to be used to draw the 3D borders of the element.
        ''' </summary>
        <LocalizedDescription("LD_AppearanceBase_P_BorderColor3DBase")> _
        Public MustOverride Property BorderColor3DBase() As System.Drawing.Color

#End Region ' "BorderColor3DBase Property"

#Region "BorderAlpha Property"

        ''' <summary>
        ''' Specifies the <see cref="Alpha"/> blending value of the border region of the associated element.
        ''' </summary>
        <LocalizedDescription("LD_AppearanceBase_P_BorderAlpha")> _
        Public MustOverride Property BorderAlpha() As Alpha


#End Region ' "BorderAlpha Property"

#Region "TextTrimming Property"

        ''' <summary>
        ''' Specifies how to trim a UI Elements's text when it doesn't fit and trimming is enabled. Values are from the TextTrimming enumeration. Trimming is turned off by default (TextTrimming.None).
        ''' </summary>
        <LocalizedDescription("LD_AppearanceBase_P_TextTrimming")> _
        Public MustOverride Property TextTrimming() As TextTrimming


#End Region ' "TextTrimming Property"

#Region "TextHAlign Property"

        ''' <summary>
        ''' Gets or sets the horizontal alignment value used when rendering text associated with the elements that share the <b>Appearance</b>.
        ''' </summary>
        <LocalizedDescription("LD_AppearanceBase_P_TextHAlign")> _
        Public MustOverride Property TextHAlign() As HAlign


#End Region ' "TextHAlign Property"

#Region "TextVAlign Property"

        ''' <summary>
        ''' Gets or sets the vertical alignment value used when rendering text associated with the elements that share the <b>Appearance</b>.
        ''' </summary>
        <LocalizedDescription("LD_AppearanceBase_P_TextVAlign")> _
        Public MustOverride Property TextVAlign() As VAlign


#End Region ' "TextVAlign Property"

#Region "ImageHAlign Property"

        ''' <summary>
        ''' Gets or sets the horizontal alignment value used when rendering image associated with the elements that share the <b>Appearance</b>.
        ''' </summary>
        <LocalizedDescription("LD_AppearanceBase_P_ImageHAlign")> _
        Public MustOverride Property ImageHAlign() As HAlign


#End Region ' "ImageHAlign Property"

#Region "ImageVAlign Property"

        ''' <summary>
        ''' Gets or sets the vertical alignment value used when rendering image associated with the elements that share the <b>Appearance</b>.
        ''' </summary>
        <LocalizedDescription("LD_AppearanceBase_P_ImageVAlign")> _
        Public MustOverride Property ImageVAlign() As VAlign


#End Region ' "ImageVAlign Property"

#Region "FontData Property"

        ''' <summary>
        ''' Gets an object representing the font characteristics associated with the elements that share the <b>Appearance</b>.
        ''' </summary>
        <LocalizedDescription("LD_AppearanceBase_P_FontData"), _
         System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
        Public MustOverride ReadOnly Property FontData() As FontData


#End Region ' "FontData Property"

#Region "FontData - ShouldSerialize"

        ''' <summary>
        ''' FontData is read-only and saved by content, so there is no setter to reset through.
        ''' Derived classes decide both when it is saved and how it is cleared.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public MustOverride Function ShouldSerializeFontData() As Boolean

#End Region ' #Region "FontData - ShouldSerialize"

#Region "FontData - Reset"

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public MustOverride Sub ResetFontData()

#End Region ' #Region "FontData - Reset"

#Region "Cursor Property"

        ''' <summary>
        ''' Gets or sets the cursor to display when the pointer is over the elements that share the <b>Appearance</b>.
        ''' </summary>
        <LocalizedDescription("LD_AppearanceBase_P_Cursor")> _
        <System.ComponentModel.TypeConverter(GetType(Appearance.AppearanceCursorConverter))> _
        Public MustOverride Property Cursor() As System.Windows.Forms.Cursor


#End Region ' "Cursor Property"

#Region "Image Property"

        ''' <summary>
        ''' Gets or sets an image to display in the background of the elements that share the <b>Appearance</b>.
        ''' </summary>
        ''' <remarks>
        ''' <para class="note">
        ''' <b>Note:</b> When you set the <b>Image</b> property in the designer, pressing the Ctrl Layout key while opening the Image Dialog will cause the image to Not be copied to the form's resource file.
        ''' </para>
        ''' <seealso cref="ImageBackground"/>
        ''' </remarks>
        <LocalizedDescription("LD_AppearanceBase_P_Image"), _
        System.ComponentModel.TypeConverter(GetType(Appearance.AppearanceImageTypeConverter)), _
        System.ComponentModel.EditorAttribute(GetType(Design.AppearanceImageEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public MustOverride Property Image() As Object

#End Region ' "Image Property"

#Region "GetImage Method"

        ''' <summary>
        ''' Returns the image associated with the <see cref="Image"/> property.
        ''' </summary>
        ''' <param name="imageList">Image List into which the associated image was added when the <b>Image</b> property was set.</param>
        ''' <returns>An Image object or a null reference if no image is associated with this object.</returns>
        ''' <seealso cref="Image"/>
        ''' <seealso cref="ImageBackground"/>
        Public MustOverride Function GetImage(ByVal imageList As System.Windows.Forms.ImageList) As System.Drawing.Image

#End Region ' "GetImage Method"

#Region "ImageAlpha Property"

        ''' <summary>
        ''' Gets or sets the <see cref="Alpha"/> level to be used to render the image of the element that shares this <b>Appearance</b>. 
        ''' </summary>
        <LocalizedDescription("LD_AppearanceBase_P_ImageAlpha")> _
        Public MustOverride Property ImageAlpha() As Alpha


#End Region ' "ImageAlpha Property"

#Region "ImageBackground Property"

        ''' <summary>
        ''' Gets or sets an image to be used as an element's background in addition to the element's primary <see cref="Image"/> value.
        ''' </summary>
        ''' <remarks>
        ''' <para class="note">
        ''' <b>Note:</b> When setting the <b>ImageBackground</b> property in the designer, ensure that the images associated with the <b>Image</b> and <b>ImageBackground</b> properties are stored locally to begin with, because pressing the Ctrl Layout key while opening the Image Dialog will cause the image to not be copied to the resource file.
        ''' </para>
        ''' </remarks>
        <LocalizedDescription("LD_AppearanceBase_P_ImageBackground")> _
        Public MustOverride Property ImageBackground() As System.Drawing.Image

#End Region ' "ImageBackground Property"

#Region "ImageBackgroundAlpha Property"

        ''' <summary>
        ''' Gets or sets the <see cref="Alpha"/> level to be used to render the image background of the element that shares this <b>Appearance</b>. 
        ''' </summary>
        <LocalizedDescription("LD_AppearanceBase_P_ImageBackgroundAlpha")> _
        Public MustOverride Property ImageBackgroundAlpha() As Alpha


#End Region ' "ImageBackgroundAlpha Property"

#Region "ImageBackgroundOrigin Property"

        ''' <summary>
        ''' Gets or sets a value which indicates whether the image origin is the entire parent control or the element to which the appearance applies.
        ''' </summary>
        <LocalizedDescription("LD_AppearanceBase_P_ImageBackgroundOrigin")> _
        Public MustOverride Property ImageBackgroundOrigin() As ImageBackgroundOrigin


#End Region ' "ImageBackgroundOrigin Property"

#Region "ImageBackgroundStyle Property"

        ''' <summary>
        ''' Gets or sets a value which determines the background image style for elements using the appearance.
        ''' </summary>
        <LocalizedDescription("LD_AppearanceBase_P_ImageBackgroundStyle")> _
        Public MustOverride Property ImageBackgroundStyle() As ImageBackgroundStyle


#End Region ' "ImageBackgroundStyle Property"

#Region "AlphaLevel Property (Office2007 Ribbon)"

        ''' <summary>
        ''' Indicates how transparent the Ribbon toolarea is.
        ''' </summary>
        ''' <remarks>
        ''' <para>
        ''' Setting this property does not make the control transparent. Instead, it indicates how transparent whatever is behind the control shows through it.
        ''' </para>
        ''' </remarks>
        <LocalizedDescription("LD_AppearanceBase_P_AlphaLevel")> _
        <System.ComponentModel.Editor(GetType(Design.AlphaLevelEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public MustOverride Property AlphaLevel() As Short

#End Region ' "AlphaLevel Property"

#Region "HasFontDataProperty"

        ''' <summary>
        ''' Gets the value that indicates if the instance provides font attributes other than the default.
        ''' </summary>
        ''' <value>A <b>Boolean</b> indicating whether the instance has font data attributes assigned.</value>
        <System.ComponentModel.Browsable(False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced), _
         System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public MustOverride ReadOnly Property HasFontData() As Boolean


#End Region ' HasFontDataProperty

#Region "HasPropertyBeenSet Method"

        ''' <summary>
        ''' Indicates if the a specific appearance property has been set within <see cref="Infragistics.Win.Appearance"/>.
        ''' </summary>
        ''' <param name="requestedProp"></param>
        ''' <returns></returns>
        Public MustOverride Function HasPropertyBeenSet(ByVal requestedProp As AppearancePropFlags) As Boolean

        ''' <summary>
        ''' Indicates if any one of a collection of properties has been set within <see cref="Infragistics.Win.Appearance"/>.
        ''' </summary>
        ''' <param name="propertiesToCheck">Properties to check <see cref="Infragistics.Win.AppearancePropFlags"/></param>
        ''' <returns></returns>
        Public MustOverride Function HavePropertiesBeenSet(ByVal propertiesToCheck As AppearancePropFlags) As Boolean

#End Region ' HasPropertyBeenSet Method

#Region "ThemedElementAlpha Property"

        ''' <summary>
        ''' Uses the same Alpha type as the other alpha settings; its pair below tests against
        ''' Alpha.Default.
        ''' </summary>
        <LocalizedDescription("LD_AppearanceBase_P_ThemedElementAlpha")> _
        Public MustOverride Property ThemedElementAlpha() As Alpha


#End Region ' End ThemedElementAlpha Property

#Region "CreateFont Method"

        ''' <summary>
        ''' Method that creates a Font based on the properties contained on the appearance object.
        ''' <seealso cref="Infragistics.Win.Appearance.CreateFont(System.Drawing.Font)"/>
        ''' </summary>
        ''' <remarks>This method should only be used if you are supplying a font object and an appearance object. If you are supplying only
        ''' an appearance object then use the <see cref="Infragistics.Win.Appearance.CreateFont(System.Drawing.Font)"/> overload which will
        ''' supply a default font as a base. </remarks>
        ''' <param name="baseFont">This is the base font that will be used to modify. Since font objects are non-mutable once a property has been 
        ''' changed from within a font object instance a new one is actually created and hence the reason this method returns a font object.</param>
        ''' <param name="scalingFactor">Use in the case when you want to scale the font.</param>
        ''' <returns>Always returns a new System.Drawing.Font instance with appearance changes.</returns>
        ''' <seealso cref="Infragistics.Win.Appearance.CreateFont(System.Drawing.Font)"/>
        Public MustOverride Function CreateFont(ByVal baseFont As System.Drawing.Font, ByVal scalingFactor As Single) As System.Drawing.Font

        ''' <summary>
        ''' Method that creates a Font based on the properties contained on the appearance object.
        ''' <seealso cref="Infragistics.Win.Appearance.CreateFont(System.Drawing.Font, single)"/>
        ''' </summary>
        ''' <remarks>This method should only be used if you are supplying a font object and an appearance object. If you are supplying only
        ''' an appearance object then use the <see cref="Infragistics.Win.Appearance.CreateFont(System.Drawing.Font, Single)"/> overload which will
        ''' supply a default font as a base. </remarks>
        ''' <param name="baseFont">This is the base font that will be used to modify. Since font objects are non-mutable once a property has been 
        ''' changed from within a font object instance a new one is actually created and hence the reason this method returns a font object.</param>
        ''' <returns>Always returns a new System.Drawing.Font instance with appearance changes.</returns>
        ''' <seealso cref="Infragistics.Win.Appearance.CreateFont(System.Drawing.Font, single)"/>
        Public MustOverride Function CreateFont(ByVal baseFont As System.Drawing.Font) As System.Drawing.Font

#End Region 'CreateFont Method

#End Region ' "Public Abstract Properties"

#End Region ' ">>> Abstract Properties and Methods"

#Region ">>> Member Variables"

#Region "InternalID"

        ''' <summary>
        ''' Returns the internally used Id used when adding custom styles.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), _
         System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property InternalID() As Integer
            Get
                ' Stays 0 unless a constructor taking an id was used.
                Return Me.internalIDValue
            End Get
        End Property

#End Region ' AppearanceID

        ''' <summary>
        ''' 0 is the value left by the keyless and key-only constructors. Being Protected, it can
        ''' also be assigned by derived classes.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Protected internalIDValue As Integer = 0

        ' The Holder of this appearance if any
        '
        Private holderValue As AppearanceHolder = Nothing

#End Region ' Member Variables

#Region "Constructors"

        ''' <summary>
        ''' Leaves the key at the base default and the id at 0.
        ''' </summary>
        Protected Sub New()
        End Sub

        ''' <summary>
        ''' Creates a keyed appearance.
        ''' </summary>
        ''' <param name="key">The key value by which this will be accessed (read/write).</param>
        Protected Sub New(ByVal key As String)
            ' Only the key is set; the id stays 0.
            MyBase.New(key)
        End Sub

        ''' <summary>
        ''' Creates a known Appearance.
        ''' </summary>
        Protected Sub New(ByVal key As String, ByVal id As Integer)
            MyBase.New(key)
            ' The key goes to the base class first, then the id is stored.
            Me.internalIDValue = id
        End Sub

        ''' <summary>
        ''' Creates a known Appearance.
        ''' </summary>
        Protected Sub New(ByVal id As Integer)
            ' The parameterless base constructor runs implicitly, so the key keeps its base
            ' default.
            Me.internalIDValue = id
        End Sub

#End Region ' Constructors

#Region "Properties"

#Region "Holder Property"

        ''' <summary>
        ''' Property: the AppearanceHolder (if any) associated with the Appearance. This
        ''' may be necessary if te appearance is a subobject and it needs to access
        ''' properties on the holder (like the control).
        ''' </summary>
        ''' <remarks>
        ''' <p>May be Nothing, if the Appearance is not associated with a holder.</p>
        ''' </remarks>
        Friend Property Holder() As AppearanceHolder
            Get
                ' No checks apply, and Nothing means no holder.
                Return Me.holderValue
            End Get
            Set(ByVal Value As AppearanceHolder)
                ' Only stores the reference; neither the holder nor this appearance is notified.
                Me.holderValue = Value
            End Set
        End Property

#End Region ' Holder Property

#Region "Key Property"
        ''' <summary>
        ''' Property: The key value by which this will be accessed (read/write).
        ''' </summary>
        ''' <remarks>
        ''' <p>This just overrides the base property in order to set DesignerSerializationVisibility.Hidden</p>
        ''' </remarks>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Overrides Property Key() As String
            Get
                ' Reads and writes go straight to the base, so the key rules of KeyedSubObjectBase
                ' still apply.
                Return MyBase.Key
            End Get
            Set(ByVal Value As String)
                MyBase.Key = Value
            End Set
        End Property
#End Region ' Key Property

#End Region ' Properties

#Region "Methods"

#Region "Graphic Resolution Methods"

#Region "ExtractRootAppearance"

        ''' <summary>
        ''' Resolves an object to the Appearance it stands for. A linked appearance maps to its
        ''' root, or to Nothing when it has none. An Appearance maps to itself, and anything else,
        ''' Nothing included, maps to Nothing.
        ''' </summary>
        Private Shared Function ExtractRootAppearance(ByVal obj As Object) As Appearance
            If TypeOf obj Is LinkedAppearance Then
                ' HasRootAppearance is checked first, so RootAppearance is read only when a root
                ' exists.
                Return If(CType(obj, LinkedAppearance).HasRootAppearance, CType(obj, LinkedAppearance).RootAppearance, Nothing)
            End If
            Return TryCast(obj, Appearance)
        End Function

#End Region ' ExtractRootAppearance

#Region "Equals"

        ''' <summary>
        ''' Indicates whether the <paramref name="obj"/> parameter represents the same <b>Appearance</b> object as the one indicated by this instance.
        ''' </summary>
        ''' <param name="obj">An <b>Object</b>.</param>
        ''' <returns>TRUE if the <paramref name="obj"/> parameter is an <b>Appearance</b> object and represents the same <b>Appearance</b> object as the one indicated by this instance; otherwise FALSE.</returns>
        ''' <remarks>
        ''' <p class="body">Note that the <b>Equals</b> method absolute in its determination of an <b>Appearance</b> object as "the same," in that the values of corresponding properties set on each object are compared to determine if they represent the same <b>Appearance</b>. If so, the <b>Equals</b> method returns TRUE.</p>
        ''' </remarks>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean

            ' The same instance is equal without resolving any roots.
            If Object.ReferenceEquals(Me, obj) Then
                Return True
            End If

            ' If LinkedAppearance is used with RootAppearance, then compare rootappearance instead.
            '
            Dim a As Appearance = AppearanceBase.ExtractRootAppearance(Me)
            Dim b As Appearance = AppearanceBase.ExtractRootAppearance(obj)

            ' Equality is identity of the resolved Appearance; property values are never compared.
            ' A linked appearance equals its root, and two linked appearances sharing one root are
            ' equal.
            Return a IsNot Nothing AndAlso Object.ReferenceEquals(a, b)
        End Function

        ''' <summary>
        ''' Must stay consistent with Equals. A linked appearance hashes like its root, so objects
        ''' that compare equal share a hash.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Dim ap As Appearance = AppearanceBase.ExtractRootAppearance(Me)
            ' Without the IsNot Me test, an Appearance would call its own GetHashCode again. Such
            ' an object, and any object with no resolved root, falls back to the base hash.
            If Not ap Is Nothing AndAlso ap IsNot Me Then
                Return ap.GetHashCode()
            End If

            Return MyBase.GetHashCode()
        End Function

#End Region ' Equals

#End Region ' "Graphic Resolution Methods"

#Region "BackColor"

        ''' <summary>
        ''' Returns true if the property is not empty.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeBackColor() As Boolean
            ' The designer finds each ShouldSerializeX/ResetX pair by name through reflection,
            ' Protected members included. Only Color.Empty counts as unset. Color.Transparent or
            ' FromArgb(0, 0, 0, 0) is still saved, because Color equality also compares
            ' known-colour and name state.
            Return Me.BackColor <> System.Drawing.Color.Empty
        End Function

#Region "BackColor2 Property"

        ''' <summary>
        ''' Returns true if the property is not empty.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeBackColor2() As Boolean
            ' The gradient end colour follows the BackColor rule: anything other than Color.Empty,
            ' Transparent included, is saved.
            Return Me.BackColor2 <> System.Drawing.Color.Empty
        End Function

#End Region 'BackColor2 Property

#Region "BackColorDisabled"

        ''' <summary>
        ''' Returns true if the property is not empty.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeBackColorDisabled() As Boolean
            ' The disabled background colour is saved whenever it differs from Color.Empty.
            Return Me.BackColorDisabled <> System.Drawing.Color.Empty
        End Function

#End Region ' "BackColorDisabled"

#Region "BackColorDisabled2 Property"

        ''' <summary>
        ''' Returns true if the property is not empty.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeBackColorDisabled2() As Boolean
            ' The disabled gradient end colour is saved unless it is exactly Color.Empty.
            Return Me.BackColorDisabled2 <> System.Drawing.Color.Empty
        End Function

#End Region '"BackColorDisabled2 Property"

        ''' <summary>
        ''' Resets the property value so that it is no longer serialized.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetBackColor()
            ' Empty is exactly what ShouldSerializeBackColor treats as unset, so after this
            ' nothing is written for BackColor.
            Me.BackColor = System.Drawing.Color.Empty
        End Sub

        ''' <summary>
        ''' Resets the property value so that it is no longer serialized.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetBackColorDisabled()
            ' Must assign the same Color.Empty that ShouldSerializeBackColorDisabled tests; any
            ' other value would leave it serialized.
            Me.BackColorDisabled = System.Drawing.Color.Empty
        End Sub

        ''' <summary>
        ''' Resets the property value so that it is no longer serialized.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetBackColor2()
            ' Restores the unset state tested by ShouldSerializeBackColor2.
            Me.BackColor2 = System.Drawing.Color.Empty
        End Sub

        ''' <summary>
        ''' Resets the property value so that it is no longer serialized.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetBackColorDisabled2()
            ' Color.Empty is the value its ShouldSerialize check skips.
            Me.BackColorDisabled2 = System.Drawing.Color.Empty
        End Sub

#End Region ' "BackColor"

#Region "BackColorAlpha"

        ''' <summary>
        ''' Returns true if the property is not default.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeBackColorAlpha() As Boolean
            ' Alpha.Default is the unset state for every Alpha property here; any other Alpha
            ' member is saved.
            Return Me.BackColorAlpha <> Alpha.Default

        End Function

        ''' <summary>
        ''' Resets the property value so that it is no longer serialized.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetBackColorAlpha()
            ' Uses Alpha.Default, so this pair stays in step with ShouldSerializeBackColorAlpha.
            Me.BackColorAlpha = Alpha.Default
        End Sub

#End Region ' "BackColorAlpha"

#Region "BackHatchStyle Property"

        ''' <summary>
        ''' Returns True if the property is not Default.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeBackHatchStyle() As Boolean
            ' Unset is BackHatchStyle.Default; every other hatch style is saved.
            Return Me.BackHatchStyle <> Infragistics.Win.BackHatchStyle.Default
        End Function

        ''' <summary>
        ''' Resets the property value so that it is no longer serialized.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetBackHatchStyle()
            ' Restores the value that stops the hatch style from being saved.
            Me.BackHatchStyle = Infragistics.Win.BackHatchStyle.Default
        End Sub

#End Region ' "BackHatchStyle Property"

#Region "BackGradientAlignment"

        ''' <summary>
        ''' Returns true if the property is not Default.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeBackGradientAlignment() As Boolean
            ' GradientAlignment.Default is unset; any explicit alignment is written.
            Return Me.BackGradientAlignment <> GradientAlignment.Default
        End Function

        ''' <summary>
        ''' Resets the property value so that it is no longer serialized.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetBackGradientAlignment()
            ' The reset writes exactly the value the ShouldSerialize above rejects.
            Me.BackGradientAlignment = GradientAlignment.Default
        End Sub

#End Region ' "BackGradientAlignment"

#Region "BackGradientStyle"

        ''' <summary>
        ''' Returns true if the property is not Default.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeBackGradientStyle() As Boolean
            ' Each setting is judged on its own. A gradient style is saved even when BackColor2 is
            ' Empty.
            Return Me.BackGradientStyle <> GradientStyle.Default

        End Function

        ''' <summary>
        ''' Resets the property value so that it is no longer serialized.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetBackGradientStyle()
            ' Sets GradientStyle.Default only; BackColor and BackColor2 are left as they are.
            Me.BackGradientStyle = GradientStyle.Default
        End Sub

#End Region ' "BackGradientStyle"

#Region "ForeColor"

        ''' <summary>
        ''' Returns true if the property is not empty.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeForeColor() As Boolean
            ' The foreground colour is saved unless it is exactly Color.Empty; Transparent counts
            ' as set.
            Return Me.ForeColor <> System.Drawing.Color.Empty
        End Function

#Region "ForeColorDisabled Property"

        ''' <summary>
        ''' Returns true if the property is not empty.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeForeColorDisabled() As Boolean
            ' The disabled foreground colour uses the same Empty test, independently of ForeColor.
            Return Me.ForeColorDisabled <> System.Drawing.Color.Empty
        End Function

#End Region 'ForeColorDisabled Property

        ''' <summary>
        ''' Resets the property value so that it is no longer serialized.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetForeColor()
            ' After this, ShouldSerializeForeColor returns False.
            Me.ForeColor = System.Drawing.Color.Empty
        End Sub

        ''' <summary>
        ''' Resets the property value so that it is no longer serialized.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetForeColorDisabled()
            ' Clears only the disabled foreground colour; ForeColor is kept.
            Me.ForeColorDisabled = System.Drawing.Color.Empty
        End Sub

#End Region ' "ForeColor"

#Region "ForegroundAlpha"

        ''' <summary>
        ''' Returns true if the property is not Default.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeForegroundAlpha() As Boolean
            ' ForegroundAlpha is unset only at Alpha.Default.
            Return Me.ForegroundAlpha <> Alpha.Default
        End Function

        ''' <summary>
        ''' Resets the property value so that it is no longer serialized.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetForegroundAlpha()
            ' Resetting to Alpha.Default stops the value from being saved.
            Me.ForegroundAlpha = Alpha.Default
        End Sub

#End Region ' "ForegroundAlpha"

#Region "BorderColor"

        ''' <summary>
        ''' Returns true if the property is not empty.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeBorderColor() As Boolean
            ' The border colour is saved for any value other than Color.Empty.
            Return Me.BorderColor <> System.Drawing.Color.Empty
        End Function

        ''' <summary>
        ''' Resets the property value so that it is no longer serialized.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetBorderColor()
            ' Empty is the unset border colour checked above.
            Me.BorderColor = System.Drawing.Color.Empty
        End Sub

#End Region ' "BorderColor"

#Region "BorderColor3DBase"

        ''' <summary>
        ''' Returns true if the property is not empty.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeBorderColor3DBase() As Boolean
            ' BorderColor3DBase is judged separately from BorderColor, each on its own Empty test.
            Return Me.BorderColor3DBase <> System.Drawing.Color.Empty
        End Function

        ''' <summary>
        ''' Resets the property value so that it is no longer serialized.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetBorderColor3DBase()
            ' Clears only the 3D base colour; BorderColor is not touched.
            Me.BorderColor3DBase = System.Drawing.Color.Empty
        End Sub

#End Region ' "BorderColor3DBase"

#Region "BorderAlpha"

        ''' <summary>
        ''' Returns true if the property is not Default.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeBorderAlpha() As Boolean
            ' BorderAlpha follows the shared Alpha.Default rule.
            Return Me.BorderAlpha <> Alpha.Default
        End Function

        ''' <summary>
        ''' Resets the property value so that it is no longer serialized.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetBorderAlpha()
            ' The reset value matches the ShouldSerializeBorderAlpha test.
            Me.BorderAlpha = Alpha.Default
        End Sub

#End Region ' "BorderAlpha"

#Region "TextTrimming Property"

        ''' <summary>
        ''' Returns a boolean value that indicates whether this property should be serialized at runtime.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeTextTrimming() As Boolean
            ' The test is against TextTrimming.Default, not None; only the value equal to Default
            ' is skipped.
            Return Me.TextTrimming <> Infragistics.Win.TextTrimming.Default
        End Function

        ''' <summary>
        ''' Resets the property value so that it is no longer serialized.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetTextTrimming()
            ' Default is the value the ShouldSerialize above skips.
            Me.TextTrimming = Infragistics.Win.TextTrimming.Default
        End Sub

#End Region ' "TextTrimming Property"

#Region "TextHAlign"

        ''' <summary>
        ''' Returns true if the property is not Default.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeTextHAlign() As Boolean
            ' HAlign.Default is unset; any other HAlign value is saved.
            Return Me.TextHAlign <> HAlign.Default
        End Function

        ''' <summary>
        ''' Resets the property value so that it is no longer serialized.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetTextHAlign()
            ' The reset target matches the HAlign.Default test.
            Me.TextHAlign = HAlign.Default
        End Sub

#End Region ' "TextHAlign"

#Region "TextVAlign"

        ''' <summary>
        ''' Returns true if the property is not Default.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeTextVAlign() As Boolean
            ' VAlign.Default is the only value that is not saved.
            Return Me.TextVAlign <> VAlign.Default
        End Function

        ''' <summary>
        ''' Resets the property value so that it is no longer serialized.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetTextVAlign()
            ' After this, ShouldSerializeTextVAlign returns False.
            Me.TextVAlign = VAlign.Default
        End Sub

#End Region ' "TextVAlign"

#Region "ImageHAlign"

        ''' <summary>
        ''' Returns true if the property is not Default.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeImageHAlign() As Boolean
            ' Image alignment is independent of text alignment; each pair tests its own property.
            Return Me.ImageHAlign <> HAlign.Default
        End Function

        ''' <summary>
        ''' Resets the property value so that it is no longer serialized.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetImageHAlign()
            ' The image alignment is no longer saved after this.
            Me.ImageHAlign = HAlign.Default
        End Sub

#End Region ' "ImageHAlign"

#Region "ImageVAlign"

        ''' <summary>
        ''' Returns true if the property is not Default.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeImageVAlign() As Boolean
            ' Unset is VAlign.Default, as for TextVAlign.
            Return Me.ImageVAlign <> VAlign.Default
        End Function

        ''' <summary>
        ''' Resets the property value so that it is no longer serialized.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetImageVAlign()
            ' Makes ShouldSerializeImageVAlign return False.
            Me.ImageVAlign = VAlign.Default
        End Sub

#End Region ' "ImageVAlign"

#Region "Cursor Property"

        ''' <summary>
        ''' Returns true if the property is set.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeCursor() As Boolean
            ' Any assigned cursor is saved; only Nothing counts as unset.
            Return Me.Cursor <> Nothing
        End Function

        ''' <summary>
        ''' Resets the property value so that it is no longer serialized.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetCursor()
            ' Nothing is the unset cursor tested above.
            Me.Cursor = Nothing
        End Sub

#End Region ' "Cursor Property"

#Region "Image Property"

        ''' <summary>
        ''' Returns true if the image can be serialized safely.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeImage() As Boolean
            ' Unlike the other pairs, this is not a test against the reset value. The decision is
            ' left to IsSafelySerializable, so whether a set or cleared Image is saved depends on
            ' that call.
            Return Infragistics.Shared.Serialization.Utils.IsSafelySerializable(Me.Image)
        End Function

        ''' <summary>
        ''' Resets the property value so that it is no longer serialized.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetImage()
            ' Clears the reference; whether Nothing is then skipped is decided by
            ' ShouldSerializeImage.
            Me.Image = Nothing
        End Sub

#End Region ' Image Property

#Region "ImageAlpha"

        ''' <summary>
        ''' Returns true if the property is not Default.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeImageAlpha() As Boolean
            ' ImageAlpha is unset at Alpha.Default.
            Return Me.ImageAlpha <> Alpha.Default
        End Function

        ''' <summary>
        ''' Resets the property value so that it is no longer serialized.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetImageAlpha()
            ' The reset value matches the Alpha.Default test above.
            Me.ImageAlpha = Alpha.Default
        End Sub

#End Region 'ImageAlpha

#Region "ImageBackground Property"

        ''' <summary>
        ''' Returns true if the property is not empty.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeImageBackground() As Boolean
            ' Saved whenever an image is assigned; unlike Image, there is no serializability check
            ' here.
            Return Me.ImageBackground IsNot Nothing
        End Function

        ''' <summary>
        ''' Resets the property value so that it is no longer serialized.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetImageBackground()
            ' Nothing is the unset state tested above.
            Me.ImageBackground = Nothing
        End Sub

#End Region ' ImageBackground Property

#Region "ImageBackgroundAlpha Property"

        ''' <summary>
        ''' Returns true if background alpha is not Default.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeImageBackgroundAlpha() As Boolean
            ' Background image alpha is judged independently of ImageAlpha.
            Return Me.ImageBackgroundAlpha <> Alpha.Default
        End Function

        ''' <summary>
        ''' Resets the property value so that it is no longer serialized.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetImageBackgroundAlpha()
            ' Resets only the background image alpha.
            Me.ImageBackgroundAlpha = Alpha.Default
        End Sub

#End Region 'ImageBackgroundAlpha Property

#Region "ImageBackgroundOrigin Property"

        ''' <summary>
        ''' Returns True if the property is not Relative.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeImageBackgroundOrigin() As Boolean
            ' The unset value here is Relative, not a Default member. The reset below must keep
            ' using Relative, or the property would stay serialized after a reset.
            Return Me.ImageBackgroundOrigin <> Infragistics.Win.ImageBackgroundOrigin.Relative
        End Function

        ''' <summary>
        ''' Resets the property value so that it is no longer serialized.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetImageBackgroundOrigin()
            ' Relative is the value ShouldSerializeImageBackgroundOrigin treats as unset.
            Me.ImageBackgroundOrigin = Infragistics.Win.ImageBackgroundOrigin.Relative
        End Sub

#End Region ' "ImageBackgroundOrigin Property"

#Region "ImageBackgroundStyle Property"

        ''' <summary>
        ''' Returns True if the property is not Default.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeImageBackgroundStyle() As Boolean
            ' ImageBackgroundStyle.Default is the unset value.
            Return Me.ImageBackgroundStyle <> Infragistics.Win.ImageBackgroundStyle.Default
        End Function

        ''' <summary>
        ''' Resets the property value so that it is no longer serialized.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetImageBackgroundStyle()
            ' Only the style stops being saved; the background image itself is kept.
            Me.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Default
        End Sub

#End Region ' "ImageBackgroundStyle Property"

#Region "AlphaLevel Property"

        ''' <summary>
        ''' Returns true if AlphaLevel is greater than zero.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeAlphaLevel() As Boolean
            ' Only positive levels are saved; 0 and any negative Short both count as unset.
            Return Me.AlphaLevel > 0
        End Function

        ''' <summary>
        ''' Resets the property value so that it is no longer serialized.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetAlphaLevel()
            ' 0 is the unset level. A negative value would also be skipped by the test above, but
            ' reset always writes 0.
            Me.AlphaLevel = 0
        End Sub

#End Region ' "AlphaLevel Property"

#Region "ThemedElementAlpha Property"

        ''' <summary>
        ''' ThemedElementAlpha follows the shared Alpha.Default rule.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeThemedElementAlpha() As Boolean
            Return Me.ThemedElementAlpha <> Alpha.Default

        End Function

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetThemedElementAlpha()
            ' After this, ShouldSerializeThemedElementAlpha returns False.
            Me.ThemedElementAlpha = Alpha.Default

        End Sub

#End Region ' End ThemedElementAlpha Property

#End Region ' Methods

    End Class ' AppearanceBase

End Namespace
