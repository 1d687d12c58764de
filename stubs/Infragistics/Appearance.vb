' Stand-in for the control vendor's appearance classes (Infragistics.Win: AppearanceData, AppearancePropFlags,
' Appearance, LinkedAppearance, AppearanceHolder and the appearance enums), which are not in the code base.
' Written from the callers in Infragistics (AppearanceBase.vb declares the members an appearance has).
Imports System.ComponentModel
Imports System.Runtime.Serialization

Namespace Infragistics.Win

    <Flags()> _
    Public Enum AppearancePropFlags As Long
        None = 0L
        BackColor = &H1L
        BackColor2 = &H2L
        BackColorDisabled = &H4L
        BackColorDisabled2 = &H8L
        BackColorAlpha = &H10L
        BackHatchStyle = &H20L
        BackGradientAlignment = &H40L
        BackGradientStyle = &H80L
        ForeColor = &H100L
        ForeColorDisabled = &H200L
        ForegroundAlpha = &H400L
        BorderColor = &H800L
        BorderColor3DBase = &H1000L
        BorderAlpha = &H2000L
        TextTrimming = &H4000L
        TextHAlign = &H8000L
        TextVAlign = &H10000L
        ImageHAlign = &H20000L
        ImageVAlign = &H40000L
        FontBold = &H80000L
        FontItalic = &H100000L
        FontName = &H200000L
        FontSize = &H400000L
        FontStrikeout = &H800000L
        FontUnderline = &H1000000L
        Cursor = &H2000000L
        Image = &H4000000L
        ImageAlpha = &H8000000L
        ImageBackground = &H10000000L
        ImageBackgroundAlpha = &H20000000L
        ImageBackgroundOrigin = &H40000000L
        ImageBackgroundStyle = &H80000000L
        AlphaLevel = &H100000000L
        ThemedElementAlpha = &H200000000L
        FontData = FontBold Or FontItalic Or FontName Or FontSize Or FontStrikeout Or FontUnderline
        AllRender = &H3FFFFFFFFL
        AllRenderAndCursor = AllRender
    End Enum

    Public Enum AppearancePropIds
        Appearance
        AppearancesCollection
        FontData
        Image
        BackColor
        ForeColor
        BorderColor
        Other
        ' The single properties whose change an appearance reports, for the listeners that look for one.
        TextHAlign
        TextVAlign
        ImageHAlign
        ImageVAlign
        AlphaLevel
        BackColor2
        BackColorAlpha
        BackColorDisabled
        BorderAlpha
        BorderColor3DBase
        ForeColorDisabled
        ForegroundAlpha
        ImageAlpha
        ImageBackground
        ImageBackgroundAlpha
        ThemedElementAlpha
    End Enum

    Public Enum Alpha
        [Default]
        Opaque
        Transparent
        UseAlphaLevel
    End Enum

    Public Enum BackHatchStyle
        [Default]
        None
        Percent50
    End Enum

    Public Enum GradientAlignment
        [Default]
        Element
        Client
        Form
        Container
    End Enum

    Public Enum GradientStyle
        [Default]
        None
        Vertical
        Horizontal
        BackwardDiagonal
        ForwardDiagonal
        Elliptical
        Rectangular
        Circular
        VerticalBump
        HorizontalBump
        GlassTop37
        GlassTop50
    End Enum

    Public Enum TextTrimming
        [Default]
        None
        Character
        Word
        EllipsisCharacter
        EllipsisWord
        EllipsisPath
    End Enum

    Public Enum HAlign
        [Default]
        Left
        Center
        Right
    End Enum

    Public Enum VAlign
        [Default]
        Top
        Middle
        Bottom
    End Enum

    Public Enum ImageBackgroundOrigin
        [Default]
        Container
        Relative
        Form
        Client
    End Enum

    Public Enum ImageBackgroundStyle
        [Default]
        Stretched
        Centered
        Tiled
    End Enum

    ''' <summary>The resolved values of an appearance; a property counts as set when it differs from its default.</summary>
    Public Structure AppearanceData
        Public BackColor As Color
        Public BackColor2 As Color
        Public BackColorDisabled As Color
        Public BackColorDisabled2 As Color
        Public BackColorAlpha As Alpha
        Public BackHatchStyle As BackHatchStyle
        Public BackGradientAlignment As GradientAlignment
        Public BackGradientStyle As GradientStyle
        Public ForeColor As Color
        Public ForeColorDisabled As Color
        Public ForegroundAlpha As Alpha
        Public BorderColor As Color
        Public BorderColor3DBase As Color
        Public BorderAlpha As Alpha
        Public TextTrimming As TextTrimming
        Public TextHAlign As HAlign
        Public TextVAlign As VAlign
        Public ImageHAlign As HAlign
        Public ImageVAlign As VAlign
        Public Cursor As Cursor
        Public Image As Object
        Public ImageAlpha As Alpha
        Public ImageBackground As Image
        Public ImageBackgroundAlpha As Alpha
        Public ImageBackgroundOrigin As ImageBackgroundOrigin
        Public ImageBackgroundStyle As ImageBackgroundStyle
        Public AlphaLevel As Short
        Public ThemedElementAlpha As Alpha
        Private _fontData As FontData

        ''' <summary>The font settings; an unset one reads as an empty FontData (all defaults).</summary>
        Public Property FontData() As FontData
            Get
                If Me._fontData Is Nothing Then Return New FontData()
                Return Me._fontData
            End Get
            Set(ByVal value As FontData)
                Me._fontData = value
            End Set
        End Property

        Public ReadOnly Property HasFontData() As Boolean
            Get
                Return Me._fontData IsNot Nothing
            End Get
        End Property

        Public Function HasPropertyBeenSet(ByVal prop As AppearancePropFlags) As Boolean
            Return (Me.GetSetFlags() And prop) <> 0
        End Function

        ''' <summary>The flags of every property that holds a non-default value.</summary>
        Public Function GetSetFlags() As AppearancePropFlags
            Dim f As AppearancePropFlags = 0
            If Not Me.BackColor.IsEmpty Then f = f Or AppearancePropFlags.BackColor
            If Not Me.BackColor2.IsEmpty Then f = f Or AppearancePropFlags.BackColor2
            If Not Me.BackColorDisabled.IsEmpty Then f = f Or AppearancePropFlags.BackColorDisabled
            If Not Me.BackColorDisabled2.IsEmpty Then f = f Or AppearancePropFlags.BackColorDisabled2
            If Me.BackColorAlpha <> Alpha.Default Then f = f Or AppearancePropFlags.BackColorAlpha
            If Me.BackHatchStyle <> BackHatchStyle.Default Then f = f Or AppearancePropFlags.BackHatchStyle
            If Me.BackGradientAlignment <> GradientAlignment.Default Then f = f Or AppearancePropFlags.BackGradientAlignment
            If Me.BackGradientStyle <> GradientStyle.Default Then f = f Or AppearancePropFlags.BackGradientStyle
            If Not Me.ForeColor.IsEmpty Then f = f Or AppearancePropFlags.ForeColor
            If Not Me.ForeColorDisabled.IsEmpty Then f = f Or AppearancePropFlags.ForeColorDisabled
            If Me.ForegroundAlpha <> Alpha.Default Then f = f Or AppearancePropFlags.ForegroundAlpha
            If Not Me.BorderColor.IsEmpty Then f = f Or AppearancePropFlags.BorderColor
            If Not Me.BorderColor3DBase.IsEmpty Then f = f Or AppearancePropFlags.BorderColor3DBase
            If Me.BorderAlpha <> Alpha.Default Then f = f Or AppearancePropFlags.BorderAlpha
            If Me.TextTrimming <> TextTrimming.Default Then f = f Or AppearancePropFlags.TextTrimming
            If Me.TextHAlign <> HAlign.Default Then f = f Or AppearancePropFlags.TextHAlign
            If Me.TextVAlign <> VAlign.Default Then f = f Or AppearancePropFlags.TextVAlign
            If Me.ImageHAlign <> HAlign.Default Then f = f Or AppearancePropFlags.ImageHAlign
            If Me.ImageVAlign <> VAlign.Default Then f = f Or AppearancePropFlags.ImageVAlign
            If Me.Cursor IsNot Nothing Then f = f Or AppearancePropFlags.Cursor
            If Me.Image IsNot Nothing Then f = f Or AppearancePropFlags.Image
            If Me.ImageAlpha <> Alpha.Default Then f = f Or AppearancePropFlags.ImageAlpha
            If Me.ImageBackground IsNot Nothing Then f = f Or AppearancePropFlags.ImageBackground
            If Me.ImageBackgroundAlpha <> Alpha.Default Then f = f Or AppearancePropFlags.ImageBackgroundAlpha
            If Me.ImageBackgroundOrigin <> ImageBackgroundOrigin.Default Then f = f Or AppearancePropFlags.ImageBackgroundOrigin
            If Me.ImageBackgroundStyle <> ImageBackgroundStyle.Default Then f = f Or AppearancePropFlags.ImageBackgroundStyle
            If Me.AlphaLevel <> 0 Then f = f Or AppearancePropFlags.AlphaLevel
            If Me.ThemedElementAlpha <> Alpha.Default Then f = f Or AppearancePropFlags.ThemedElementAlpha
            If Me._fontData IsNot Nothing Then
                If Me.FontData.Bold <> DefaultableBoolean.Default Then f = f Or AppearancePropFlags.FontBold
                If Me.FontData.Italic <> DefaultableBoolean.Default Then f = f Or AppearancePropFlags.FontItalic
                If Me.FontData.Underline <> DefaultableBoolean.Default Then f = f Or AppearancePropFlags.FontUnderline
                If Me.FontData.Strikeout <> DefaultableBoolean.Default Then f = f Or AppearancePropFlags.FontStrikeout
                If Me.FontData.Name IsNot Nothing AndAlso Me.FontData.Name.Length > 0 Then f = f Or AppearancePropFlags.FontName
                If Me.FontData.SizeInPoints > 0 Then f = f Or AppearancePropFlags.FontSize
            End If
            Return f
        End Function

        ''' <summary>
        ''' Copies into target each requested property that this data sets, and clears those flags from
        ''' requestedProps: the first source merged wins, later sources fill only what is still requested.
        ''' </summary>
        Public Shared Sub Merge(ByRef target As AppearanceData, ByRef source As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Dim apply As AppearancePropFlags = source.GetSetFlags() And requestedProps
            If apply = 0 Then Return
            If (apply And AppearancePropFlags.BackColor) <> 0 Then target.BackColor = source.BackColor
            If (apply And AppearancePropFlags.BackColor2) <> 0 Then target.BackColor2 = source.BackColor2
            If (apply And AppearancePropFlags.BackColorDisabled) <> 0 Then target.BackColorDisabled = source.BackColorDisabled
            If (apply And AppearancePropFlags.BackColorDisabled2) <> 0 Then target.BackColorDisabled2 = source.BackColorDisabled2
            If (apply And AppearancePropFlags.BackColorAlpha) <> 0 Then target.BackColorAlpha = source.BackColorAlpha
            If (apply And AppearancePropFlags.BackHatchStyle) <> 0 Then target.BackHatchStyle = source.BackHatchStyle
            If (apply And AppearancePropFlags.BackGradientAlignment) <> 0 Then target.BackGradientAlignment = source.BackGradientAlignment
            If (apply And AppearancePropFlags.BackGradientStyle) <> 0 Then target.BackGradientStyle = source.BackGradientStyle
            If (apply And AppearancePropFlags.ForeColor) <> 0 Then target.ForeColor = source.ForeColor
            If (apply And AppearancePropFlags.ForeColorDisabled) <> 0 Then target.ForeColorDisabled = source.ForeColorDisabled
            If (apply And AppearancePropFlags.ForegroundAlpha) <> 0 Then target.ForegroundAlpha = source.ForegroundAlpha
            If (apply And AppearancePropFlags.BorderColor) <> 0 Then target.BorderColor = source.BorderColor
            If (apply And AppearancePropFlags.BorderColor3DBase) <> 0 Then target.BorderColor3DBase = source.BorderColor3DBase
            If (apply And AppearancePropFlags.BorderAlpha) <> 0 Then target.BorderAlpha = source.BorderAlpha
            If (apply And AppearancePropFlags.TextTrimming) <> 0 Then target.TextTrimming = source.TextTrimming
            If (apply And AppearancePropFlags.TextHAlign) <> 0 Then target.TextHAlign = source.TextHAlign
            If (apply And AppearancePropFlags.TextVAlign) <> 0 Then target.TextVAlign = source.TextVAlign
            If (apply And AppearancePropFlags.ImageHAlign) <> 0 Then target.ImageHAlign = source.ImageHAlign
            If (apply And AppearancePropFlags.ImageVAlign) <> 0 Then target.ImageVAlign = source.ImageVAlign
            If (apply And AppearancePropFlags.Cursor) <> 0 Then target.Cursor = source.Cursor
            If (apply And AppearancePropFlags.Image) <> 0 Then target.Image = source.Image
            If (apply And AppearancePropFlags.ImageAlpha) <> 0 Then target.ImageAlpha = source.ImageAlpha
            If (apply And AppearancePropFlags.ImageBackground) <> 0 Then target.ImageBackground = source.ImageBackground
            If (apply And AppearancePropFlags.ImageBackgroundAlpha) <> 0 Then target.ImageBackgroundAlpha = source.ImageBackgroundAlpha
            If (apply And AppearancePropFlags.ImageBackgroundOrigin) <> 0 Then target.ImageBackgroundOrigin = source.ImageBackgroundOrigin
            If (apply And AppearancePropFlags.ImageBackgroundStyle) <> 0 Then target.ImageBackgroundStyle = source.ImageBackgroundStyle
            If (apply And AppearancePropFlags.AlphaLevel) <> 0 Then target.AlphaLevel = source.AlphaLevel
            If (apply And AppearancePropFlags.ThemedElementAlpha) <> 0 Then target.ThemedElementAlpha = source.ThemedElementAlpha
            If (apply And AppearancePropFlags.FontData) <> 0 Then
                If target._fontData Is Nothing Then target._fontData = New FontData()
                If (apply And AppearancePropFlags.FontBold) <> 0 Then target.FontData.Bold = source.FontData.Bold
                If (apply And AppearancePropFlags.FontItalic) <> 0 Then target.FontData.Italic = source.FontData.Italic
                If (apply And AppearancePropFlags.FontUnderline) <> 0 Then target.FontData.Underline = source.FontData.Underline
                If (apply And AppearancePropFlags.FontStrikeout) <> 0 Then target.FontData.Strikeout = source.FontData.Strikeout
                If (apply And AppearancePropFlags.FontName) <> 0 Then target.FontData.Name = source.FontData.Name
                If (apply And AppearancePropFlags.FontSize) <> 0 Then target.FontData.SizeInPoints = source.FontData.SizeInPoints
            End If
            requestedProps = requestedProps And Not apply
        End Sub

        Public Function GetBackColor(ByVal enabled As Boolean) As Color
            If Not enabled AndAlso Not Me.BackColorDisabled.IsEmpty Then Return Me.BackColorDisabled
            Return Me.BackColor
        End Function

        Public Function GetForeColor(ByVal enabled As Boolean) As Color
            If Not enabled Then
                If Not Me.ForeColorDisabled.IsEmpty Then Return Me.ForeColorDisabled
                Return SystemColors.GrayText
            End If
            Return Me.ForeColor
        End Function

        Public Function GetImage(ByVal imageList As ImageList) As Image
            Return Appearance.ResolveImage(Me.Image, imageList)
        End Function

        Public Function CreateFont(ByVal baseFont As Font) As Font
            If Me._fontData Is Nothing Then Return Nothing
            Return Me._fontData.CreateFont(baseFont)
        End Function

        Public Shared Function ContentAlignmentFromHVAlign(ByVal hAlign As HAlign, ByVal vAlign As VAlign) As ContentAlignment
            Dim col As Integer = If(hAlign = HAlign.Center, 1, If(hAlign = HAlign.Right, 2, 0))
            Dim row As Integer = If(vAlign = VAlign.Middle, 1, If(vAlign = VAlign.Bottom, 2, 0))
            Return CType(1 << (row * 4 + col), ContentAlignment)
        End Function

        ''' <summary>The horizontal and vertical alignments that make up a content alignment.</summary>
        Public Shared Sub HVAlignFromContentAlignment(ByVal alignment As ContentAlignment, ByRef hAlign As HAlign, ByRef vAlign As VAlign)
            Dim bit As Integer = CInt(alignment)
            Dim index As Integer = 0
            While bit > 1
                bit >>= 1
                index += 1
            End While
            Dim col As Integer = index Mod 4
            Dim row As Integer = index \ 4
            hAlign = If(col = 1, HAlign.Center, If(col = 2, HAlign.Right, HAlign.Left))
            vAlign = If(row = 1, VAlign.Middle, If(row = 2, VAlign.Bottom, VAlign.Top))
        End Sub
    End Structure

    ''' <summary>A free-standing appearance: holds its own values and notifies listeners when one changes.</summary>
    <Serializable()> _
    Public Class Appearance
        Inherits AppearanceBase
        Implements ISerializable

        Private _data As AppearanceData

        Public Sub New()
        End Sub

        Public Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub

        Public Sub New(ByVal key As String, ByVal id As Integer)
            MyBase.New(key, id)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            For Each entry As SerializationEntry In info
                Dim p As System.Reflection.PropertyInfo = GetType(Appearance).GetProperty(entry.Name)
                If p IsNot Nothing AndAlso p.CanWrite Then p.SetValue(Me, entry.Value, Nothing)
            Next
        End Sub

        Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            If Me.ShouldSerializeKey() Then info.AddValue("Key", Me.Key)
            If Not Me._data.BackColor.IsEmpty Then info.AddValue("BackColor", Me._data.BackColor)
            If Not Me._data.ForeColor.IsEmpty Then info.AddValue("ForeColor", Me._data.ForeColor)
            If Not Me._data.BorderColor.IsEmpty Then info.AddValue("BorderColor", Me._data.BorderColor)
        End Sub

        Friend Shared Function ResolveImage(ByVal image As Object, ByVal imageList As ImageList) As Image
            If TypeOf image Is Image Then Return CType(image, Image)
            If imageList Is Nothing OrElse image Is Nothing Then Return Nothing
            If TypeOf image Is Integer Then
                Dim i As Integer = CInt(image)
                If i >= 0 AndAlso i < imageList.Images.Count Then Return imageList.Images(i)
            ElseIf TypeOf image Is String Then
                If imageList.Images.ContainsKey(CStr(image)) Then Return imageList.Images(CStr(image))
            End If
            Return Nothing
        End Function

        Public Overrides ReadOnly Property Data() As AppearanceData
            Get
                Return Me._data
            End Get
        End Property

        Public Overrides Function ShouldSerialize() As Boolean
            Return Me._data.GetSetFlags() <> 0
        End Function

        Public Overrides Sub MergeData(ByRef target As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            AppearanceData.Merge(target, Me._data, requestedProps)
        End Sub

        Public Overrides Sub Reset()
            Me._data = New AppearanceData()
            Me.NotifyPropChange(AppearancePropIds.Appearance)
        End Sub

        Public Overrides Function Clone() As Object
            Dim copy As New Appearance()
            copy._data = Me._data
            If Me._data.HasFontData Then copy._data.FontData = Me._data.FontData.Clone()
            Return copy
        End Function

        Private Sub Changed(ByVal propId As AppearancePropIds)
            Me.NotifyPropChange(propId)
        End Sub

        Public Overrides Property BackColor() As Color
            Get
                Return Me._data.BackColor
            End Get
            Set(ByVal value As Color)
                If value <> Me._data.BackColor Then Me._data.BackColor = value : Me.Changed(AppearancePropIds.BackColor)
            End Set
        End Property

        Public Overrides Property BackColor2() As Color
            Get
                Return Me._data.BackColor2
            End Get
            Set(ByVal value As Color)
                If value <> Me._data.BackColor2 Then Me._data.BackColor2 = value : Me.Changed(AppearancePropIds.Other)
            End Set
        End Property

        Public Overrides Property BackColorDisabled() As Color
            Get
                Return Me._data.BackColorDisabled
            End Get
            Set(ByVal value As Color)
                If value <> Me._data.BackColorDisabled Then Me._data.BackColorDisabled = value : Me.Changed(AppearancePropIds.Other)
            End Set
        End Property

        Public Overrides Property BackColorDisabled2() As Color
            Get
                Return Me._data.BackColorDisabled2
            End Get
            Set(ByVal value As Color)
                If value <> Me._data.BackColorDisabled2 Then Me._data.BackColorDisabled2 = value : Me.Changed(AppearancePropIds.Other)
            End Set
        End Property

        Public Overrides Property BackColorAlpha() As Alpha
            Get
                Return Me._data.BackColorAlpha
            End Get
            Set(ByVal value As Alpha)
                If value <> Me._data.BackColorAlpha Then Me._data.BackColorAlpha = value : Me.Changed(AppearancePropIds.Other)
            End Set
        End Property

        Public Overrides Property BackHatchStyle() As BackHatchStyle
            Get
                Return Me._data.BackHatchStyle
            End Get
            Set(ByVal value As BackHatchStyle)
                If value <> Me._data.BackHatchStyle Then Me._data.BackHatchStyle = value : Me.Changed(AppearancePropIds.Other)
            End Set
        End Property

        Public Overrides Property BackGradientAlignment() As GradientAlignment
            Get
                Return Me._data.BackGradientAlignment
            End Get
            Set(ByVal value As GradientAlignment)
                If value <> Me._data.BackGradientAlignment Then Me._data.BackGradientAlignment = value : Me.Changed(AppearancePropIds.Other)
            End Set
        End Property

        Public Overrides Property BackGradientStyle() As GradientStyle
            Get
                Return Me._data.BackGradientStyle
            End Get
            Set(ByVal value As GradientStyle)
                If value <> Me._data.BackGradientStyle Then Me._data.BackGradientStyle = value : Me.Changed(AppearancePropIds.Other)
            End Set
        End Property

        Public Overrides Property ForeColor() As Color
            Get
                Return Me._data.ForeColor
            End Get
            Set(ByVal value As Color)
                If value <> Me._data.ForeColor Then Me._data.ForeColor = value : Me.Changed(AppearancePropIds.ForeColor)
            End Set
        End Property

        Public Overrides Property ForeColorDisabled() As Color
            Get
                Return Me._data.ForeColorDisabled
            End Get
            Set(ByVal value As Color)
                If value <> Me._data.ForeColorDisabled Then Me._data.ForeColorDisabled = value : Me.Changed(AppearancePropIds.Other)
            End Set
        End Property

        Public Overrides Property ForegroundAlpha() As Alpha
            Get
                Return Me._data.ForegroundAlpha
            End Get
            Set(ByVal value As Alpha)
                If value <> Me._data.ForegroundAlpha Then Me._data.ForegroundAlpha = value : Me.Changed(AppearancePropIds.Other)
            End Set
        End Property

        Public Overrides Property BorderColor() As Color
            Get
                Return Me._data.BorderColor
            End Get
            Set(ByVal value As Color)
                If value <> Me._data.BorderColor Then Me._data.BorderColor = value : Me.Changed(AppearancePropIds.BorderColor)
            End Set
        End Property

        Public Overrides Property BorderColor3DBase() As Color
            Get
                Return Me._data.BorderColor3DBase
            End Get
            Set(ByVal value As Color)
                If value <> Me._data.BorderColor3DBase Then Me._data.BorderColor3DBase = value : Me.Changed(AppearancePropIds.Other)
            End Set
        End Property

        Public Overrides Property BorderAlpha() As Alpha
            Get
                Return Me._data.BorderAlpha
            End Get
            Set(ByVal value As Alpha)
                If value <> Me._data.BorderAlpha Then Me._data.BorderAlpha = value : Me.Changed(AppearancePropIds.Other)
            End Set
        End Property

        Public Overrides Property TextTrimming() As TextTrimming
            Get
                Return Me._data.TextTrimming
            End Get
            Set(ByVal value As TextTrimming)
                If value <> Me._data.TextTrimming Then Me._data.TextTrimming = value : Me.Changed(AppearancePropIds.Other)
            End Set
        End Property

        Public Overrides Property TextHAlign() As HAlign
            Get
                Return Me._data.TextHAlign
            End Get
            Set(ByVal value As HAlign)
                If value <> Me._data.TextHAlign Then Me._data.TextHAlign = value : Me.Changed(AppearancePropIds.Other)
            End Set
        End Property

        Public Overrides Property TextVAlign() As VAlign
            Get
                Return Me._data.TextVAlign
            End Get
            Set(ByVal value As VAlign)
                If value <> Me._data.TextVAlign Then Me._data.TextVAlign = value : Me.Changed(AppearancePropIds.Other)
            End Set
        End Property

        Public Overrides Property ImageHAlign() As HAlign
            Get
                Return Me._data.ImageHAlign
            End Get
            Set(ByVal value As HAlign)
                If value <> Me._data.ImageHAlign Then Me._data.ImageHAlign = value : Me.Changed(AppearancePropIds.Other)
            End Set
        End Property

        Public Overrides Property ImageVAlign() As VAlign
            Get
                Return Me._data.ImageVAlign
            End Get
            Set(ByVal value As VAlign)
                If value <> Me._data.ImageVAlign Then Me._data.ImageVAlign = value : Me.Changed(AppearancePropIds.Other)
            End Set
        End Property

        Public Overrides ReadOnly Property FontData() As FontData
            Get
                If Not Me._data.HasFontData Then
                    Me._data.FontData = New FontData()
                    AddHandler Me._data.FontData.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._data.FontData
            End Get
        End Property

        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
            Me.NotifyPropChange(AppearancePropIds.FontData, propChange)
        End Sub

        Public Overrides ReadOnly Property HasFontData() As Boolean
            Get
                Return Me._data.HasFontData
            End Get
        End Property

        Public Overrides Function ShouldSerializeFontData() As Boolean
            Return Me._data.HasFontData AndAlso (Me._data.GetSetFlags() And AppearancePropFlags.FontData) <> 0
        End Function

        Public Overrides Sub ResetFontData()
            If Me._data.HasFontData Then Me._data.FontData.Reset()
        End Sub

        Public Overrides Property Cursor() As Cursor
            Get
                Return Me._data.Cursor
            End Get
            Set(ByVal value As Cursor)
                If value IsNot Me._data.Cursor Then Me._data.Cursor = value : Me.Changed(AppearancePropIds.Other)
            End Set
        End Property

        Public Overrides Property Image() As Object
            Get
                Return Me._data.Image
            End Get
            Set(ByVal value As Object)
                If Not Object.Equals(value, Me._data.Image) Then Me._data.Image = value : Me.Changed(AppearancePropIds.Image)
            End Set
        End Property

        Public Overrides Function GetImage(ByVal imageList As ImageList) As Image
            Return Appearance.ResolveImage(Me._data.Image, imageList)
        End Function

        Public Overrides Property ImageAlpha() As Alpha
            Get
                Return Me._data.ImageAlpha
            End Get
            Set(ByVal value As Alpha)
                If value <> Me._data.ImageAlpha Then Me._data.ImageAlpha = value : Me.Changed(AppearancePropIds.Other)
            End Set
        End Property

        Public Overrides Property ImageBackground() As Image
            Get
                Return Me._data.ImageBackground
            End Get
            Set(ByVal value As Image)
                If value IsNot Me._data.ImageBackground Then Me._data.ImageBackground = value : Me.Changed(AppearancePropIds.Other)
            End Set
        End Property

        Public Overrides Property ImageBackgroundAlpha() As Alpha
            Get
                Return Me._data.ImageBackgroundAlpha
            End Get
            Set(ByVal value As Alpha)
                If value <> Me._data.ImageBackgroundAlpha Then Me._data.ImageBackgroundAlpha = value : Me.Changed(AppearancePropIds.Other)
            End Set
        End Property

        Public Overrides Property ImageBackgroundOrigin() As ImageBackgroundOrigin
            Get
                Return Me._data.ImageBackgroundOrigin
            End Get
            Set(ByVal value As ImageBackgroundOrigin)
                If value <> Me._data.ImageBackgroundOrigin Then Me._data.ImageBackgroundOrigin = value : Me.Changed(AppearancePropIds.Other)
            End Set
        End Property

        Public Overrides Property ImageBackgroundStyle() As ImageBackgroundStyle
            Get
                Return Me._data.ImageBackgroundStyle
            End Get
            Set(ByVal value As ImageBackgroundStyle)
                If value <> Me._data.ImageBackgroundStyle Then Me._data.ImageBackgroundStyle = value : Me.Changed(AppearancePropIds.Other)
            End Set
        End Property

        Public Overrides Property AlphaLevel() As Short
            Get
                Return Me._data.AlphaLevel
            End Get
            Set(ByVal value As Short)
                If value <> Me._data.AlphaLevel Then Me._data.AlphaLevel = value : Me.Changed(AppearancePropIds.Other)
            End Set
        End Property

        Public Overrides Property ThemedElementAlpha() As Alpha
            Get
                Return Me._data.ThemedElementAlpha
            End Get
            Set(ByVal value As Alpha)
                If value <> Me._data.ThemedElementAlpha Then Me._data.ThemedElementAlpha = value : Me.Changed(AppearancePropIds.Other)
            End Set
        End Property

        Public Overrides Function HasPropertyBeenSet(ByVal requestedProp As AppearancePropFlags) As Boolean
            Return Me._data.HasPropertyBeenSet(requestedProp)
        End Function

        Public Overrides Function HavePropertiesBeenSet(ByVal propertiesToCheck As AppearancePropFlags) As Boolean
            Return Me._data.HasPropertyBeenSet(propertiesToCheck)
        End Function

        Public Overrides Function CreateFont(ByVal baseFont As Font, ByVal scalingFactor As Single) As Font
            If Not Me._data.HasFontData Then Return Nothing
            Return Me._data.FontData.CreateFont(baseFont, scalingFactor)
        End Function

        Public Overrides Function CreateFont(ByVal baseFont As Font) As Font
            Return Me.CreateFont(baseFont, 1.0F)
        End Function

        ''' <summary>Type converter named by AppearanceBase's Image property.</summary>
        Public Class AppearanceImageTypeConverter
            Inherits TypeConverter
        End Class

        ''' <summary>Type converter named by AppearanceBase's Cursor property.</summary>
        Public Class AppearanceCursorConverter
            Inherits CursorConverter
        End Class
    End Class

    ''' <summary>An appearance that takes its values from a root appearance (nothing of it is called but its root).</summary>
    Public MustInherit Class LinkedAppearance
        Inherits AppearanceBase

        Public MustOverride ReadOnly Property HasRootAppearance() As Boolean
        Public MustOverride ReadOnly Property RootAppearance() As Appearance
    End Class

    ''' <summary>
    ''' Holds an owner's appearance: either its own Appearance or one of an AppearancesCollection by key; passes
    ''' the appearance's changes on to the owner.
    ''' </summary>
    <Serializable()> _
    Partial Public Class AppearanceHolder
        Inherits Infragistics.Shared.SubObjectBase

        Private _appearance As Appearance
        Private _collection As AppearancesCollection
        Private _key As String

        Public Property Collection() As AppearancesCollection
            Get
                Return Me._collection
            End Get
            Set(ByVal value As AppearancesCollection)
                Me._collection = value
            End Set
        End Property

        Public ReadOnly Property HasAppearance() As Boolean
            Get
                Return Me._appearance IsNot Nothing
            End Get
        End Property

        ''' <summary>The held appearance, created on first read.</summary>
        Public Property Appearance() As AppearanceBase
            Get
                If Me._appearance Is Nothing Then
                    Me.SetAppearance(New Appearance())
                End If
                Return Me._appearance
            End Get
            Set(ByVal value As AppearanceBase)
                Dim root As Appearance = TryCast(value, Appearance)
                If root Is Nothing AndAlso TypeOf value Is LinkedAppearance Then root = CType(value, LinkedAppearance).RootAppearance
                Me.SetAppearance(root)
                Me.NotifyPropChange(AppearancePropIds.Appearance)
            End Set
        End Property

        Public ReadOnly Property RootAppearance() As Appearance
            Get
                Return Me._appearance
            End Get
        End Property

        Private Sub SetAppearance(ByVal value As Appearance)
            If Me._appearance Is value Then Return
            If Me._appearance IsNot Nothing Then
                RemoveHandler Me._appearance.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                If Me._appearance.Holder Is Me Then Me._appearance.Holder = Nothing
            End If
            Me._appearance = value
            If value IsNot Nothing Then
                AddHandler value.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                If value.Holder Is Nothing Then value.Holder = Me
            End If
        End Sub

        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
            Me.NotifyPropChange(AppearancePropIds.Appearance, propChange)
        End Sub

        Public Function ShouldSerialize() As Boolean
            Return Me._appearance IsNot Nothing AndAlso Me._appearance.ShouldSerialize()
        End Function

        Public Sub Reset()
            If Me._appearance Is Nothing Then Return
            Me.SetAppearance(Nothing)
            Me.NotifyPropChange(AppearancePropIds.Appearance)
        End Sub

        Public Function Clone() As AppearanceHolder
            Dim copy As New AppearanceHolder()
            copy._collection = Me._collection
            If Me._appearance IsNot Nothing Then
                If Me._collection IsNot Nothing AndAlso Me._collection.Contains(Me._appearance) Then
                    copy.SetAppearance(Me._appearance)
                Else
                    copy.SetAppearance(CType(Me._appearance.Clone(), Appearance))
                End If
            End If
            Return copy
        End Function

        Protected Overrides Sub OnDispose()
            Me.SetAppearance(Nothing)
            MyBase.OnDispose()
        End Sub
    End Class

End Namespace
