' Holds optional overrides for a font: a name, a point size and four three-state style flags,
' where Default means the value comes from a base System.Drawing.Font. CreateFont applies the
' overrides to a base font. It resolves each Default against that base and steps through bold and
' italic combinations when the chosen family lacks the requested style. It returns Nothing when
' the overrides leave the base unchanged. IsFontDifferentThanBase and the IsSameFont overloads
' compare overrides against base and test fonts by the same rule, and Merge fills unset values
' from another instance. A bit mask of non-default settings is kept in step by the setters, the
' serialization constructor, Merge and Reset, and a per-thread list of family names that failed to
' load avoids repeated exceptions.
#Region " Imports"

Imports System
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports System.Text

Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization

#End Region ' Imports

Namespace Infragistics.Win


    ''' <summary>
    ''' The FontData object describes the properties of a font.
    ''' </summary>
    <Serializable(), TypeConverter(GetType(ExpandableObjectConverter))> _
    Public NotInheritable Class FontData
        Inherits Infragistics.Shared.SubObjectBase
        Implements ISerializable

#Region " Member Variables "

        ''' <summary>
        ''' Text forms used by the *AsString properties, and by ToString when nothing is set;
        ''' StringToDefaultableBoolean parses by first letter and does not compare against these.
        ''' </summary>
        Private Const TrueAsString As String = "True"
        Private Const FalseAsString As String = "False"
        Private Const DefaultAsString As String = "Default"

        ''' <summary>
        ''' Nothing or an empty string both mean the base font's name is used; every check below
        ''' treats the two the same, except the FontData-to-FontData IsSameFont.
        ''' </summary>
        Private _name As String = Nothing
        ''' <summary>
        ''' Zero means unset. Serialization, ShouldSerialize and ToString only act on a positive
        ''' size, and CreateFont only on a positive scaled size.
        ''' </summary>
        Private _sizeInPoints As Single = 0
        ''' <summary>
        ''' Each style field is three-state: Default takes the style from the base font, while True
        ''' or False forces it on or off.
        ''' </summary>
        Private _bold As DefaultableBoolean = DefaultableBoolean.Default
        Private _italic As DefaultableBoolean = DefaultableBoolean.Default
        Private _strikeout As DefaultableBoolean = DefaultableBoolean.Default
        Private _underline As DefaultableBoolean = DefaultableBoolean.Default

        ''' <summary>
        ''' One AppearancePropFlags bit per field that holds a non-default value, changed only
        ''' through MaintainNonDefaultFlags, Reset and Clone, and read through NonDefaultSettings.
        ''' </summary>
        Private _nonDefaultSettings As AppearancePropFlags = CType(0, AppearancePropFlags)

#End Region ' Member Variables

#Region " Constructor "

        ''' <summary>
        ''' FontData object constructor
        ''' </summary>
        Public Sub New()
        End Sub

#End Region ' Constructor 

#Region " ISerializable implementation "

        ''' <summary>
        ''' Deserialization constructor: entries are matched by name and unknown names are ignored.
        ''' Entries that are absent leave the field initializers in place, because GetObjectData
        ''' omits default values. The current field value is passed as the fallback to
        ''' DeserializeProperty, and the mask bit is recomputed after each entry so it matches what
        ''' was read.
        ''' </summary>
        Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            Dim e As SerializationEntry
            For Each e In info
                Select Case e.Name
                    Case "Name"
                        _name = CType(Utils.DeserializeProperty(e, GetType(System.String), _name), String)
                        MaintainNonDefaultFlags(AppearancePropFlags.FontName, _name Is Nothing OrElse _name.Length = 0)
                        Exit Select
                    Case "SizeInPoints"
                        _sizeInPoints = CType(Utils.DeserializeProperty(e, GetType(System.Single), _sizeInPoints), Single)
                        MaintainNonDefaultFlags(AppearancePropFlags.FontSize, _sizeInPoints = 0)
                        Exit Select
                    Case "Bold"
                        _bold = CType(Utils.DeserializeProperty(e, GetType(DefaultableBoolean), _bold), DefaultableBoolean)
                        MaintainNonDefaultFlags(AppearancePropFlags.FontBold, _bold = DefaultableBoolean.Default)
                        Exit Select
                    Case "Italic"
                        _italic = CType(Utils.DeserializeProperty(e, GetType(DefaultableBoolean), _italic), DefaultableBoolean)
                        MaintainNonDefaultFlags(AppearancePropFlags.FontItalic, _italic = DefaultableBoolean.Default)
                        Exit Select
                    Case "Strikeout"
                        _strikeout = CType(Utils.DeserializeProperty(e, GetType(DefaultableBoolean), _strikeout), DefaultableBoolean)
                        MaintainNonDefaultFlags(AppearancePropFlags.FontStrikeout, _strikeout = DefaultableBoolean.Default)
                        Exit Select
                    Case "Underline"
                        _underline = CType(Utils.DeserializeProperty(e, GetType(DefaultableBoolean), _underline), DefaultableBoolean)
                        MaintainNonDefaultFlags(AppearancePropFlags.FontUnderline, _underline = DefaultableBoolean.Default)
                        Exit Select
                    ' The tag entry is read by the base class helper, not stored in a field here.
                    Case TagSerializationName
                        Me.DeserializeTag(e)
                        Exit Select
                End Select
            Next e
        End Sub

        ''' <summary>
        ''' Writes only values that differ from their defaults, so a round trip through the
        ''' constructor above restores exactly the set values. The entry names here must match the
        ''' Case labels there.
        ''' </summary>
        Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            If Not (_name Is Nothing OrElse _name.Length <= 0) Then
                Utils.SerializeProperty(info, "Name", _name)
            End If
            ' A zero or negative size is treated as unset and is not written.
            If _sizeInPoints > 0 Then
                Utils.SerializeProperty(info, "SizeInPoints", _sizeInPoints)
            End If
            If _bold <> DefaultableBoolean.Default Then
                Utils.SerializeProperty(info, "Bold", _bold)
            End If
            If _italic <> DefaultableBoolean.Default Then
                Utils.SerializeProperty(info, "Italic", _italic)
            End If
            If _strikeout <> DefaultableBoolean.Default Then
                Utils.SerializeProperty(info, "Strikeout", _strikeout)
            End If
            If _underline <> DefaultableBoolean.Default Then
                Utils.SerializeProperty(info, "Underline", _underline)
            End If

            ' The tag is handed to the base class last, whatever the font values are.
            Me.SerializeTag(info)
        End Sub

