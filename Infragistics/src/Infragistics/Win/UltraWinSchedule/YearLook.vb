' Holds the display settings for one calendar year: four optional appearances (general, day,
' month, month header) plus per-month and per-week sub-collections, all owned by an
' UltraCalendarLook. Appearance holders and collections are created lazily on first access and
' hooked to SubObjectPropChangeHandler, so a change inside any of them reaches
' OnSubObjectPropChanged, which re-raises it under the matching PropertyIds value. Serialization
' writes the year and tag, plus only those parts whose ShouldSerialize check passes. The
' deserialization constructor restores fields but not the owner, so InitCalendarLook must be
' called afterwards to reattach holders and collections to the owner's Appearances and change
' events.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Text
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinSchedule

    <Serializable()>
    Public Class YearLook
        Inherits SubObjectBase
        Implements ISerializable

        ''' <summary>
        ''' Keys under which each part is stored in the SerializationInfo; the Select Case in the
        ''' deserialization constructor matches these same strings, so renaming one stops previously
        ''' saved data from being read back into that field.
        ''' </summary>
        Private Const serializeTagKey As String = "Tag"
        Private Const serializeAppearance As String = "Appearance"
        Private Const serializeDayAppearance As String = "DayAppearance"
        Private Const serializeMonthAppearance As String = "MonthAppearance"
        Private Const serializeMonthHeaderAppearance As String = "MonthHeaderAppearance"
        Private Const serializeYear As String = "Year"
        Private Const serializeMonthsOfYear As String = "MonthsOfYear"
        Private Const serializeWeeksOfYear As String = "WeeksOfYear"

        ''' <summary>
        ''' Nothing until set by the public constructor or InitCalendarLook; the deserialization
        ''' constructor leaves it Nothing.
        ''' </summary>
        Private owningCalendarLook As UltraCalendarLook = Nothing
        ''' <summary>
        ''' Each holder stays Nothing until its property is first read or set; the Has*,
        ''' ShouldSerialize* and Reset* members treat Nothing as "no appearance".
        ''' </summary>
        Private _appearance As AppearanceHolder = Nothing
        Private _dayAppearance As AppearanceHolder = Nothing
        Private _monthAppearance As AppearanceHolder = Nothing
        Private _monthHeaderAppearance As AppearanceHolder = Nothing
        ''' <summary>
        ''' Set only by the constructors; the Year property exposes it read-only, so a YearLook
        ''' never changes the year it describes.
        ''' </summary>
        Private _year As Integer = 0
        ''' <summary>
        ''' Created on first access of MonthsOfYear or WeeksOfYear, or by deserialization;
        ''' ShouldSerialize* treats Nothing as nothing to save.
        ''' </summary>
        Private _monthsOfYear As MonthsOfYearLookCollection = Nothing
        Private _weeksOfYear As WeeksOfYearLookCollection = Nothing

        ''' <summary>
        ''' Only records the year and owner; no holder or collection is allocated until something
        ''' asks for it.
        ''' </summary>
        Friend Sub New(ByVal owningCalendarLook As UltraCalendarLook, ByVal year As Integer)
            Me._year = year
            Me.owningCalendarLook = owningCalendarLook
        End Sub

        ''' <summary>
        ''' Reset runs while every holder and collection is still Nothing, so the per-part resets
        ''' find nothing to clear; only the tag reset can have an effect. Each entry is then routed
        ''' by name, so the order of entries in the stream does not matter.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            Reset()
            Dim entry As SerializationEntry
            Dim message As StringBuilder
            Dim enumerator As SerializationInfoEnumerator = info.GetEnumerator()
            While enumerator.MoveNext()
                entry = enumerator.Current
                Select Case entry.Name
                    Case serializeMonthsOfYear
                        ' The field's current value (Nothing or 0 after Reset) is passed along
                        ' with the target type for the helper to use while converting the entry.
                        _monthsOfYear = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(MonthsOfYearLookCollection), _monthsOfYear), MonthsOfYearLookCollection)
                    Case serializeWeeksOfYear
                        _weeksOfYear = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(WeeksOfYearLookCollection), _weeksOfYear), WeeksOfYearLookCollection)
                    Case serializeYear
                        _year = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Integer), _year), Integer)
                    Case serializeAppearance
                        _appearance = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), _appearance), AppearanceHolder)
                    Case serializeDayAppearance
                        _dayAppearance = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), _dayAppearance), AppearanceHolder)
                    Case serializeMonthAppearance
                        _monthAppearance = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), _monthAppearance), AppearanceHolder)
                    Case serializeMonthHeaderAppearance
                        _monthHeaderAppearance = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), _monthHeaderAppearance), AppearanceHolder)
                    Case serializeTagKey
                        DeserializeTag(entry)
                    Case Else
                        message = New StringBuilder()
                        message.Append("Invalid entry in de-serialization constructor." & vbLf & vbCr)
                        message.Append("Object being de-serialized:" & Me.GetType().Name & vbLf & vbCr)
                        message.Append("Invalid Entry:" & entry.ObjectType.Name & vbLf & vbCr)
                End Select
            End While
        End Sub

        ''' <summary>
        ''' Year and tag are handed over unconditionally; every other part is written only if its
        ''' ShouldSerialize check passes. A YearLook whose holders and collections hold nothing to
        ''' save is therefore stored as little more than its year and tag.
        ''' </summary>
        Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, serializeYear, _year)
            SerializeTag(info)
            If ShouldSerializeAppearance() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, serializeAppearance, _appearance)
            End If
            If ShouldSerializeDayAppearance() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, serializeDayAppearance, _dayAppearance)
            End If
            If ShouldSerializeMonthAppearance() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, serializeMonthAppearance, _monthAppearance)
            End If
            If ShouldSerializeMonthHeaderAppearance() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, serializeMonthHeaderAppearance, _monthHeaderAppearance)
            End If
            If ShouldSerializeMonthsOfYear() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, serializeMonthsOfYear, _monthsOfYear)
            End If
            If ShouldSerializeWeeksOfYear() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, serializeWeeksOfYear, _weeksOfYear)
            End If
        End Sub

        ''' <summary>
        ''' Must follow deserialization, because the owner is not restored from the stream. Holders
        ''' are attached to the owner's Appearances only when the owner is not Nothing. The
        ''' collections get CalendarLook even when it is Nothing, and they always get the change
        ''' handler.
        ''' </summary>
        Friend Sub InitCalendarLook(ByVal owningCalendarLook As UltraCalendarLook)
            Me.owningCalendarLook = owningCalendarLook
            If Me.owningCalendarLook IsNot Nothing Then
                If _appearance IsNot Nothing Then
                    _appearance.Collection = CalendarLook.Appearances
                End If
                If _dayAppearance IsNot Nothing Then
                    _dayAppearance.Collection = CalendarLook.Appearances
                End If
                If _monthAppearance IsNot Nothing Then
                    _monthAppearance.Collection = CalendarLook.Appearances
                End If
                If _monthHeaderAppearance IsNot Nothing Then
                    _monthHeaderAppearance.Collection = CalendarLook.Appearances
                End If
            End If
            If _weeksOfYear IsNot Nothing Then
                _weeksOfYear.InitCalendarLook(CalendarLook)
                ' Hooks the deserialized collection so changes inside it are forwarded to
                ' OnSubObjectPropChanged.
                AddHandler _weeksOfYear.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If
            If _monthsOfYear IsNot Nothing Then
                _monthsOfYear.InitCalendarLook(CalendarLook)
                AddHandler _monthsOfYear.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If
        End Sub

        <Browsable(False)>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public ReadOnly Property CalendarLook() As UltraCalendarLook
            Get
                Return owningCalendarLook
            End Get
        End Property

        <LocalizedDescription("LD_YearLook_P_Appearance")>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        Public Property Appearance() As AppearanceBase
            Get
                ' The first read allocates the holder and hooks its change event. Collection is
                ' re-pointed on every read, so a holder created before the owner was known picks
                ' up the owner's Appearances once it is.
                If _appearance Is Nothing Then
                    _appearance = New AppearanceHolder()
                    AddHandler _appearance.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                If CalendarLook IsNot Nothing Then
                    _appearance.Collection = CalendarLook.Appearances
                End If
                Return _appearance.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' The value is assigned and a notification raised when there is no holder yet,
                ' when the holder has no appearance, or when value is a different object. Setting
                ' the same appearance instance that is already held is a no-op and raises no
                ' change.
                If _appearance Is Nothing OrElse Not _appearance.HasAppearance OrElse value IsNot _appearance.Appearance Then
                    If _appearance Is Nothing Then
                        _appearance = New AppearanceHolder()
                        AddHandler _appearance.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If
                    If CalendarLook IsNot Nothing Then
                        _appearance.Collection = CalendarLook.Appearances
                    End If
                    _appearance.Appearance = value
                    ' Raised only after the holder has taken the new value, so listeners reading
                    ' Appearance see the updated object.
                    NotifyPropChange(PropertyIds.Appearance)
                End If
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Browsable(False)>
        Public ReadOnly Property HasAppearance() As Boolean
            Get
                ' False both when the holder was never created and when it exists without an
                ' appearance.
                Return _appearance IsNot Nothing AndAlso _appearance.HasAppearance
            End Get
        End Property

        Protected Function ShouldSerializeAppearance() As Boolean
            ' HasAppearance is checked first, so _appearance is never dereferenced while it is
            ' Nothing.
            Return HasAppearance AndAlso _appearance.ShouldSerialize()
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetAppearance()
            ' Resetting when nothing is set does nothing and raises no notification. This is why
            ' Reset, called from the deserialization constructor, is harmless on an empty object.
            If HasAppearance Then
                _appearance.Reset()
                NotifyPropChange(PropertyIds.Appearance)
            End If
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        <LocalizedDescription("LD_YearLook_P_DayAppearance")>
        Public Property DayAppearance() As AppearanceBase
            Get
                ' Same lazy creation and re-pointing to the owner's Appearances as Appearance,
                ' applied to the day holder.
                If _dayAppearance Is Nothing Then
                    _dayAppearance = New AppearanceHolder()
                    AddHandler _dayAppearance.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                If CalendarLook IsNot Nothing Then
                    _dayAppearance.Collection = CalendarLook.Appearances
                End If
                Return _dayAppearance.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' Same no-op rule as the Appearance setter; a change is reported under
                ' PropertyIds.DayAppearance.
                If _dayAppearance Is Nothing OrElse Not _dayAppearance.HasAppearance OrElse value IsNot _dayAppearance.Appearance Then
                    If _dayAppearance Is Nothing Then
                        _dayAppearance = New AppearanceHolder()
                        AddHandler _dayAppearance.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If
                    If CalendarLook IsNot Nothing Then
                        _dayAppearance.Collection = CalendarLook.Appearances
                    End If
                    _dayAppearance.Appearance = value
                    NotifyPropChange(PropertyIds.DayAppearance)
                End If
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Browsable(False)>
        Public ReadOnly Property HasDayAppearance() As Boolean
            Get
                Return _dayAppearance IsNot Nothing AndAlso _dayAppearance.HasAppearance
            End Get
        End Property

        Protected Function ShouldSerializeDayAppearance() As Boolean
            Return HasDayAppearance AndAlso _dayAppearance.ShouldSerialize()
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetDayAppearance()
            If HasDayAppearance Then
                _dayAppearance.Reset()
                NotifyPropChange(PropertyIds.DayAppearance)
            End If
        End Sub

        <LocalizedDescription("LD_YearLook_P_MonthAppearance")>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        Public Property MonthAppearance() As AppearanceBase
            Get
                ' Lazily creates and hooks the month holder exactly as the other appearance
                ' getters do.
                If _monthAppearance Is Nothing Then
                    _monthAppearance = New AppearanceHolder()
                    AddHandler _monthAppearance.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                If CalendarLook IsNot Nothing Then
                    _monthAppearance.Collection = CalendarLook.Appearances
                End If
                Return _monthAppearance.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' Assigns only on a missing holder, an empty holder or a different instance, then
                ' reports PropertyIds.MonthAppearance.
                If _monthAppearance Is Nothing OrElse Not _monthAppearance.HasAppearance OrElse value IsNot _monthAppearance.Appearance Then
                    If _monthAppearance Is Nothing Then
                        _monthAppearance = New AppearanceHolder()
                        AddHandler _monthAppearance.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If
                    If CalendarLook IsNot Nothing Then
                        _monthAppearance.Collection = CalendarLook.Appearances
                    End If
                    _monthAppearance.Appearance = value
                    NotifyPropChange(PropertyIds.MonthAppearance)
                End If
            End Set
        End Property

        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property HasMonthAppearance() As Boolean
            Get
                Return _monthAppearance IsNot Nothing AndAlso _monthAppearance.HasAppearance
            End Get
        End Property

        Protected Function ShouldSerializeMonthAppearance() As Boolean
            Return HasMonthAppearance AndAlso _monthAppearance.ShouldSerialize()
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetMonthAppearance()
            If HasMonthAppearance Then
                _monthAppearance.Reset()
                NotifyPropChange(PropertyIds.MonthAppearance)
            End If
        End Sub

        <LocalizedDescription("LD_YearLook_P_MonthHeaderAppearance")>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        Public Property MonthHeaderAppearance() As AppearanceBase
            Get
                If _monthHeaderAppearance Is Nothing Then
                    _monthHeaderAppearance = New AppearanceHolder()
                    AddHandler _monthHeaderAppearance.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                If CalendarLook IsNot Nothing Then
                    _monthHeaderAppearance.Collection = CalendarLook.Appearances
                End If
                Return _monthHeaderAppearance.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' Assigns only on a missing holder, an empty holder or a different instance, then
                ' reports PropertyIds.MonthHeaderAppearance.
                If _monthHeaderAppearance Is Nothing OrElse Not _monthHeaderAppearance.HasAppearance OrElse value IsNot _monthHeaderAppearance.Appearance Then
                    If _monthHeaderAppearance Is Nothing Then
                        _monthHeaderAppearance = New AppearanceHolder()
                        AddHandler _monthHeaderAppearance.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If
                    If CalendarLook IsNot Nothing Then
                        _monthHeaderAppearance.Collection = CalendarLook.Appearances
                    End If
                    _monthHeaderAppearance.Appearance = value
                    NotifyPropChange(PropertyIds.MonthHeaderAppearance)
                End If
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Browsable(False)>
        Public ReadOnly Property HasMonthHeaderAppearance() As Boolean
            Get
                Return _monthHeaderAppearance IsNot Nothing AndAlso _monthHeaderAppearance.HasAppearance
            End Get
        End Property

        Protected Function ShouldSerializeMonthHeaderAppearance() As Boolean
            Return HasMonthHeaderAppearance AndAlso _monthHeaderAppearance.ShouldSerialize()
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetMonthHeaderAppearance()
            ' Clears only a month header holder that actually has an appearance, so no
            ' notification is raised when nothing was set.
            If HasMonthHeaderAppearance Then
                _monthHeaderAppearance.Reset()
                NotifyPropChange(PropertyIds.MonthHeaderAppearance)
            End If
        End Sub

        <LocalizedDescription("LD_YearLook_P_Year")>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property Year() As Integer
            Get
                ' Fixed at construction or restored from the "Year" entry; nothing else in this
                ' class writes it.
                Return _year
            End Get
        End Property

        <Browsable(False)>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Friend ReadOnly Property MonthsOfYear() As MonthsOfYearLookCollection
            Get
                ' Created with whatever CalendarLook is at that moment, possibly Nothing;
                ' InitCalendarLook later passes the owner to an existing collection.
                If _monthsOfYear Is Nothing Then
                    _monthsOfYear = New MonthsOfYearLookCollection(CalendarLook)
                    AddHandler _monthsOfYear.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return _monthsOfYear
            End Get
        End Property

        Friend Function ShouldSerializeMonthsOfYear() As Boolean
            ' A collection that was never accessed counts as nothing to save.
            Return _monthsOfYear IsNot Nothing AndAlso _monthsOfYear.ShouldSerialize()
        End Function

        Friend Sub ResetMonthsOfYear()
            If _monthsOfYear IsNot Nothing Then
                ' The handler is removed before Reset, so any notification raised while the
                ' collection clears no longer reaches this object.
                RemoveHandler _monthsOfYear.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                _monthsOfYear.Reset()
                ' Dropping the reference means the next MonthsOfYear access builds and hooks a
                ' fresh collection.
                _monthsOfYear = Nothing
            End If
        End Sub

        <Browsable(False)>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Friend ReadOnly Property WeeksOfYear() As WeeksOfYearLookCollection
            Get
                ' Lazily created and hooked the same way as MonthsOfYear.
                If _weeksOfYear Is Nothing Then
                    _weeksOfYear = New WeeksOfYearLookCollection(CalendarLook)
                    AddHandler _weeksOfYear.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return _weeksOfYear
            End Get
        End Property

        Friend Function ShouldSerializeWeeksOfYear() As Boolean
            Return _weeksOfYear IsNot Nothing AndAlso _weeksOfYear.ShouldSerialize()
        End Function

        Friend Sub ResetWeeksOfYear()
            If _weeksOfYear IsNot Nothing Then
                ' Unhooked before Reset for the same reason as in ResetMonthsOfYear, then dropped
                ' so the next access creates a new collection.
                RemoveHandler _weeksOfYear.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                _weeksOfYear.Reset()
                _weeksOfYear = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Each part resets independently, and each appearance reset notifies only if it had
        ''' something set. Year is not touched, because it identifies the object rather than styling
        ''' it.
        ''' </summary>
        Public Sub Reset()
            ResetTag()
            ResetAppearance()
            ResetDayAppearance()
            ResetMonthAppearance()
            ResetMonthHeaderAppearance()
            ResetMonthsOfYear()
            ResetWeeksOfYear()
        End Sub

        Public Function ShouldSerialize() As Boolean
            ' True if any part has something to persist; Year is left out, so a YearLook with only
            ' its year returns False. OrElse stops at the first part that reports True.
            Return ShouldSerializeTag() OrElse ShouldSerializeAppearance() OrElse ShouldSerializeDayAppearance() OrElse ShouldSerializeMonthAppearance() OrElse ShouldSerializeMonthHeaderAppearance() OrElse ShouldSerializeMonthsOfYear() OrElse ShouldSerializeWeeksOfYear()
        End Function

        ''' <summary>
        ''' Maps the source of a forwarded change to the property it belongs to. The tests run in a
        ''' fixed order and stop at the first match, so each change is re-raised under exactly one
        ''' PropertyIds value.
        ''' </summary>
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
            ' Holders are compared through RootAppearance because that object is what appears as
            ' the change source; the Has* check comes first so an empty holder is never matched.
            If HasAppearance AndAlso propChange.Source Is _appearance.RootAppearance Then
                NotifyPropChange(PropertyIds.Appearance, propChange)
                Return
            End If
            If HasDayAppearance AndAlso propChange.Source Is _dayAppearance.RootAppearance Then
                NotifyPropChange(PropertyIds.DayAppearance, propChange)
                Return
            End If
            If HasMonthAppearance AndAlso propChange.Source Is _monthAppearance.RootAppearance Then
                NotifyPropChange(PropertyIds.MonthAppearance, propChange)
                Return
            End If
            If HasMonthHeaderAppearance AndAlso propChange.Source Is _monthHeaderAppearance.RootAppearance Then
                NotifyPropChange(PropertyIds.MonthHeaderAppearance, propChange)
                Return
            End If
            ' The collections are compared by reference, because they raise changes as themselves.
            If propChange.Source Is _monthsOfYear Then
                NotifyPropChange(PropertyIds.MonthsOfYearLook, propChange)
                Return
            End If
            If propChange.Source Is _weeksOfYear Then
                NotifyPropChange(PropertyIds.WeeksOfYearLook, propChange)
            End If
        End Sub

        Public Overrides Function ToString() As String
            ' PadLeft(4) right-aligns short years; for example, year 987 gives "YearLook[ 987]",
            ' and 2004 gives "YearLook[2004]".
            Return "YearLook[" & _year.ToString().PadLeft(4) & "]"
        End Function
    End Class

End Namespace
