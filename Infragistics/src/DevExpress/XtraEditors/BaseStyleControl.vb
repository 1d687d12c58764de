' Provides an abstract styled control base that keeps its colors and font in a ViewStyle object
' instead of in the control itself. The constructor builds one ViewStyle per entry returned by
' GetStyleDefaults, lets OnStyleCreated keep the entry at index zero as the control's own style,
' and then asks derived classes for their painter and view info. Each created style, and any style
' later assigned through Style, has its Changed event routed to OnStyleChanged, which calls
' OnPropertiesChanged. While a StyleController is set, Style and the BackColor, ForeColor and Font
' overrides read and write the controller's style instead of the local one.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraEditors.Drawing

Namespace DevExpress.XtraEditors
    ''' <summary>
    ''' The base class for the styled controls, whose presentation can be customized via the 'Style' property.
    ''' </summary>
    Public MustInherit Class BaseStyleControl
        Inherits BaseControl

        ''' <summary>
        ''' Index of the control's own style within the array from GetStyleDefaults, used by
        ''' OnStyleCreated and ShouldSerializeStyle.
        ''' </summary>
        Const constStyle As Integer = 0
        Dim fViewInfo As BaseStyleControlViewInfo
        Dim fPainter As BaseControlPainter
        '''<summary>
        ''' Creates a new instance of the BaseStyleControl class.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            ' Painting happens only in WM_PAINT into an off-screen buffer, which reduces flicker.
            SetStyle(ControlStyles.DoubleBuffer Or ControlStyles.AllPaintingInWmPaint, True)
            ' CreateStyles runs first, so fStyle is already assigned when CreatePainter and
            ' CreateViewInfo run; all three reach derived overrides before any derived constructor
            ' body executes.
            CreateStyles()
            fPainter = CreatePainter()
            fViewInfo = CreateViewInfo()
        End Sub
        '''<summary>
        ''' Disposes the BaseStyleControl instance and all its 
        ''' resources.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            MyBase.Dispose(disposing)
        End Sub
        Protected MustOverride Function CreatePainter() As BaseControlPainter
        Protected MustOverride Function CreateViewInfo() As BaseStyleControlViewInfo

        Protected Friend Overrides ReadOnly Property Painter() As BaseControlPainter
            Get
                Return fPainter
            End Get
        End Property
        Protected Friend Overrides ReadOnly Property ViewInfo() As BaseControlViewInfo
            Get
                Return fViewInfo
            End Get
        End Property

        ''' <summary>
        ''' Local style, replaced through the Style setter and ignored by the Style getter while a
        ''' StyleController is set.
        ''' </summary>
        Protected fStyle As ViewStyle

        Private Function ShouldSerializeStyle() As Boolean
            ' The designer persists Style only without a StyleController and only when the current
            ' style differs field by field from a fresh default built from index zero, for example
            ' after BackColor is changed from the system Control color.
            Return StyleController Is Nothing AndAlso Not CreateStyleFromDefault(BaseStyleControl.constStyle).IsFieldsEqualTo(Style)
        End Function

        <Description("Gets or set the style used to display the control's contents."), Category("Appearance"), TypeConverter(GetType(ExpandableObjectConverter)), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Overridable Property Style() As ViewStyle
            Get
                If StyleController IsNot Nothing Then Return StyleController.Style
                Return fStyle
            End Get
            Set(ByVal value As ViewStyle)
                ' A Nothing value is ignored, and because the check uses Style rather than fStyle,
                ' assigning the controller's current style is also a no-op while a controller is
                ' set.
                If value Is Nothing OrElse Style Is value Then Return
                ' The old local style is detached before the swap so its later changes stop
                ' refreshing this control; the new one is attached and one change notification is
                ' raised at once.
                RemoveHandler fStyle.Changed, AddressOf OnStyleChanged
                fStyle = value
                AddHandler fStyle.Changed, AddressOf OnStyleChanged
                OnStyleChanged(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>
        ''' Builds a ViewStyle from defaults entry n without attaching a Changed handler; the shown
        ''' caller uses it only for comparison.
        ''' </summary>
        Protected Overridable Function CreateStyleFromDefault(ByVal n As Integer) As ViewStyle
            Dim defaults As StyleDefaults() = GetStyleDefaults()
            Dim rv As ViewStyle = CreateViewStyle(defaults(n).Name)
            defaults(n).AssignTo(rv)
            Return rv
        End Function

        Protected Overridable Function CreateViewStyle(ByVal name As String) As ViewStyle
            Return New ViewStyle(name)
        End Function
        Protected Sub CreateStyles()
            Dim defaults As StyleDefaults() = GetStyleDefaults()
            ' An empty defaults array creates no styles and leaves fStyle Nothing.
            For i As Integer = 0 To defaults.Length - 1
                Dim css As ViewStyle = CreateViewStyle(defaults(i).Name)
                defaults(i).AssignTo(css)
                ' Derived classes can override OnStyleCreated to keep styles at indexes other than
                ' zero; the Changed handler is attached after this call.
                OnStyleCreated(css, i)
                AddHandler css.Changed, AddressOf OnStyleChanged
            Next i
        End Sub
        Protected Overridable Sub OnStyleCreated(ByVal style As ViewStyle, ByVal index As Integer)
            If index = BaseStyleControl.constStyle Then fStyle = style
        End Sub
        Protected Overridable Function GetStyleDefaults() As StyleDefaults()
            ' The single entry at index zero uses system control text on the system control
            ' background, centered horizontally and vertically.
            Dim styleDefault As StyleDefaults() = New StyleDefaults() {New StyleDefaults("ControlStyle", System.Drawing.SystemColors.ControlText, System.Drawing.SystemColors.Control, DevExpress.Utils.HorzAlignment.Center, DevExpress.Utils.VertAlignment.Center, DevExpress.Utils.StyleOptions.StyleEnabled, False, False, True, "")}
            Return styleDefault
        End Function
        Protected Overridable Sub OnStyleChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Any change to a watched style is forwarded to the base control's
            ' OnPropertiesChanged.
            OnPropertiesChanged()
        End Sub

        ''' <summary>
        ''' Hidden from serialization because the value lives in Style, which is persisted instead.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Description("Gets or sets the background color of the control's client region.")> _
        Public Overrides Property BackColor() As Color
            Get
                Return Style.BackColor
            End Get
            Set(ByVal value As Color)
                Style.BackColor = value
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Description("Gets or sets the control's foreground color.")> _
        Public Overrides Property ForeColor() As Color
            Get
                Return Style.ForeColor
            End Get
            Set(ByVal value As Color)
                Style.ForeColor = value
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Description("Gets or sets the font used to display the control's content.")> _
        Public Overrides Property Font() As Font
            Get
                Return Style.Font
            End Get
            Set(ByVal value As Font)
                Style.Font = value
            End Set
        End Property
    End Class
End Namespace