#End Region ' ISerializable implementation 

#Region " Public Methods "

        ''' <summary>
        ''' Resets font settings to their default values.
        ''' </summary>
        Public Sub Reset()
            Me._name = Nothing
            Me._sizeInPoints = 0
            Me._bold = DefaultableBoolean.Default
            Me._italic = DefaultableBoolean.Default
            Me._strikeout = DefaultableBoolean.Default
            Me._underline = DefaultableBoolean.Default
            ' Fields and mask are cleared directly instead of through the setters, so no
            ' per-property notification is raised.
            Me._nonDefaultSettings = CType(0, AppearancePropFlags)

            ' One notification with the AppearancePropIds.FontData id covers every field reset
            ' above.
            Me.NotifyPropChange(AppearancePropIds.FontData)
        End Sub

        ''' <summary>
        ''' True when any value would be written by GetObjectData or the tag needs serializing;
        ''' these conditions mirror GetObjectData. ToString and the FontData overload of IsSameFont
        ''' rely on it.
        ''' </summary>
        Friend Function ShouldSerialize() As Boolean


            If Not (_name Is Nothing OrElse _name.Length <= 0) OrElse _sizeInPoints > 0 OrElse _
                Me._bold <> DefaultableBoolean.Default OrElse _
                Me._italic <> DefaultableBoolean.Default OrElse _
                Me._strikeout <> DefaultableBoolean.Default OrElse _
                Me._underline <> DefaultableBoolean.Default OrElse Me.ShouldSerializeTag() Then
                Return True
            End If

            ' Otherwise return false
            Return False
        End Function

        ''' <summary>
        ''' Same as the scaled overload with a factor of 1, so an explicit size is used as is.
        ''' </summary>
        Friend Function CreateFont(ByVal baseFont As Font) As Font
            Return Me.CreateFont(baseFont, 1)
        End Function

        ''' <summary>
        ''' Builds a new font from baseFont with the overrides applied. It returns Nothing when the
        ''' overrides change nothing, so the caller keeps the base font, and also when the font
        ''' cannot be created. The returned Font is created here and not kept, so disposing it is up
        ''' to the caller.
        ''' </summary>
        Friend Function CreateFont(ByVal baseFont As Font, ByVal scalingFactor As Single) As Font
            If baseFont Is Nothing Then
                Throw New System.ArgumentNullException(SR.GetString("LE_ArgumentNullException_37"), SR.GetString("LE_ArgumentNullException_38"))
            End If

            ' Checking first avoids creating a FontFamily and a Font when the result would equal
            ' the base font.
            If Me.IsFontDifferentThanBase(baseFont, scalingFactor) = False Then
                Return Nothing
            End If

            ' Starts from Regular (0) and ORs in each style that resolves to on.
            Dim newStyle As FontStyle = CType(0, FontStyle)

            ' Each style is resolved the same way: Default copies the base font, otherwise the
            ' explicit value wins. For example, a bold italic base with _bold False and _italic
            ' Default gives Italic only.
            If Me._bold = DefaultableBoolean.Default Then
                If baseFont.Bold Then
                    newStyle = newStyle Or FontStyle.Bold
                End If
            Else
                If IsTrue(Me._bold) Then
                    newStyle = newStyle Or FontStyle.Bold
                End If
            End If

            If Me._italic = DefaultableBoolean.Default Then
                If baseFont.Italic Then
                    newStyle = newStyle Or FontStyle.Italic
                End If
            Else
                If IsTrue(Me._italic) Then
                    newStyle = newStyle Or FontStyle.Italic
                End If
            End If

            If Me._strikeout = DefaultableBoolean.Default Then
                If baseFont.Strikeout Then
                    newStyle = newStyle Or FontStyle.Strikeout
                End If
            Else
                If IsTrue(Me._strikeout) Then
                    newStyle = newStyle Or FontStyle.Strikeout
                End If
            End If

            If Me._underline = DefaultableBoolean.Default Then
                If baseFont.Underline Then
                    newStyle = newStyle Or FontStyle.Underline
                End If
            Else
                If IsTrue(Me._underline) Then
                    newStyle = newStyle Or FontStyle.Underline
                End If
            End If

            ' Without an explicit size the base size is kept unscaled. For example, size 0 with
            ' factor 2 on a 9pt base stays 9pt.
            Dim newSize As Single = baseFont.SizeInPoints

            ' The explicit size is always scaled. For example, a
            ' size of 12 with a factor of 1.5 on a 9pt base gives 18pt.
            If Me._sizeInPoints * scalingFactor > 0 Then
                newSize = Me._sizeInPoints * scalingFactor
            End If

            ' A name on the invalid list skips the FontFamily attempt entirely and falls through
            ' to the base font's name.
            Dim newName As String = Nothing

            If Not (_name Is Nothing) AndAlso _name.Length > 0 AndAlso (Not IsInvalidFontFamily(_name)) Then

                newName = _name

                ' Any failure while loading the family or probing its styles falls back to the
                ' base name, keeping the style and size computed above.
                Try

                    Dim ff As FontFamily

                    Try
                        ' The FontFamily constructor throws when no installed family has this
                        ' name.
                        ff = New FontFamily(newName)
                    Catch

                        ' Cache invalid font names so that we don't throw an
                        ' exception everytime we set a new font.
                        AddInvalidFontFamily(newName)

                        ' since the font family was invalid we need to rethrow the exception
                        Throw
                    End Try

                    ' When the family lacks the requested style, only the bold and italic part is
                    ' adjusted and underline and strikeout are kept. For example,
                    ' Bold|Italic|Underline on a family with only Regular and Bold loses Italic at
                    ' the first step, passes every later check and ends as Bold|Underline.
                    If Not ff.IsStyleAvailable(newStyle) Then

                        ' break up the new style into the boldItalicPortion and the underlineStrike portion
                        Dim boldItalicPortion As FontStyle = newStyle And (FontStyle.Bold Or FontStyle.Italic)
                        ' Everything except bold and italic, i.e. the underline and strikeout
                        ' bits.
                        Dim underlinestrikePortion As FontStyle = newStyle And Not boldItalicPortion

                        ' start by trying to turn off the italics if it is on
                        If (boldItalicPortion And FontStyle.Italic) <> 0 Then
                            boldItalicPortion = boldItalicPortion Xor FontStyle.Italic
                        End If

                        ' Second try: put italic back if it was requested, and drop bold. For a
                        ' family with only Italic, Bold|Italic becomes Italic here.
                        If Not ff.IsStyleAvailable(boldItalicPortion) Then

                            ' try just adding the italics back
                            If (newStyle And FontStyle.Italic) <> 0 Then
                                boldItalicPortion = boldItalicPortion Or FontStyle.Italic
                            End If

                            If (boldItalicPortion And FontStyle.Bold) <> 0 Then
                                boldItalicPortion = boldItalicPortion Xor FontStyle.Bold
                            End If
                        End If

                        ' if that fails then try italic alone
                        If Not ff.IsStyleAvailable(boldItalicPortion) Then
                            If (newStyle And (FontStyle.Bold Or FontStyle.Italic)) <> 0 Then
                                boldItalicPortion = FontStyle.Italic
                            End If
                        End If

                        ' Last resort: Regular is kept if it was the last value tried, otherwise
                        ' whichever of Bold or Italic the family offers, checked in that order.
                        If Not ff.IsStyleAvailable(boldItalicPortion) Then
                            boldItalicPortion = CType(0, FontStyle)

                            If ff.IsStyleAvailable(FontStyle.Bold) Then
                                boldItalicPortion = FontStyle.Bold
                            ElseIf ff.IsStyleAvailable(FontStyle.Italic) Then
                                boldItalicPortion = FontStyle.Italic
                            End If
                        End If

                        ' Recombines the adjusted bold and italic part with the untouched
                        ' underline and strikeout part.
                        newStyle = boldItalicPortion Or underlinestrikePortion

                    End If

                    ff.Dispose()

                Catch
                    ' Reached after a failed family load (already cached by the inner Catch) or a
                    ' failed style probe.
                    newName = baseFont.Name
                End Try

            Else
                newName = baseFont.Name
            End If

            ' A failure here is swallowed and the method returns Nothing, the same result as "no
            ' change", so callers cannot tell the two apart.
            Try
                Dim newFont As Font

                ' GraphicsUnit.Point makes newSize a point size regardless of the unit the base
                ' font was created with.
                newFont = New Font(newName, newSize, newStyle, GraphicsUnit.Point)

                Return newFont

            Catch

            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Compares the raw settings of two instances without a base font, so Default and an
        ''' explicit value equal to some base never match here. Nothing is equal only to an instance
        ''' with nothing to serialize, which includes its tag.
        ''' </summary>
        Friend Function IsSameFont(ByVal other As FontData) As Boolean

            If other Is Nothing Then
                Return Me.ShouldSerialize() = False
            End If

            ' Names are compared case-insensitively in the current culture. String.Compare orders
            ' Nothing before every string, so a Nothing name and an empty name count as different
            ' here.
            Return _bold = other._bold AndAlso _
                _italic = other._italic AndAlso _
                _sizeInPoints = other._sizeInPoints AndAlso _
                _strikeout = other._strikeout AndAlso _
                _underline = other._underline AndAlso _
                (String.Compare(_name, other._name, True, System.Globalization.CultureInfo.CurrentCulture) = 0)
        End Function

        ''' <summary>
        ''' Same as the scaled overload with a factor of 1.
        ''' </summary>
        Friend Function IsSameFont(ByVal baseFont As Font, ByVal testFont As Font) As Boolean
            Return Me.IsSameFont(baseFont, testFont, 1)
        End Function

        ''' <summary>
        ''' Two instances count as the same when every property resolves to the same effective value
        ''' under baseFont, with Default taking the base value. A property is checked further only
        ''' when the raw values differ: each explicit side must then equal the base value. For
        ''' example, _bold Default and other.Bold True match only on a bold base.
        ''' </summary>
        Friend Function IsSameFont(ByVal baseFont As Font, ByVal other As FontData) As Boolean


            ' examine the bold

            If _bold <> other.Bold Then


                If _bold <> DefaultableBoolean.Default AndAlso _
                    IsTrue(_bold) <> baseFont.Bold Then


                    Return False
                End If

                If other.Bold <> DefaultableBoolean.Default AndAlso _
                    IsTrue(other.Bold) <> baseFont.Bold Then

                    Return False
                End If
            End If

            ' examine the italic

            If _italic <> other.Italic Then

                If _italic <> DefaultableBoolean.Default AndAlso _
                    IsTrue(_italic) <> baseFont.Italic Then

                    Return False
                End If

                If other.Italic <> DefaultableBoolean.Default AndAlso _
                    IsTrue(other.Italic) <> baseFont.Italic Then

                    Return False
                End If
            End If

            ' Examine the StrikeOut

            If _strikeout <> other.Strikeout Then

                If _strikeout <> DefaultableBoolean.Default AndAlso _
                    IsTrue(_strikeout) <> baseFont.Strikeout Then

                    Return False
                End If

                If other.Strikeout <> DefaultableBoolean.Default AndAlso _
                    IsTrue(other.Strikeout) <> baseFont.Strikeout Then

                    Return False
                End If
            End If

            ' examine the underline

            If _underline <> other.Underline Then

                If _underline <> DefaultableBoolean.Default AndAlso _
                    IsTrue(_underline) <> baseFont.Underline Then

                    Return False
                End If

                If other.Underline <> DefaultableBoolean.Default AndAlso _
                    IsTrue(other._underline) <> baseFont.Underline Then

                    Return False
                End If
            End If

            ' examine the sizeinpoints

            If _sizeInPoints <> other._sizeInPoints Then


                ' A size of zero or less counts as unset here. Sizes are compared to the base size
                ' without any scaling factor.
                If _sizeInPoints > 0 AndAlso _sizeInPoints <> baseFont.SizeInPoints Then

                    Return False
                End If

                If other._sizeInPoints > 0 AndAlso other._sizeInPoints <> baseFont.SizeInPoints Then

                    Return False
                End If
            End If

            ' examine the font name

            If 0 <> String.Compare(If(_name Is Nothing, String.Empty, _name), _
                If(other._name Is Nothing, String.Empty, other._name), _
                True, _
                System.Globalization.CultureInfo.CurrentCulture) Then

                If Not (_name Is Nothing) AndAlso _name.Length > 0 AndAlso (0 <> String.Compare(_name, baseFont.Name, True, System.Globalization.CultureInfo.CurrentCulture)) Then
                    Return False
                End If

                If Not (other._name Is Nothing) AndAlso other._name.Length > 0 AndAlso (0 <> String.Compare(other._name, baseFont.Name, True, System.Globalization.CultureInfo.CurrentCulture)) Then
                    Return False
                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' Tests whether testFont is exactly what the overrides imply for baseFont. An explicit
        ''' style must match testFont, and a Default style must match between base and test. The
        ''' size and name follow the same rule.
        ''' </summary>
        Friend Function IsSameFont(ByVal baseFont As Font, ByVal testFont As Font, ByVal scalingFactor As Single) As Boolean

            If Me._bold = DefaultableBoolean.Default Then
                If baseFont.Bold <> testFont.Bold Then
                    Return False
                End If
            Else
                If IsTrue(Me._bold) <> testFont.Bold Then
                    Return False
                End If
            End If

            If Me._italic = DefaultableBoolean.Default Then
                If baseFont.Italic <> testFont.Italic Then
                    Return False
                End If
            Else
                If IsTrue(Me._italic) <> testFont.Italic Then
                    Return False
                End If
            End If

            If Me._strikeout = DefaultableBoolean.Default Then
                If baseFont.Strikeout <> testFont.Strikeout Then
                    Return False
                End If
            Else
                If IsTrue(Me._strikeout) <> testFont.Strikeout Then
                    Return False
                End If
            End If

            If Me._underline = DefaultableBoolean.Default Then
                If baseFont.Underline <> testFont.Underline Then
                    Return False
                End If
            Else
                If IsTrue(Me._underline) <> testFont.Underline Then
                    Return False
                End If
            End If

            ' Float equality is exact. For example, size 10 with factor 1.2 requires
            ' testFont.SizeInPoints to equal the computed Single product exactly.
            If Me._sizeInPoints * scalingFactor > 0 Then

                If (Me._sizeInPoints * scalingFactor) <> testFont.SizeInPoints Then
                    Return False
                End If
            Else
                If baseFont.SizeInPoints <> testFont.SizeInPoints Then
                    Return False
                End If
            End If

            ' An explicit name is compared with VB's <> operator, not with the culture-aware
            ' case-insensitive compare used by the other IsSameFont overloads.
            If Not (Me._name Is Nothing) AndAlso Me._name.Length > 0 Then

                If Me._name <> testFont.Name Then
                    Return False
                End If
            Else
                If testFont.Name <> baseFont.Name Then
                    Return False
                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' Produces "Default" when nothing is set, otherwise a comma-separated list in the order
        ''' name, size, bold, italic, underline, strikeout. For example, Arial at 10 with bold True
        ''' and underline False gives "Arial, 10pt, Bold=True, Underline=False". When only the tag
        ''' is set, the result is an empty string.
        ''' </summary>
        Public Overrides Function ToString() As String

            If Not Me.ShouldSerialize Then
                Return DefaultAsString
            End If

            ' A Nothing name gives an empty builder; 100 is only the starting capacity.
            Dim builder As StringBuilder = New StringBuilder(_name, 100)

            Dim needsTrailingComma As Boolean = (Not (_name Is Nothing OrElse _name.Length <= 0))

            If _sizeInPoints > 0 Then
                Me.AppendSeparatorHelper(builder, needsTrailingComma)
                ' Single is appended with the current culture's formatting, so a fractional size
                ' uses that culture's decimal separator.
                builder.Append(_sizeInPoints)
                builder.Append("pt")
                needsTrailingComma = True
            End If

            If Me._bold <> DefaultableBoolean.Default Then
                AppendSeparatorHelper(builder, needsTrailingComma)
                builder.Append("Bold=")
                ' IsTrue(...).ToString() yields "True" or "False", since Default entries were
                ' excluded above.
                builder.Append(Me.IsTrue(_bold).ToString())
                needsTrailingComma = True
            End If

            If Me.Italic <> DefaultableBoolean.Default Then
                AppendSeparatorHelper(builder, needsTrailingComma)
                builder.Append("Italic=")
                builder.Append(Me.IsTrue(_italic).ToString())
                needsTrailingComma = True
            End If

            If Me._underline <> DefaultableBoolean.Default Then
                AppendSeparatorHelper(builder, needsTrailingComma)
                builder.Append("Underline=")
                builder.Append(Me.IsTrue(_underline).ToString())
                needsTrailingComma = True
            End If

            If Me._strikeout <> DefaultableBoolean.Default Then
                AppendSeparatorHelper(builder, needsTrailingComma)
                builder.Append("Strikeout=")
                builder.Append(Me.IsTrue(Me._strikeout).ToString())
                needsTrailingComma = True
            End If

            Return builder.ToString()
        End Function

        ''' <summary>
        ''' Writes ", " only when something was appended before, and clears the ByRef flag; each
        ''' caller sets the flag back to True after appending its own item.
        ''' </summary>
        Private Sub AppendSeparatorHelper(ByVal sb As StringBuilder, ByRef needsTrailingComma As Boolean)
            If needsTrailingComma Then
                sb.Append(", ")
                needsTrailingComma = False
            End If
        End Sub

