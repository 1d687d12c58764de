' Stand-in for the other vendor's utility classes that Infragistics' DevExpress files use (DevExpress.Utils: the
' alignment and style option enums, ViewStyle, the fonts, colours and alignment an element is drawn with,
' StyleDefaults, a style's initial values, KeyShortcut, ICaptionSupport, the ImageList attribute). Written from
' the callers in Infragistics' DevExpress folder.
Imports System.ComponentModel

Namespace DevExpress.Utils

    Public Enum HorzAlignment
        [Default] = 0
        Near = 1
        Center = 2
        Far = 3
    End Enum

    Public Enum VertAlignment
        [Default] = 0
        Top = 1
        Center = 2
        Bottom = 3
    End Enum

    <Flags()> _
    Public Enum StyleOptions
        None = 0
        StyleEnabled = 1
        UseBackColor = 2
        UseForeColor = 4
        UseFont = 8
    End Enum

    ''' <summary>A named set of the colours, font and alignment an element is drawn with; Changed follows each change.</summary>
    Partial Public Class ViewStyle
        Public Shared ReadOnly DefaultStyleOptions As StyleOptions = StyleOptions.StyleEnabled

        Private _name As String = String.Empty
        Private _backColor As Color = Color.Empty
        Private _foreColor As Color = Color.Empty
        Private _font As Font
        Private _hAlignment As HorzAlignment = HorzAlignment.Default
        Private _vAlignment As VertAlignment = VertAlignment.Center
        Private _options As StyleOptions = DefaultStyleOptions
        Private _realParent As ViewStyle

        Public Event Changed As EventHandler

        Public Sub New()
        End Sub

        Public Sub New(ByVal name As String)
            _name = name
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return _name
            End Get
        End Property

        Public Property BackColor() As Color
            Get
                Return _backColor
            End Get
            Set(ByVal value As Color)
                If _backColor = value Then Return
                _backColor = value
                OnChanged()
            End Set
        End Property

        Public Property ForeColor() As Color
            Get
                Return _foreColor
            End Get
            Set(ByVal value As Color)
                If _foreColor = value Then Return
                _foreColor = value
                OnChanged()
            End Set
        End Property

        Public Property Font() As Font
            Get
                Return If(_font, Control.DefaultFont)
            End Get
            Set(ByVal value As Font)
                If _font Is value Then Return
                _font = value
                OnChanged()
            End Set
        End Property

        Public Property HAlignment() As HorzAlignment
            Get
                Return _hAlignment
            End Get
            Set(ByVal value As HorzAlignment)
                If _hAlignment = value Then Return
                _hAlignment = value
                OnChanged()
            End Set
        End Property

        Public Property VAlignment() As VertAlignment
            Get
                Return _vAlignment
            End Get
            Set(ByVal value As VertAlignment)
                If _vAlignment = value Then Return
                _vAlignment = value
                OnChanged()
            End Set
        End Property

        Public Property Options() As StyleOptions
            Get
                Return _options
            End Get
            Set(ByVal value As StyleOptions)
                _options = value
                OnChanged()
            End Set
        End Property

        ''' <summary>The style this one was copied from, if any.</summary>
        Public Property RealParent() As ViewStyle
            Get
                Return _realParent
            End Get
            Set(ByVal value As ViewStyle)
                _realParent = value
            End Set
        End Property

        Public Overridable ReadOnly Property DefaultHorzAlignment() As HorzAlignment
            Get
                Return If(_hAlignment = HorzAlignment.Default, HorzAlignment.Near, _hAlignment)
            End Get
        End Property

        Public ReadOnly Property BackBrush() As Brush
            Get
                Return New SolidBrush(If(_backColor.IsEmpty, SystemColors.Window, _backColor))
            End Get
        End Property

        Public ReadOnly Property ForeBrush() As Brush
            Get
                Return New SolidBrush(If(_foreColor.IsEmpty, SystemColors.WindowText, _foreColor))
            End Get
        End Property

        Public ReadOnly Property BackPen() As Pen
            Get
                Return New Pen(If(_backColor.IsEmpty, SystemColors.Window, _backColor))
            End Get
        End Property

        ''' <summary>The string format of the style's alignment.</summary>
        Public ReadOnly Property StrFormat() As StringFormat
            Get
                Dim sf As New StringFormat()
                sf.Alignment = HorzAlignmentToStringAlignment(DefaultHorzAlignment)
                sf.LineAlignment = If(_vAlignment = VertAlignment.Top, StringAlignment.Near, If(_vAlignment = VertAlignment.Bottom, StringAlignment.Far, StringAlignment.Center))
                sf.FormatFlags = StringFormatFlags.NoWrap
                sf.Trimming = StringTrimming.EllipsisCharacter
                Return sf
            End Get
        End Property

        Public Function HorzAlignmentToStringAlignment(ByVal alignment As HorzAlignment) As StringAlignment
            Select Case alignment
                Case HorzAlignment.Center
                    Return StringAlignment.Center
                Case HorzAlignment.Far
                    Return StringAlignment.Far
                Case Else
                    Return StringAlignment.Near
            End Select
        End Function

        Public Sub Assign(ByVal source As ViewStyle)
            If source Is Nothing Then Return
            _backColor = source._backColor
            _foreColor = source._foreColor
            _font = source._font
            _hAlignment = source._hAlignment
            _vAlignment = source._vAlignment
            _options = source._options
            _realParent = source
            OnChanged()
        End Sub

        Public Sub Reset()
            _backColor = Color.Empty
            _foreColor = Color.Empty
            _font = Nothing
            _hAlignment = HorzAlignment.Default
            _vAlignment = VertAlignment.Center
            _options = DefaultStyleOptions
            OnChanged()
        End Sub

        Public Function IsFieldsEqualTo(ByVal style As ViewStyle) As Boolean
            If style Is Nothing Then Return False
            Return _backColor = style._backColor AndAlso _foreColor = style._foreColor AndAlso Object.Equals(_font, style._font) _
                AndAlso _hAlignment = style._hAlignment AndAlso _vAlignment = style._vAlignment AndAlso _options = style._options
        End Function

        Public Sub FillRectangle(ByVal g As Graphics, ByVal bounds As Rectangle)
            Using brush As Brush = BackBrush
                g.FillRectangle(brush, bounds)
            End Using
        End Sub

        Public Sub FillRectangle(ByVal cache As DevExpress.Utils.Drawing.GraphicsCache, ByVal bounds As Rectangle)
            FillRectangle(cache.Graphics, bounds)
        End Sub

        Public Sub DrawString(ByVal g As Graphics, ByVal text As String, ByVal bounds As Rectangle)
            Using brush As Brush = ForeBrush
                DrawString(g, text, bounds, Font, brush, StrFormat)
            End Using
        End Sub

        Public Sub DrawString(ByVal g As Graphics, ByVal text As String, ByVal bounds As Rectangle, ByVal font As Font, ByVal brush As Brush)
            DrawString(g, text, bounds, font, brush, StrFormat)
        End Sub

        Public Sub DrawString(ByVal g As Graphics, ByVal text As String, ByVal bounds As Rectangle, ByVal font As Font, ByVal brush As Brush, ByVal format As StringFormat)
            g.DrawString(text, font, brush, bounds, format)
        End Sub

        Public Sub DrawString(ByVal cache As DevExpress.Utils.Drawing.GraphicsCache, ByVal text As String, ByVal bounds As Rectangle, ByVal brush As Brush)
            DrawString(cache.Graphics, text, bounds, Font, brush, StrFormat)
        End Sub

        Public Sub DrawString(ByVal g As Graphics, ByVal text As String, ByVal bounds As Rectangle, ByVal brush As Brush)
            DrawString(g, text, bounds, Font, brush, StrFormat)
        End Sub

        Public Function CalcTextSize(ByVal g As Graphics, ByVal format As StringFormat, ByVal text As String, ByVal maxWidth As Integer) As SizeF
            If maxWidth > 0 Then Return g.MeasureString(text, Font, maxWidth, format)
            Return g.MeasureString(text, Font, New PointF(0, 0), format)
        End Function

        ''' <summary>The size of the text in the style's font, wrapped at maxWidth (0: no wrapping).</summary>
        Public Function CalcTextSize(ByVal g As Graphics, ByVal text As String, ByVal maxWidth As Integer) As SizeF
            If maxWidth > 0 Then Return g.MeasureString(text, Font, maxWidth, StrFormat)
            Return g.MeasureString(text, Font)
        End Function

        Protected Overridable Sub OnChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>A style's initial values, by the style's name.</summary>
    Public Class StyleDefaults
        Private _name As String
        Private _foreColor As Color
        Private _backColor As Color
        Private _hAlignment As HorzAlignment
        Private _vAlignment As VertAlignment
        Private _options As StyleOptions

        Public Sub New(ByVal name As String, ByVal foreColor As Color, ByVal backColor As Color, ByVal hAlignment As HorzAlignment, ByVal vAlignment As VertAlignment, ByVal options As StyleOptions, ByVal useParentBackColor As Boolean, ByVal useParentForeColor As Boolean, ByVal useParentFont As Boolean, ByVal parentName As String)
            _name = name
            _foreColor = foreColor
            _backColor = backColor
            _hAlignment = hAlignment
            _vAlignment = vAlignment
            _options = options
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return _name
            End Get
        End Property

        Public Property HAlignment() As HorzAlignment
            Get
                Return _hAlignment
            End Get
            Set(ByVal value As HorzAlignment)
                _hAlignment = value
            End Set
        End Property

        Public Sub AssignTo(ByVal style As ViewStyle)
            style.ForeColor = _foreColor
            style.BackColor = _backColor
            style.HAlignment = _hAlignment
            style.VAlignment = _vAlignment
            style.Options = _options
        End Sub
    End Class

    Public Enum FormatType
        None = 0
        Numeric = 1
        DateTime = 2
        Custom = 3
    End Enum

    ''' <summary>How a value is shown as text: a format string for numbers or dates.</summary>
    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class FormatInfo
        Private _formatType As FormatType = FormatType.None
        Private _formatString As String = String.Empty

        Public Event Changed As EventHandler

        Public Property FormatType() As FormatType
            Get
                Return _formatType
            End Get
            Set(ByVal value As FormatType)
                If _formatType = value Then Return
                _formatType = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property FormatString() As String
            Get
                Return _formatString
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then value = String.Empty
                If _formatString = value Then Return
                _formatString = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Sub Assign(ByVal info As FormatInfo)
            If info Is Nothing Then Return
            _formatType = info._formatType
            _formatString = info._formatString
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        ''' <summary>The value as text in the format (Nothing and DBNull as empty text).</summary>
        Public Overridable Function GetDisplayText(ByVal value As Object) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return String.Empty
            If _formatType <> FormatType.None AndAlso _formatString.Length > 0 Then
                Dim formattable As IFormattable = TryCast(value, IFormattable)
                If formattable IsNot Nothing Then
                    If _formatString.Contains("{") Then Return String.Format(_formatString, value)
                    Return formattable.ToString(_formatString, Nothing)
                End If
            End If
            Return value.ToString()
        End Function
    End Class

    ''' <summary>A shortcut key.</summary>
    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class KeyShortcut
        Public Shared ReadOnly Empty As New KeyShortcut(Keys.None)
        Private _key As Keys

        Public Sub New(ByVal key As Keys)
            _key = key
        End Sub

        Public ReadOnly Property Key() As Keys
            Get
                Return _key
            End Get
        End Property

        Public ReadOnly Property IsExist() As Boolean
            Get
                Return _key <> Keys.None
            End Get
        End Property

        Public Shared Operator =(ByVal a As KeyShortcut, ByVal b As KeyShortcut) As Boolean
            If a Is Nothing OrElse b Is Nothing Then Return a Is b
            Return a._key = b._key
        End Operator

        Public Shared Operator <>(ByVal a As KeyShortcut, ByVal b As KeyShortcut) As Boolean
            Return Not (a = b)
        End Operator

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim other As KeyShortcut = TryCast(obj, KeyShortcut)
            Return other IsNot Nothing AndAlso other._key = _key
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return _key.GetHashCode()
        End Function

        Public Overrides Function ToString() As String
            If _key = Keys.None Then Return String.Empty
            Return New KeysConverter().ConvertToString(_key)
        End Function
    End Class

    ''' <summary>An object that has a caption to show.</summary>
    Public Interface ICaptionSupport
        ReadOnly Property Caption() As String
    End Interface

    ''' <summary>Names the property holding the image list a property's image index is in.</summary>
    <AttributeUsage(AttributeTargets.Property)> _
    Public Class ImageListAttribute
        Inherits Attribute
        Private _name As String

        Public Sub New(ByVal imageListPropertyName As String)
            _name = imageListPropertyName
        End Sub

        Public ReadOnly Property ImageListPropertyName() As String
            Get
                Return _name
            End Get
        End Property
    End Class

End Namespace

Namespace DevExpress.Utils.Design

    ''' <summary>Converts a collection for a property grid (shows its count).</summary>
    Public Class UniversalCollectionTypeConverter
        Inherits CollectionConverter
    End Class

End Namespace

Namespace DevExpress.Utils.Editors

    ''' <summary>Converts an object property for a property grid (expands it).</summary>
    Public Class ObjectEditorTypeConverter
        Inherits ExpandableObjectConverter
    End Class

End Namespace
