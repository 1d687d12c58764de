' Holds the progress bar settings: range, step, colors, title display, view style and direction.
' Each setter returns early when the value is unchanged and otherwise calls OnPropertiesChanged.
' Minimum and Maximum also tell the owning control to clamp its position again. ConvertValue and
' CheckValue turn any value into a position within the range, and the control and its view info
' both use them. Assign copies every setting inside BeginUpdate/EndUpdate.
#Region "Usings"
Imports DevExpress.XtraEditors.Controls
Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Security.Permissions
Imports System.Runtime.InteropServices

Imports DevExpress.Utils
Imports DevExpress.XtraEditors.ViewInfo
#End Region

Namespace DevExpress.XtraEditors.Repository

    Public Class RepositoryItemProgressBar
        Inherits RepositoryItem

        ''' <summary>
        ''' Returns the item itself, so code written against a control's Properties also works on
        ''' the item directly.
        ''' </summary>
        <Obsolete("You should remove the 'Properties.' string from the call!"), _
        EditorBrowsable(EditorBrowsableState.Never), _
        Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Shadows ReadOnly Property Properties() As RepositoryItemProgressBar
            Get
                Return Me
            End Get
        End Property

#Region "ctor & base methods"

        <Browsable(False)> _
        Public Overrides ReadOnly Property EditorTypeName() As String
            Get
                Return "ProgressBarControl"
            End Get
        End Property
        ''' <summary>
        ''' Outside loading, the setters keep _minimum &lt;= _maximum. Loading and Assign can bypass
        ''' that rule.
        ''' </summary>
        Private _minimum As Integer
        Private _maximum As Integer
        Private _step As Integer

        ''' <summary>
        ''' Defaults: range 0..100, step 10, both colors SystemColors.Highlight, percent view on,
        ''' broken style, horizontal.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            FAutoHeight = False
            _minimum = 0
            _maximum = 100
            _step = 10
            _startColor = SystemColors.Highlight
            _endColor = SystemColors.Highlight
            _showTitle = False
            _percentView = True
            _progressViewStyle = ProgressViewStyle.Broken
            _progressKind = ProgressKind.Horizontal
        End Sub

        ''' <summary>
        ''' Centers the text horizontally in the first style default.
        ''' </summary>
        Protected Overrides Function GetStyleDefaults() As StyleDefaults()
            Dim res As StyleDefaults() = MyBase.GetStyleDefaults()
            res(0).HAlignment = HorzAlignment.Center
            Return res
        End Function

        ''' <summary>
        ''' The base settings are copied even when the source is not a progress bar item. The fields
        ''' are copied directly, bypassing the setters, so no clamping or OnMinMaxChanged happens
        ''' here. EndUpdate runs even on the early Return.
        ''' </summary>
        Public Overrides Sub Assign(ByVal item As RepositoryItem)
            Dim source As RepositoryItemProgressBar = TryCast(item, RepositoryItemProgressBar)
            BeginUpdate()
            Try
                MyBase.Assign(item)
                If source Is Nothing Then
                    Return
                End If
                _endColor = source.EndColor
                _maximum = source.Maximum
                _minimum = source.Minimum
                _percentView = source.PercentView
                _progressKind = source.ProgressKind
                _progressViewStyle = source.ProgressViewStyle
                _showTitle = source.ShowTitle
                _startColor = source.StartColor
                _step = source.Step
            Finally
                EndUpdate()
            End Try
        End Sub

        ''' <summary>
        ''' Nothing when the item is not attached to a ProgressBarControl.
        ''' </summary>
        Protected ReadOnly Property OwnerEdit() As ProgressBarControl
            Get
                Return TryCast(MyBase.OwnerEdit, ProgressBarControl)
            End Get
        End Property
        ''' <summary>
        ''' The constructor sets FAutoHeight to False, which matches the DefaultValue here.
        ''' </summary>
        <Description("Gets or sets a value specifying whether the progress bar's height is changed according to the size of its contents."), DefaultValue(False)> _
        Public Overrides Property AutoHeight() As Boolean
            Get
                Return MyBase.AutoHeight
            End Get
            Set(ByVal value As Boolean)
                MyBase.AutoHeight = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Outside loading, a value above Maximum is lowered to it: with Maximum 100, setting 150
        ''' stores 100. While loading any value is accepted, because Maximum may not be read yet.
        ''' </summary>
        <RefreshProperties(RefreshProperties.All), Description("Gets or sets the control's minimum value."), DefaultValue(0)> _
        Public Property Minimum() As Integer
            Get
                Return _minimum
            End Get
            Set(ByVal value As Integer)
                If (Not IsLoading AndAlso value > Maximum) Then
                    value = Maximum
                End If
                If Minimum = value Then
                    Return
                End If
                _minimum = value
                OnMinMaxChanged()
                OnPropertiesChanged()
            End Set
        End Property

        ''' <summary>
        ''' Mirrors Minimum: outside loading, a value below Minimum is raised to it.
        ''' </summary>
        <RefreshProperties(RefreshProperties.All), Description("Gets or sets the control's maximum value."), DefaultValue(100)> _
        Public Property Maximum() As Integer
            Get
                Return _maximum
            End Get
            Set(ByVal value As Integer)
                If (Not IsLoading AndAlso value < Minimum) Then
                    value = Minimum
                End If
                If Maximum = value Then
                    Return
                End If
                _maximum = value
                OnMinMaxChanged()
                OnPropertiesChanged()
            End Set
        End Property

        ''' <summary>
        ''' Not validated; zero or negative steps are stored as given.
        ''' </summary>
        <Description("Gets or sets a value by which a call to the PerformStep method increases the control's current position."), DefaultValue(10)> _
        Public Property [Step]() As Integer
            Get
                Return _step
            End Get
            Set(ByVal value As Integer)
                If [Step] = value Then
                    Return
                End If
                _step = value
                OnPropertiesChanged()
            End Set
        End Property
        #Region "Color"

        Private _startColor As Color
        Private _endColor As Color
        ''' <summary>
        ''' Designer convention: the color is serialized only when it differs from the
        ''' SystemColors.Highlight default.
        ''' </summary>
        Private Function ShouldSerializeStartColor() As Boolean
            Return StartColor <> SystemColors.Highlight
        End Function

        <Description("Gets or sets the indicator's starting color.")> _
        Public Property StartColor() As Color
            Get
                Return _startColor
            End Get
            Set(ByVal value As Color)
                If StartColor = value Then
                    Return
                End If
                _startColor = value
                OnPropertiesChanged()
            End Set
        End Property

        Private Function ShouldSerializeEndColor() As Boolean
            Return EndColor <> SystemColors.Highlight
        End Function
        <Description("Gets or sets the indicator's gradient fill end color.")> _
        Public Property EndColor() As Color
            Get
                Return _endColor
            End Get
            Set(ByVal value As Color)
                If EndColor = value Then
                    Return
                End If
                _endColor = value
                OnPropertiesChanged()
            End Set
        End Property

        #End Region

        ''' <summary>
        ''' Turns the position text on or off. ProgressBarViewInfo.CalcContentSize also uses it to
        ''' decide whether the text size counts.
        ''' </summary>
        Private _showTitle As Boolean
        <Description("Gets or sets a value specifying whether the text representing the progress bar's current position is displayed."), DefaultValue(False)> _
        Public Property ShowTitle() As Boolean
            Get
                Return _showTitle
            End Get
            Set(ByVal value As Boolean)
                If ShowTitle = value Then
                    Return
                End If
                _showTitle = value
                OnPropertiesChanged()
            End Set
        End Property

        ''' <summary>
        ''' When True, the view info shows the fraction of the range as a percentage rather than the
        ''' raw position.
        ''' </summary>
        Private _percentView As Boolean
        <Description("Gets or sets a value specifying how the text representing the progress bar's current position is displayed."), DefaultValue(True)> _
        Public Property PercentView() As Boolean
            Get
                Return _percentView
            End Get
            Set(ByVal value As Boolean)
                If PercentView = value Then
                    Return
                End If
                _percentView = value
                OnPropertiesChanged()
            End Set
        End Property

        ''' <summary>
        ''' Broken is the default. The view info passes a Broken flag on to the painter.
        ''' </summary>
        Private _progressViewStyle As ProgressViewStyle

        <Description("Gets or sets a value specifying the indicator's appearance."), DefaultValue(ProgressViewStyle.Broken)> _
        Public Property ProgressViewStyle() As ProgressViewStyle
            Get
                Return _progressViewStyle
            End Get
            Set(ByVal value As ProgressViewStyle)
                If ProgressViewStyle = value Then
                    Return
                End If
                _progressViewStyle = value
                OnPropertiesChanged()
            End Set
        End Property
        ''' <summary>
        ''' Vertical also makes the view info draw its text with a vertical direction.
        ''' </summary>
        Private _progressKind As ProgressKind
        <Description("Gets or sets a value specifying the indicator's direction."), DefaultValue(ProgressKind.Horizontal)> _
        Public Property ProgressKind() As ProgressKind
            Get
                Return _progressKind
            End Get
            Set(ByVal value As ProgressKind)
                If ProgressKind = value Then
                    Return
                End If
                _progressKind = value
                OnPropertiesChanged()
            End Set
        End Property

        #Region "misc"
        ''' <summary>
        ''' Converts the Value to the current Progress Bar's position
        ''' specified by Minimum and Maximum properties
        ''' </summary>
        Protected Friend Overridable Function ConvertValue(ByVal val As Object) As Integer
            ' Convert.ToInt32 accepts numbers and numeric strings and rounds half to even, so 12.5
            ' gives 12 and 13.5 gives 14. Any failure, such as text or overflow, falls back to
            ' Minimum.
            Try
                Return CheckValue(Convert.ToInt32(val))
            Catch
            End Try
            Return Minimum
        End Function

        ''' <summary>
        ''' Maximum is applied last, so if Minimum exceeds Maximum the result is Maximum. With
        ''' Minimum 50, Maximum 20 and val 30, the result is 20.
        ''' </summary>
        Protected Friend Overridable Function CheckValue(ByVal val As Integer) As Integer
            val = Math.Max(val, Minimum)
            val = Math.Min(val, Maximum)
            Return val
        End Function

        #End Region
        ''' <summary>
        ''' Only reaches a control when one owns the item.
        ''' </summary>
        Protected Overridable Sub OnMinMaxChanged()
            If OwnerEdit IsNot Nothing Then
                OwnerEdit.OnMinMaxChanged()
            End If
        End Sub
    End Class
End Namespace