#End Region ' Public Methods 

#Region " Private Methods "

        ''' <summary>
        ''' Same as the scaled overload with a factor of 1.
        ''' </summary>
        Friend Function IsFontDifferentThanBase(ByVal baseFont As Font) As Boolean
            Return Me.IsFontDifferentThanBase(baseFont, 1)
        End Function

        ''' <summary>
        ''' Returns True as soon as any explicit override differs from the base font; Default styles
        ''' and unset name or size never count. For example, size 12 with factor 0.75 on a 9pt base
        ''' gives 9, so the size alone is not a difference. The name uses VB's &lt;&gt; operator
        ''' here.
        ''' </summary>
        Friend Function IsFontDifferentThanBase(ByVal baseFont As Font, ByVal scalingFactor As Single) As Boolean

            If Not (Me._name Is Nothing) AndAlso Me._name.Length > 0 _
                AndAlso (Me._name <> baseFont.Name) Then

                Return True
            End If

            If Me._sizeInPoints * scalingFactor > 0 AndAlso Me._sizeInPoints * scalingFactor <> baseFont.SizeInPoints Then
                Return True
            End If

            If Me._bold <> DefaultableBoolean.Default AndAlso baseFont.Bold <> Me.IsTrue(Me._bold) Then
                Return True
            End If

            If Me._italic <> DefaultableBoolean.Default AndAlso baseFont.Italic <> Me.IsTrue(Me._italic) Then
                Return True
            End If

            If _strikeout <> DefaultableBoolean.Default AndAlso baseFont.Strikeout <> Me.IsTrue(_strikeout) Then
                Return True
            End If

            If Me._underline <> DefaultableBoolean.Default AndAlso baseFont.Underline <> Me.IsTrue(Me._underline) Then
                Return True
            End If

            Return False
        End Function 'IsFontDifferentThanBase


        ''' <summary>
        ''' Both Default and False map to False, so callers check for Default first wherever it has
        ''' to fall back to the base font.
        ''' </summary>
        Private Function IsTrue(ByVal value As DefaultableBoolean) As Boolean
            Return value = DefaultableBoolean.True
        End Function



        ''' <summary>
        ''' Fills only the values this instance leaves unset from source, so values already set here
        ''' always win; source must not be Nothing. No change notification is raised, but each mask
        ''' bit is recomputed from the resulting value.
        ''' </summary>
        Friend Sub Merge(ByVal source As FontData)
            If Not (source._name Is Nothing) AndAlso source._name.Length > 0 Then
                If Me._name Is Nothing OrElse Me._name.Length < 1 Then
                    Me._name = TryCast(source._name.Clone(), String)
                    MaintainNonDefaultFlags(AppearancePropFlags.FontName, False)
                End If
            End If

            ' Only exactly zero counts as unset here, so a negative size is kept; the source size
            ' is copied even when it is also zero.
            If Me._sizeInPoints = 0 Then
                Me._sizeInPoints = source._sizeInPoints
                MaintainNonDefaultFlags(AppearancePropFlags.FontSize, Me._sizeInPoints = 0)
            End If

            ' Copying Default from source leaves the field Default, and the mask bit is recomputed
            ' to stay clear.
            If Me._bold = DefaultableBoolean.Default Then
                Me._bold = source._bold
                MaintainNonDefaultFlags(AppearancePropFlags.FontBold, Me._bold = DefaultableBoolean.Default)
            End If

            If Me._italic = DefaultableBoolean.Default Then
                Me._italic = source._italic
                MaintainNonDefaultFlags(AppearancePropFlags.FontItalic, Me._italic = DefaultableBoolean.Default)
            End If

            If Me._strikeout = DefaultableBoolean.Default Then
                Me._strikeout = source._strikeout
                MaintainNonDefaultFlags(AppearancePropFlags.FontStrikeout, Me._strikeout = DefaultableBoolean.Default)
            End If

            If Me._underline = DefaultableBoolean.Default Then
                Me._underline = source._underline
                MaintainNonDefaultFlags(AppearancePropFlags.FontUnderline, Me._underline = DefaultableBoolean.Default)
            End If
        End Sub

