' Stand-in for the other vendor's spin and time editor classes that Infragistics' TimeEdit.vb (TimeEdit, its view info,
' TimeMask and painter) and RepositoryItemBaseSpinEdit.vb build on (DevExpress.XtraEditors.BaseSpinEdit: a
' button editor whose spin button, up/down keys and mouse wheel step its value;
' Repository.RepositoryItemTimeEdit: the time editor's formats and its text/time conversions; the
' TimeSelectionType, HourFormat and TimeFormat enums). Written from the callers in Infragistics' DevExpress folder.
Imports System.ComponentModel
Imports System.Globalization
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.ViewInfo

Namespace DevExpress.XtraEditors.Controls

    Public Enum TimeSelectionType
        None = 0
        Hour = 1
        Min = 2
        Sec = 3
        HourDesignator = 4
    End Enum

    Public Enum HourFormat
        [Default] = 0
        Hour12 = 1
        Hour24 = 2
    End Enum

    Public Enum TimeFormat
        Hour = 0
        HourMin = 1
        HourMinSec = 2
    End Enum

End Namespace

Namespace DevExpress.XtraEditors.Mask

    Partial Public Class MaskBox

        ''' <summary>Shows an editor's value: its display text becomes the box's value.</summary>
        Public Sub SetEditValue(ByVal editValue As Object, ByVal displayText As String, ByVal useDisplayFormat As Boolean)
            Me.EditValue = If(useDisplayFormat OrElse editValue Is Nothing, displayText, Convert.ToString(editValue, CultureInfo.CurrentCulture))
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors

    Partial Public Class BaseEdit
        Private _isModified As Boolean

        ''' <summary>Whether the value was changed by typing in the editor.</summary>
        <Browsable(False)> _
        Public Property IsModified() As Boolean
            Get
                Return _isModified
            End Get
            Set(ByVal value As Boolean)
                _isModified = value
            End Set
        End Property

        ''' <summary>Whether the editor takes a key for itself.</summary>
        Public Overridable Function IsNeededKey(ByVal e As KeyEventArgs) As Boolean
            Return Properties.IsNeededKey(e.KeyData)
        End Function
    End Class

    ''' <summary>A button editor whose spin button, up/down keys and mouse wheel step its value.</summary>
    Public Class BaseSpinEdit
        Inherits ButtonEdit

        Public Overrides ReadOnly Property EditorTypeName() As String
            Get
                Return "BaseSpinEdit"
            End Get
        End Property

        Public Shadows ReadOnly Property Properties() As RepositoryItemBaseSpinEdit
            Get
                Return TryCast(MyBase.Properties, RepositoryItemBaseSpinEdit)
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property DefaultUseCtrlIncrement() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overridable Sub OnIncrement()
        End Sub

        Protected Overridable Sub OnDecrement()
        End Sub

        Protected Overrides Sub OnPressButton(ByVal info As EditorButtonObjectInfoArgs)
            MyBase.OnPressButton(info)
            If Properties.ReadOnly Then Return
            Select Case info.Button.Kind
                Case ButtonPredefines.SpinUp, ButtonPredefines.SpinRight
                    OnIncrement()
                Case ButtonPredefines.SpinDown, ButtonPredefines.SpinLeft
                    OnDecrement()
            End Select
        End Sub

        Protected Overrides Sub OnEditorKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnEditorKeyDown(e)
            If e.Handled OrElse Properties.ReadOnly Then Return
            If e.KeyData = Properties.IncrementKey Then
                OnIncrement()
                e.Handled = True
            ElseIf e.KeyData = Properties.DecrementKey Then
                OnDecrement()
                e.Handled = True
            End If
        End Sub

        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            If Properties.ReadOnly Then Return
            If e.Delta > 0 Then
                OnIncrement()
            ElseIf e.Delta < 0 Then
                OnDecrement()
            End If
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Repository

    ''' <summary>The time editor's settings: 12/24-hour and hour/minute/second formats, and the
    ''' conversions between its text and its time.</summary>
    Public Class RepositoryItemTimeEdit
        Inherits RepositoryItemBaseSpinEdit
        Private _timeMask As TimeMask
        Private _hourFormat As HourFormat = HourFormat.Default
        Private _timeFormat As TimeFormat = TimeFormat.HourMinSec
        Private _nullTime As Object = Nothing

        Public Sub New()
            _timeMask = New TimeMask(Me)
        End Sub

        Public Overrides ReadOnly Property EditorTypeName() As String
            Get
                Return "TimeEdit"
            End Get
        End Property

        Public ReadOnly Property TimeMask() As TimeMask
            Get
                Return _timeMask
            End Get
        End Property

        Public ReadOnly Property TimeFormatInfo() As DateTimeFormatInfo
            Get
                Return CultureInfo.CurrentCulture.DateTimeFormat
            End Get
        End Property

        <DefaultValue(HourFormat.Default)> _
        Public Property HourFormat() As HourFormat
            Get
                Return _hourFormat
            End Get
            Set(ByVal value As HourFormat)
                If _hourFormat = value Then Return
                _hourFormat = value
                OnPropertiesChanged()
            End Set
        End Property

        <DefaultValue(TimeFormat.HourMinSec)> _
        Public Property TimeFormat() As TimeFormat
            Get
                Return _timeFormat
            End Get
            Set(ByVal value As TimeFormat)
                If _timeFormat = value Then Return
                _timeFormat = value
                OnPropertiesChanged()
            End Set
        End Property

        ''' <summary>The value shown for no value.</summary>
        Public Property NullTime() As Object
            Get
                Return _nullTime
            End Get
            Set(ByVal value As Object)
                _nullTime = value
            End Set
        End Property

        ''' <summary>Whether the text shows the display format (the time mask's format).</summary>
        Public ReadOnly Property IsUseDisplayFormat() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>A value as a time: a DateTime as it is, a text read in the mask's format (or any time
        ''' format of the culture), anything else as defaultTime (today's midnight when Nothing).</summary>
        Public Function ConvertToTime(ByVal value As Object, ByVal defaultTime As Object) As DateTime
            Dim result As Object = ConvertToObject(value, defaultTime)
            If TypeOf result Is DateTime Then Return CDate(result)
            Return DateTime.Today
        End Function

        ''' <summary>A value as a time, or defaultValue when it cannot be read as one.</summary>
        Public Function ConvertToObject(ByVal value As Object, ByVal defaultValue As Object) As Object
            If TypeOf value Is DateTime Then Return value
            Dim text As String = TryCast(value, String)
            If text Is Nothing Then Return defaultValue
            Dim parsed As DateTime
            If DateTime.TryParseExact(text.Trim(), _timeMask.FormatString, TimeFormatInfo, DateTimeStyles.NoCurrentDateDefault, parsed) Then Return DateTime.Today.Add(parsed.TimeOfDay)
            If DateTime.TryParse(text.Trim(), TimeFormatInfo, DateTimeStyles.NoCurrentDateDefault, parsed) Then Return DateTime.Today.Add(parsed.TimeOfDay)
            Return defaultValue
        End Function

        Protected Friend Overrides Function GetDisplayText(ByVal format As FormatInfo, ByVal editValue As Object) As String
            If TypeOf editValue Is DateTime Then Return _timeMask.ConvertToString(CDate(editValue))
            Return MyBase.GetDisplayText(format, editValue)
        End Function

        Public Overrides Sub Assign(ByVal item As RepositoryItem)
            BeginUpdate()
            Try
                MyBase.Assign(item)
                Dim source As RepositoryItemTimeEdit = TryCast(item, RepositoryItemTimeEdit)
                If source Is Nothing Then Return
                _hourFormat = source._hourFormat
                _timeFormat = source._timeFormat
                _nullTime = source._nullTime
            Finally
                EndUpdate()
            End Try
        End Sub
    End Class

End Namespace