#End Region ' Private Methods 

#Region " Public Properties "

        ''' <summary>
        ''' Returns or sets the font name. (Default: null)
        ''' </summary>
        <TypeConverter(GetType(System.Drawing.FontConverter.FontNameConverter)), _
        Editor(GetType(System.Drawing.Design.FontNameEditor), GetType(System.Drawing.Design.UITypeEditor)), _
        LocalizedDescription("LD_FontData_P_Name"), _
        NotifyParentProperty(True), _
        Localizable(True), _
        DefaultValue(CType(Nothing, String))> _
        Public Property Name() As String
            Get
                ' Returns the stored override, which may be Nothing or empty; it is not resolved
                ' against any base font.
                Return _name
            End Get
            Set(ByVal Value As String)
                ' Unlike the other setters this one raises the notification even when the value is
                ' unchanged; an empty string is flagged as default, like Nothing.
                _name = Value
                MaintainNonDefaultFlags(AppearancePropFlags.FontName, Value Is Nothing OrElse Value.Length = 0)
                NotifyPropChange(FontDataPropIds.Name)
            End Set
        End Property

        ''' <summary>
        ''' Returns or sets the font size in points which is used to specify the font (Default: 0)
        ''' </summary>
        ''' <remarks>This property is type Single to allow for fractional point values.
        ''' For displaying text, Windows will round this point value to its nearest pixel value.
        ''' This can be smaller for a display with a low resolution.</remarks>
        <LocalizedDescription("LD_FontData_P_SizeInPoints"), _
        NotifyParentProperty(True), _
        Localizable(True), _
        DefaultValue(CType(0, Single))> _
        Public Property SizeInPoints() As Single
            Get
                Return _sizeInPoints
            End Get
            Set(ByVal Value As Single)
                ' Assigning the current value does nothing, so no notification is raised.
                If _sizeInPoints <> Value Then
                    _sizeInPoints = Value
                    MaintainNonDefaultFlags(AppearancePropFlags.FontSize, Value = 0)
                    NotifyPropChange(FontDataPropIds.SizeInPoints)
                End If
            End Set
        End Property


        ''' <summary>
        ''' Returns or sets the value (Default: Default)
        ''' </summary>
        <LocalizedDescription("LD_FontData_P_Bold"), _
        NotifyParentProperty(True), DefaultValue(DefaultableBoolean.Default), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property Bold() As DefaultableBoolean
            Get
                Return _bold
            End Get
            Set(ByVal Value As DefaultableBoolean)
                ' The change check comes before validation, so assigning the current value never
                ' reaches Enum.IsDefined.
                If Me._bold <> Value Then

                    ' Rejects integers cast to DefaultableBoolean that are not defined members,
                    ' before any state changes.
                    If Not [Enum].IsDefined(GetType(DefaultableBoolean), Value) Then
                        Throw New ArgumentException
                    End If

                    _bold = Value
                    MaintainNonDefaultFlags(AppearancePropFlags.FontBold, Value = DefaultableBoolean.Default)
                    NotifyPropChange(FontDataPropIds.Bold)
                End If
            End Set
        End Property


        ''' <summary>
        ''' Returns or sets the value (Default: Default)
        ''' </summary>
        <LocalizedDescription("LD_FontData_P_Italic"), _
        NotifyParentProperty(True), _
        DefaultValue(DefaultableBoolean.Default), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property Italic() As DefaultableBoolean
            Get
                Return _italic
            End Get
            Set(ByVal Value As DefaultableBoolean)
                If _italic <> Value Then

                    If Not [Enum].IsDefined(GetType(DefaultableBoolean), Value) Then
                        Throw New ArgumentException
                    End If

                    _italic = Value
                    MaintainNonDefaultFlags(AppearancePropFlags.FontItalic, Value = DefaultableBoolean.Default)
                    NotifyPropChange(FontDataPropIds.Italic)
                End If
            End Set
        End Property


        ''' <summary>
        ''' Returns or sets the value (Default: Default)
        ''' </summary>
        <LocalizedDescription("LD_FontData_P_Strikeout"), _
        NotifyParentProperty(True), _
        DefaultValue(DefaultableBoolean.Default), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property Strikeout() As DefaultableBoolean
            Get
                Return _strikeout
            End Get
            Set(ByVal Value As DefaultableBoolean)
                If _strikeout <> Value Then

                    If Not [Enum].IsDefined(GetType(DefaultableBoolean), Value) Then
                        Throw New ArgumentException
                    End If

                    _strikeout = Value
                    MaintainNonDefaultFlags(AppearancePropFlags.FontStrikeout, Value = DefaultableBoolean.Default)
                    NotifyPropChange(FontDataPropIds.Strikeout)
                End If
            End Set
        End Property


        ''' <summary>
        ''' Returns or sets the value (Default: Default)
        ''' </summary>
        <LocalizedDescription("LD_FontData_P_Underline"), _
        NotifyParentProperty(True), _
        DefaultValue(DefaultableBoolean.Default), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property Underline() As DefaultableBoolean
            Get
                Return _underline
            End Get
            Set(ByVal Value As DefaultableBoolean)
                If _underline <> Value Then

                    If Not [Enum].IsDefined(GetType(DefaultableBoolean), Value) Then
                        Throw New ArgumentException
                    End If

                    _underline = Value
                    MaintainNonDefaultFlags(AppearancePropFlags.FontUnderline, Value = DefaultableBoolean.Default)
                    NotifyPropChange(FontDataPropIds.Underline)
                End If
            End Set
        End Property

        ''' <summary>
        ''' String form of Bold, hidden from the designer. It is marked Localizable and defaults to
        ''' "Default", while Bold itself has hidden designer serialization. Setting it goes through
        ''' the Bold setter, so validation, mask upkeep and notification apply.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never), Localizable(True), _
        DefaultValue(DefaultAsString), Browsable(False)> _
        Public Property BoldAsString() As String
            Get
                Return DefaultableBooleanToString(Me._bold)
            End Get
            Set(ByVal Value As String)
                Me.Bold = StringToDefaultableBoolean(Value)
            End Set
        End Property

        ''' <summary>
        ''' Same string form as BoldAsString, for Italic.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never), Localizable(True), _
        DefaultValue(DefaultAsString), Browsable(False)> _
        Public Property ItalicAsString() As String
            Get
                Return DefaultableBooleanToString(Me._italic)
            End Get
            Set(ByVal Value As String)
                Me.Italic = StringToDefaultableBoolean(Value)
            End Set
        End Property

        ''' <summary>
        ''' Same string form as BoldAsString, for Strikeout.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never), Localizable(True), _
        DefaultValue(DefaultAsString), Browsable(False)> _
        Public Property StrikeoutAsString() As String
            Get
                Return DefaultableBooleanToString(Me._strikeout)
            End Get
            Set(ByVal value As String)
                Me.Strikeout = StringToDefaultableBoolean(value)
            End Set
        End Property


        ''' <summary>
        ''' Same string form as BoldAsString, for Underline.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never), Localizable(True), _
        DefaultValue(DefaultAsString), Browsable(False)> _
        Public Property UnderlineAsString() As String
            Get
                Return DefaultableBooleanToString(Me._underline)
            End Get
            Set(ByVal Value As String)
                Me.Underline = StringToDefaultableBoolean(Value)
            End Set
        End Property

#End Region ' Public Properties 

#Region " Private Helper Methods"

        ''' <summary>
        ''' Maps each member to its text constant; a value outside the three members, possible only
        ''' when a field was not set through a validating setter, also gives "Default".
        ''' </summary>
        Private Shared Function DefaultableBooleanToString(ByVal value As DefaultableBoolean) As String

            Select Case value
                Case DefaultableBoolean.Default
                    Return DefaultAsString

                Case DefaultableBoolean.False
                    Return FalseAsString

                Case DefaultableBoolean.True
                    Return TrueAsString
            End Select

            Return DefaultAsString
        End Function

        ''' <summary>
        ''' Only the first non-blank character matters, ignoring case: " true", "T" and "tomato"
        ''' give True, "F" and "False" give False. Nothing, blank text and anything else, such as
        ''' "Yes", give Default.
        ''' </summary>
        Private Shared Function StringToDefaultableBoolean(ByVal value As String) As DefaultableBoolean

            If Not (value Is Nothing) Then

                Dim trimmed As String = value.Trim()

                If trimmed.Length > 0 Then

                    Select Case trimmed.Chars(0)

                        Case "T"c, "t"c
                            Return DefaultableBoolean.True

                        Case "F"c, "f"c
                            Return DefaultableBoolean.False
                    End Select
                End If
            End If

            Return DefaultableBoolean.Default
        End Function

#End Region

#Region " Public Methods"

        ''' <summary>
        ''' Creates a copy of this instance of FontData
        ''' </summary>
        Friend Function Clone() As FontData

            ' Values are copied through the public setters, so the new instance raises its own
            ' change notifications; the tag is not copied.
            Dim copy As New FontData

            copy.Bold = Me.Bold
            copy.Italic = Me.Italic
            copy.Name = Me.Name
            copy.SizeInPoints = Me.SizeInPoints
            copy.Strikeout = Me.Strikeout
            copy.Underline = Me.Underline
            ' Copying the mask last overwrites what the setters computed on the copy.
            copy._nonDefaultSettings = Me._nonDefaultSettings
            Return copy

        End Function

        ''' <summary>
        ''' Read-only view of the mask, hidden from the designer and from serialization.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property NonDefaultSettings() As AppearancePropFlags
            Get
                Return Me._nonDefaultSettings
            End Get
        End Property

        ''' <summary>
        ''' Sets or clears only the given bit and leaves the others alone. For example, a mask of
        ''' FontBold|FontSize cleared for FontSize becomes FontBold.
        ''' </summary>
        Private Sub MaintainNonDefaultFlags(ByVal propFlag As AppearancePropFlags, ByVal isDefault As Boolean)
            If isDefault Then
                Me._nonDefaultSettings = Me._nonDefaultSettings And (Not propFlag)
            Else
                Me._nonDefaultSettings = Me._nonDefaultSettings Or propFlag
            End If
        End Sub

        ''' <summary>
        ''' False until AddInvalidFontFamily has created the list on the current thread.
        ''' </summary>
        Private Shared Function IsInvalidFontFamily(ByVal familyName As String) As Boolean
            Return _invalidFontList IsNot Nothing AndAlso _invalidFontList.Contains(familyName)
        End Function

        ''' <summary>
        ''' Creates the list on first use and skips duplicates. StringCollection.Contains is
        ''' case-sensitive, so names that differ only in case are stored separately.
        ''' </summary>
        Private Shared Sub AddInvalidFontFamily(ByVal familyName As String)
            If _invalidFontList Is Nothing Then
                _invalidFontList = New StringCollection()
            End If

            If Not _invalidFontList.Contains(familyName) Then
                _invalidFontList.Add(familyName)
            End If
        End Sub

        ''' <summary>
        ''' ThreadStatic gives each thread its own list, so no locking is used. A ThreadStatic
        ''' initializer runs on one thread only, which is why the list is created lazily. Entries
        ''' are never removed, so a family installed later is still skipped on that thread.
        ''' </summary>
        <ThreadStatic()> _
        Private Shared _invalidFontList As StringCollection = Nothing

#End Region

    End Class


End Namespace
