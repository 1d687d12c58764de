' Stores the appearance settings for a scroll bar and resolves them into AppearanceData for
' drawing. There is a general, a button, a thumb and a track layer, and each has a general, a
' horizontal and a vertical AppearanceHolder. Each holder is created on first access and receives
' the shared AppearancesCollection. Changes inside a holder reach OnSubObjectPropChanged and are
' re-raised under a ScrollBarPropertyIds value. The Resolve methods merge the orientation-specific
' holder, then the general holder, then the base ResolveAppearance chain. A callback, when set,
' takes the place of that merging. Serialization writes only non-default values by name, and
' OnDeserialization must run afterwards to re-hook change handlers on restored holders.
#Region " Imports "

Imports System
Imports System.Drawing
Imports System.Drawing.Design
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Infragistics.Shared.Serialization

#End Region

Namespace Infragistics.Win.UltraWinScrollBar

    <TypeConverter(GetType(ScrollBarLookTypeConverter)), Serializable()> _
    Partial Public Class ScrollBarLook

        Inherits Infragistics.Shared.SubObjectBase
        Implements ISerializable, IDeserializationCallback, ISupportPresets

#Region "Constants"
        ''' <summary>
        ''' Default for MinMaxButtonsVisible. It seeds the field, is restored by the deserialization
        ''' constructor and ResetMinMaxButtonsVisible, and is the value
        ''' ShouldSerializeMinMaxButtonsVisible compares against.
        ''' </summary>
        Private Const minMaxButtonsVisibleDefault As Boolean = False
        ''' <summary>
        ''' Default arrow style. ShouldSerializeScrollBarArrowStyle and ResetScrollBarArrowStyle
        ''' name the same OneAtEachEnd member directly rather than this constant, so changing the
        ''' default means changing all three places.
        ''' </summary>
        Private Const scrollBarArrowStyleDefault As ScrollBarArrowStyle = ScrollBarArrowStyle.OneAtEachEnd
#End Region

#Region "Member Variables"

        '====== MVs for Localizable properties =======
        Private minMaxButtonsVisibleValue As Boolean = minMaxButtonsVisibleDefault

        ''' <summary>
        ''' Backing field for ScrollBarArrowStyle. It only holds values that passed the
        ''' Enum.IsDefined check in the setter, except where Clone or deserialization go through
        ''' that same setter.
        ''' </summary>
        Private scrollBarArrowStyleValue As ScrollBarArrowStyle = scrollBarArrowStyleDefault

        ''' <summary>
        ''' Shared collection handed to every holder through its Collection property. It stays
        ''' Nothing after the parameterless or deserialization constructor until
        ''' InitializeAppearances supplies one. Each appearance getter and setter re-assigns it to
        ''' its holder on every call.
        ''' </summary>
        Private appearances As AppearancesCollection = Nothing

        ''' <summary>
        ''' General holders for the whole bar and its buttons, thumb and track. Each stays Nothing
        ''' until its property is first read or written, or until deserialization restores it. A
        ''' Nothing holder and an empty holder both make the matching Has property return False.
        ''' </summary>
        Private appearanceHolder As AppearanceHolder = Nothing
        Private buttonAppearanceHolder As AppearanceHolder = Nothing
        Private thumbAppearanceHolder As AppearanceHolder = Nothing
        Private trackAppearanceHolder As AppearanceHolder = Nothing

        ''' <summary>
        ''' Orientation-specific holders. The Resolve methods merge the one matching the requested
        ''' Orientation before the general holder of the same part. The other orientation's holder
        ''' is ignored for that call.
        ''' </summary>
        Private appearanceHorizontalHolder As AppearanceHolder = Nothing
        Private appearanceVerticalHolder As AppearanceHolder = Nothing
        Private buttonAppearanceHorizontalHolder As AppearanceHolder = Nothing
        Private buttonAppearanceVerticalHolder As AppearanceHolder = Nothing
        Private thumbAppearanceHorizontalHolder As AppearanceHolder = Nothing
        Private thumbAppearanceVerticalHolder As AppearanceHolder = Nothing
        Private trackAppearanceHorizontalHolder As AppearanceHolder = Nothing
        Private trackAppearanceVerticalHolder As AppearanceHolder = Nothing

        ''' <summary>
        ''' Optional resolve callbacks. When one is set, the matching Resolve method passes the
        ''' AppearanceData and requested flags to it and skips all holder merging for that part.
        ''' None of them is serialized, reset or cloned.
        ''' </summary>
        Private appearanceCallbackValue As ResolveAppearanceCallback = Nothing
        Private buttonAppearanceCallbackValue As ResolveAppearanceCallback = Nothing
        Private thumbAppearanceCallbackValue As ResolveAppearanceCallback = Nothing
        Private trackAppearanceCallbackValue As ResolveAppearanceCallback = Nothing

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Leaves the appearances collection Nothing. Holders created before InitializeAppearances
        ''' is called get a Nothing collection until then.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Stores the collection so that every holder created later is bound to it by its property
        ''' getter or setter. Clone uses this constructor so the copy shares the same collection.
        ''' </summary>
        Public Sub New(ByVal appearances As AppearancesCollection)
            Me.appearances = appearances
        End Sub

        ''' <summary>
        ''' Deserialization constructor. It first restores every field to its default and then walks
        ''' the entries, dispatching on each entry's name. The order in which GetObjectData wrote
        ''' the entries therefore does not matter, and names not listed below are skipped without
        ''' error. Holders restored here get no change handler and no collection. OnDeserialization
        ''' must hook the handlers, and InitializeAppearances must supply the collection, before
        ''' those holders are fully usable.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            Me.minMaxButtonsVisibleValue = ScrollBarLook.minMaxButtonsVisibleDefault
            Me.scrollBarArrowStyleValue = ScrollBarLook.scrollBarArrowStyleDefault

            Me.appearances = Nothing

            Me.appearanceHolder = Nothing
            Me.buttonAppearanceHolder = Nothing
            Me.thumbAppearanceHolder = Nothing
            Me.trackAppearanceHolder = Nothing

            Me.appearanceHorizontalHolder = Nothing
            Me.appearanceVerticalHolder = Nothing
            Me.buttonAppearanceHorizontalHolder = Nothing
            Me.buttonAppearanceVerticalHolder = Nothing
            Me.thumbAppearanceHorizontalHolder = Nothing
            Me.thumbAppearanceVerticalHolder = Nothing
            Me.trackAppearanceHorizontalHolder = Nothing
            Me.trackAppearanceVerticalHolder = Nothing

            Me.appearanceCallbackValue = Nothing
            Me.buttonAppearanceCallbackValue = Nothing
            Me.thumbAppearanceCallbackValue = Nothing
            Me.trackAppearanceCallbackValue = Nothing

            ' iterate over the serialization info and deserialize any value 
            ' into this instance based on its name.  this allows us deserialize 
            ' any property type. 
            '
            Dim entry As SerializationEntry
            Dim infoEnumerator As SerializationInfoEnumerator = info.GetEnumerator()
            ' Each entry is visited exactly once. An entry name that appears twice is applied
            ' twice, and the later value wins.
            While infoEnumerator.MoveNext()

                entry = infoEnumerator.Current
                Select Case entry.Name

                    Case "MinMaxButtonsVisible"
                        ' Goes through the public setter. A restored True therefore raises
                        ' NotifyPropChange, while a restored False matches the default just set
                        ' and returns early.
                        Me.MinMaxButtonsVisible = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me.MinMaxButtonsVisible), Boolean)

                    Case "ScrollBarArrowStyle"
                        ' Also goes through the setter, so an undefined stored value throws
                        ' InvalidEnumArgumentException out of the constructor and aborts
                        ' deserialization.
                        Me.ScrollBarArrowStyle = DirectCast(Utils.DeserializeProperty(entry, GetType(ScrollBarArrowStyle), Me.ScrollBarArrowStyle), ScrollBarArrowStyle)

                    Case "Appearance"
                        ' Assigned straight to the field, so no SubObjectPropChanged handler is
                        ' attached and no notification is raised here. The same holds for each of
                        ' the holder cases that follow.
                        Me.appearanceHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.appearanceHolder), AppearanceHolder)

                    Case "AppearanceHorizontal"
                        Me.appearanceHorizontalHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.appearanceHorizontalHolder), AppearanceHolder)

                    Case "AppearanceVertical"
                        Me.appearanceVerticalHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.appearanceVerticalHolder), AppearanceHolder)

                    Case "ButtonAppearance"
                        Me.buttonAppearanceHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.buttonAppearanceHolder), AppearanceHolder)

                    Case "ButtonAppearanceHorizontal"
                        Me.buttonAppearanceHorizontalHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.buttonAppearanceHorizontalHolder), AppearanceHolder)

                    Case "ButtonAppearanceVertical"
                        Me.buttonAppearanceVerticalHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.buttonAppearanceVerticalHolder), AppearanceHolder)

                    Case "ThumbAppearance"
                        Me.thumbAppearanceHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.thumbAppearanceHolder), AppearanceHolder)

                    Case "ThumbAppearanceHorizontal"
                        Me.thumbAppearanceHorizontalHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.thumbAppearanceHorizontalHolder), AppearanceHolder)

                    Case "ThumbAppearanceVertical"
                        Me.thumbAppearanceVerticalHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.thumbAppearanceVerticalHolder), AppearanceHolder)

                    Case "TrackAppearance"
                        Me.trackAppearanceHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.trackAppearanceHolder), AppearanceHolder)

                    Case "TrackAppearanceHorizontal"
                        Me.trackAppearanceHorizontalHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.trackAppearanceHorizontalHolder), AppearanceHolder)

                    Case "TrackAppearanceVertical"
                        Me.trackAppearanceVerticalHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.trackAppearanceVerticalHolder), AppearanceHolder)

                    ' The tag entry name comes from the base class, and the entry is handed to the
                    ' base's DeserializeTag.
                    Case ScrollBarLook.TagSerializationName
                        Me.DeserializeTag(entry)

                End Select
            End While
        End Sub

        ''' <summary>
        ''' Writes each holder only when its ShouldSerialize method reports a set appearance that
        ''' the holder itself wants serialized. The enum and Boolean are written only when they
        ''' differ from their defaults, so a look left at defaults produces only the tag entry and
        ''' whatever a subclass adds. The names used here must match the Case labels in the
        ''' deserialization constructor, or the value is silently dropped on load.
        ''' </summary>
        Private Sub ISerializable_GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData

            If Me.ShouldSerializeAppearance Then
                Utils.SerializeProperty(info, "Appearance", Me.appearanceHolder)
            End If

            If Me.ShouldSerializeAppearanceHorizontal Then
                Utils.SerializeProperty(info, "AppearanceHorizontal", Me.appearanceHorizontalHolder)
            End If

            If Me.ShouldSerializeAppearanceVertical Then
                Utils.SerializeProperty(info, "AppearanceVertical", Me.appearanceVerticalHolder)
            End If

            If Me.ShouldSerializeButtonAppearance Then
                Utils.SerializeProperty(info, "ButtonAppearance", Me.buttonAppearanceHolder)
            End If

            If Me.ShouldSerializeButtonAppearanceHorizontal Then
                Utils.SerializeProperty(info, "ButtonAppearanceHorizontal", Me.buttonAppearanceHorizontalHolder)
            End If

            If Me.ShouldSerializeButtonAppearanceVertical Then
                Utils.SerializeProperty(info, "ButtonAppearanceVertical", Me.buttonAppearanceVerticalHolder)
            End If

            If Me.ShouldSerializeTrackAppearance Then
                Utils.SerializeProperty(info, "TrackAppearance", Me.trackAppearanceHolder)
            End If

            If Me.ShouldSerializeTrackAppearanceHorizontal Then
                Utils.SerializeProperty(info, "TrackAppearanceHorizontal", Me.trackAppearanceHorizontalHolder)
            End If

            If Me.ShouldSerializeTrackAppearanceVertical Then
                Utils.SerializeProperty(info, "TrackAppearanceVertical", Me.trackAppearanceVerticalHolder)
            End If

            If Me.ShouldSerializeThumbAppearance Then
                Utils.SerializeProperty(info, "ThumbAppearance", Me.thumbAppearanceHolder)
            End If

            If Me.ShouldSerializeThumbAppearanceHorizontal Then
                Utils.SerializeProperty(info, "ThumbAppearanceHorizontal", Me.thumbAppearanceHorizontalHolder)
            End If

            If Me.ShouldSerializeThumbAppearanceVertical Then
                Utils.SerializeProperty(info, "ThumbAppearanceVertical", Me.thumbAppearanceVerticalHolder)
            End If

            If Me.ShouldSerializeScrollBarArrowStyle Then
                ' The raw field is written. The constructor later pushes it back through the
                ' validating setter.
                Utils.SerializeProperty(info, "ScrollBarArrowStyle", Me.scrollBarArrowStyleValue)
            End If

            ' Serialize the tag property.
            '
            Me.SerializeTag(info)

            ' Written after the tag. Position does not matter because the reading side dispatches
            ' by name.
            If Me.ShouldSerializeMinMaxButtonsVisible Then
                Utils.SerializeProperty(info, "MinMaxButtonsVisible", Me.minMaxButtonsVisibleValue)
            End If

            ' Give derrived class the oppportunity to serialize 
            ' 
            Me.GetObjectData(info, context)

        End Sub

        ''' <summary>
        ''' Runs after the whole object graph is deserialized. It attaches the change handler to
        ''' each holder the constructor restored, so edits to a deserialized appearance reach
        ''' OnSubObjectPropChanged just as they do for holders created by the property getters.
        ''' Holders that were not in the stream are still Nothing and are skipped. Afterwards the
        ''' overridable OnDeserialization hook runs for subclasses.
        ''' </summary>
        Private Sub ISerializable_OnDeserialization(ByVal sender As Object) Implements System.Runtime.Serialization.IDeserializationCallback.OnDeserialization

            If Me.appearanceHolder IsNot Nothing Then
                AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Me.appearanceHorizontalHolder IsNot Nothing Then
                AddHandler Me.appearanceHorizontalHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Me.appearanceVerticalHolder IsNot Nothing Then
                AddHandler Me.appearanceVerticalHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Me.buttonAppearanceHolder IsNot Nothing Then
                AddHandler Me.buttonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Me.buttonAppearanceHorizontalHolder IsNot Nothing Then
                AddHandler Me.buttonAppearanceHorizontalHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Me.buttonAppearanceVerticalHolder IsNot Nothing Then
                AddHandler Me.buttonAppearanceVerticalHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Me.thumbAppearanceHolder IsNot Nothing Then
                AddHandler Me.thumbAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Me.thumbAppearanceHorizontalHolder IsNot Nothing Then
                AddHandler Me.thumbAppearanceHorizontalHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Me.thumbAppearanceVerticalHolder IsNot Nothing Then
                AddHandler Me.thumbAppearanceVerticalHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Me.trackAppearanceHolder IsNot Nothing Then
                AddHandler Me.trackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Me.trackAppearanceHorizontalHolder IsNot Nothing Then
                AddHandler Me.trackAppearanceHorizontalHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Me.trackAppearanceVerticalHolder IsNot Nothing Then
                AddHandler Me.trackAppearanceVerticalHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            ' Give derrived class the oppportunity to deserialize 
            ' 
            Me.OnDeserialization(sender)

        End Sub

#End Region

#Region " Public Properties "

#Region "Appearance properties"

#Region "Boolean properties"

#Region "MinMaxButtonsVisible Property"
        ''' <summary>
        ''' Plain Boolean option stored in its field. It is part of the preset property list and of
        ''' Reset, and it is serialized only when True.
        ''' </summary>
        <LocalizedDescription("LD_ScrollBarLook_P_MinMaxButtonsVisible"), LocalizedCategory("LC_Appearance")> _
        Public Property MinMaxButtonsVisible() As Boolean
            Get
                Return Me.minMaxButtonsVisibleValue
            End Get
            Set(ByVal value As Boolean)

                ' Assigning the current value returns before NotifyPropChange, so listeners hear
                ' only real changes.
                If value = Me.minMaxButtonsVisibleValue Then
                    Return
                End If

                Me.minMaxButtonsVisibleValue = value
                Me.NotifyPropChange(ScrollBarPropertyIds.MinMaxButtonsVisible)

            End Set
        End Property

        ''' <summary>
        ''' True only when the value differs from False, the default, which is the case in which
        ''' GetObjectData writes it.
        ''' </summary>
        Public Function ShouldSerializeMinMaxButtonsVisible() As Boolean
            Return Me.minMaxButtonsVisibleValue <> ScrollBarLook.minMaxButtonsVisibleDefault
        End Function

        ''' <summary>
        ''' Goes through the setter, so a change notification is raised only if the value was True.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetMinMaxButtonsVisible()

            Me.MinMaxButtonsVisible = ScrollBarLook.minMaxButtonsVisibleDefault
        End Sub

#End Region

#End Region

#Region "ScrollBarArrowStyle Property"
        ''' <summary>
        ''' Arrow layout option. It is validated against the enum's defined members and notifies
        ''' under ScrollBarPropertyIds.ScrollBarArrowStyle on change.
        ''' </summary>
        <LocalizedDescription("LD_ScrollBarLook_P_ScrollBarArrowStyle"), LocalizedCategory("LC_Appearance")> _
        Public Property ScrollBarArrowStyle() As ScrollBarArrowStyle
            Get
                Return Me.scrollBarArrowStyleValue
            End Get
            Set(ByVal value As ScrollBarArrowStyle)

                ' The equality test comes before validation, so re-assigning the current value
                ' never throws and never notifies.
                If value = Me.scrollBarArrowStyleValue Then
                    Return
                End If

                ' Rejects any integer cast to ScrollBarArrowStyle that matches no declared member.
                ' The field is left unchanged when the exception is thrown.
                If Not System.Enum.IsDefined(GetType(ScrollBarArrowStyle), value) Then

                    Throw New InvalidEnumArgumentException("value", CType(value, Integer), GetType(ScrollBarArrowStyle))

                End If

                Me.scrollBarArrowStyleValue = value
                Me.NotifyPropChange(ScrollBarPropertyIds.ScrollBarArrowStyle)

            End Set
        End Property

        ''' <summary>
        ''' Compares against OneAtEachEnd, the same member used as the default constant, so only a
        ''' non-default style is written by GetObjectData.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeScrollBarArrowStyle() As Boolean
            Return Me.scrollBarArrowStyleValue <> ScrollBarArrowStyle.OneAtEachEnd
        End Function

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetScrollBarArrowStyle()
            ' Assigns through the setter, so a notification is raised only when the style was not
            ' already OneAtEachEnd.
            Me.ScrollBarArrowStyle = ScrollBarArrowStyle.OneAtEachEnd
        End Sub
#End Region

#Region "AppearanceBase properties"

#Region "Common AppearanceBase methods"

#Region "Appearance Property"
        ''' <summary>
        ''' Getter for the general bar appearance. Reading it creates the holder and hooks the
        ''' change handler if needed, then rebinds the holder to the current collection before
        ''' returning its Appearance. Reading alone never makes HasAppearance True, because that
        ''' depends on the holder actually holding an appearance. The Resolve methods only read
        ''' through here after checking HasAppearance, except for the BackColor derivation in
        ''' ResolveScrollTrackAppearance.
        ''' </summary>
        <LocalizedDescription("LD_ScrollBarLook_P_Appearance"), LocalizedCategory("LC_Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property Appearance() As Infragistics.Win.AppearanceBase
            Get
                If Me.appearanceHolder Is Nothing Then
                    Me.appearanceHolder = New AppearanceHolder()
                    AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Me.appearanceHolder.Collection = Me.appearances
                Return Me.appearanceHolder.Appearance
            End Get
            Set(ByVal value As Infragistics.Win.AppearanceBase)
                ' The update runs when there is no holder yet, when the holder is empty, or when
                ' the new value is a different instance. Assigning the instance already held is a
                ' no-op with no notification. Assigning Nothing to an empty holder still passes
                ' the second test and raises a notification.
                If Me.appearanceHolder Is Nothing OrElse _
                    Not Me.appearanceHolder.HasAppearance OrElse _
                Not value Is Me.appearanceHolder.Appearance Then

                    ' Creation and hooking mirror the getter, so a holder first touched by the
                    ' setter is wired the same way.
                    If Me.appearanceHolder Is Nothing Then
                        Me.appearanceHolder = New AppearanceHolder()
                        AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If
                    ' The collection is bound before the appearance is stored, so the holder has
                    ' the collection available when it receives the new value.
                    Me.appearanceHolder.Collection = Me.appearances
                    Me.appearanceHolder.Appearance = value
                    ' Notifies once per accepted assignment. Changes made later inside the
                    ' appearance object arrive separately through OnSubObjectPropChanged.
                    Me.NotifyPropChange(ScrollBarPropertyIds.Appearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' False both when no holder exists and when a holder exists but holds nothing. Every
        ''' Resolve, Reset, Clone and dispose step tests this before touching the holder.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasAppearance() As Boolean
            Get
                Return Not Me.appearanceHolder Is Nothing AndAlso Me.appearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Requires both a held appearance and the holder's own ShouldSerialize to agree before
        ''' GetObjectData writes the Appearance entry.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeAppearance() As Boolean
            Return Me.HasAppearance AndAlso Me.appearanceHolder.ShouldSerialize
        End Function

        ''' <summary>
        ''' Clears the holder's content but keeps the holder and its handler, so the property can be
        ''' assigned again without re-hooking. When nothing is held, no notification is raised.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetAppearance()
            If Me.HasAppearance Then
                Me.appearanceHolder.Reset()
                Me.NotifyPropChange(ScrollBarPropertyIds.Appearance)
            End If
        End Sub

#End Region

#End Region

#Region "AppearanceHorizontal properties"

#Region "AppearanceHorizontal Property"
        ''' <summary>
        ''' Horizontal variant of the general appearance. It is merged ahead of the general
        ''' Appearance only when a Resolve method is called with Orientation.Horizontal. It also
        ''' feeds the track BackColor derivation for horizontal bars.
        ''' </summary>
        <LocalizedDescription("LD_ScrollBarLook_P_AppearanceHorizontal"), LocalizedCategory("LC_Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property AppearanceHorizontal() As Infragistics.Win.AppearanceBase
            Get
                ' Same lazy creation, hooking and per-call collection binding as the general
                ' Appearance getter.
                If Me.appearanceHorizontalHolder Is Nothing Then
                    Me.appearanceHorizontalHolder = New AppearanceHolder()
                    AddHandler Me.appearanceHorizontalHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Me.appearanceHorizontalHolder.Collection = Me.appearances
                Return Me.appearanceHorizontalHolder.Appearance
            End Get
            Set(ByVal value As Infragistics.Win.AppearanceBase)
                ' Same acceptance rule as the general setter: no holder, empty holder, or a
                ' different instance. It notifies under ScrollBarPropertyIds.AppearanceHorizontal.
                If Me.appearanceHorizontalHolder Is Nothing OrElse _
                    Not Me.appearanceHorizontalHolder.HasAppearance OrElse _
                Not value Is Me.appearanceHorizontalHolder.Appearance Then

                    If Me.appearanceHorizontalHolder Is Nothing Then
                        Me.appearanceHorizontalHolder = New AppearanceHolder()
                        AddHandler Me.appearanceHorizontalHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If
                    Me.appearanceHorizontalHolder.Collection = Me.appearances
                    Me.appearanceHorizontalHolder.Appearance = value
                    Me.NotifyPropChange(ScrollBarPropertyIds.AppearanceHorizontal)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Guards every merge and every dispose step for the horizontal holder.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasAppearanceHorizontal() As Boolean
            Get
                Return Not Me.appearanceHorizontalHolder Is Nothing AndAlso Me.appearanceHorizontalHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Controls whether GetObjectData writes the AppearanceHorizontal entry.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeAppearanceHorizontal() As Boolean
            Return Me.HasAppearanceHorizontal AndAlso Me.appearanceHorizontalHolder.ShouldSerialize
        End Function

        ''' <summary>
        ''' Empties the holder and keeps it hooked. It notifies only when an appearance was held.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetAppearanceHorizontal()
            If Me.HasAppearanceHorizontal Then
                Me.appearanceHorizontalHolder.Reset()
                Me.NotifyPropChange(ScrollBarPropertyIds.AppearanceHorizontal)
            End If
        End Sub

#End Region

#Region "AppearanceVertical Property"
        ''' <summary>
        ''' Vertical variant of the general appearance. It is merged ahead of the general Appearance
        ''' when a Resolve method is called with Orientation.Vertical, which is also what every
        ''' obsolete overload passes.
        ''' </summary>
        <LocalizedDescription("LD_ScrollBarLook_P_AppearanceVertical"), LocalizedCategory("LC_Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property AppearanceVertical() As Infragistics.Win.AppearanceBase
            Get
                ' Same lazy creation, hooking and collection binding as the other appearance
                ' getters.
                If Me.appearanceVerticalHolder Is Nothing Then
                    Me.appearanceVerticalHolder = New AppearanceHolder()
                    AddHandler Me.appearanceVerticalHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Me.appearanceVerticalHolder.Collection = Me.appearances
                Return Me.appearanceVerticalHolder.Appearance
            End Get
            Set(ByVal value As Infragistics.Win.AppearanceBase)
                ' Accepted under the same three conditions as the other appearance setters. It
                ' notifies under ScrollBarPropertyIds.AppearanceVertical.
                If Me.appearanceVerticalHolder Is Nothing OrElse _
                    Not Me.appearanceVerticalHolder.HasAppearance OrElse _
                Not value Is Me.appearanceVerticalHolder.Appearance Then

                    If Me.appearanceVerticalHolder Is Nothing Then
                        Me.appearanceVerticalHolder = New AppearanceHolder()
                        AddHandler Me.appearanceVerticalHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If
                    Me.appearanceVerticalHolder.Collection = Me.appearances
                    Me.appearanceVerticalHolder.Appearance = value
                    Me.NotifyPropChange(ScrollBarPropertyIds.AppearanceVertical)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Guards every merge, every dispose step and the vertical branch of the track BackColor
        ''' derivation.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasAppearanceVertical() As Boolean
            Get
                Return Not Me.appearanceVerticalHolder Is Nothing AndAlso Me.appearanceVerticalHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Controls whether GetObjectData writes the AppearanceVertical entry.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeAppearanceVertical() As Boolean
            Return Me.HasAppearanceVertical AndAlso Me.appearanceVerticalHolder.ShouldSerialize
        End Function

        ''' <summary>
        ''' Empties the vertical holder without discarding it.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetAppearanceVertical()
            If Me.HasAppearanceVertical Then
                Me.appearanceVerticalHolder.Reset()
                Me.NotifyPropChange(ScrollBarPropertyIds.AppearanceVertical)
            End If
        End Sub

#End Region

#End Region

#End Region

#Region "ButtonAppearance properties"

#Region "Common ButtonAppearance methods"
        ''' <summary>
        ''' General button appearance. ResolveButtonAppearance merges it after the
        ''' orientation-specific button holder. ResolveScrollThumbAppearance also merges it after
        ''' the thumb layers, so thumbs pick up button settings the thumb layers leave unset.
        ''' </summary>
        <LocalizedDescription("LD_ScrollBarLook_P_ButtonAppearance"), LocalizedCategory("LC_Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property ButtonAppearance() As Infragistics.Win.AppearanceBase
            Get
                ' Lazily creates and hooks the holder, then rebinds its collection on every read.
                If Me.buttonAppearanceHolder Is Nothing Then
                    Me.buttonAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.buttonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Me.buttonAppearanceHolder.Collection = Me.appearances
                Return Me.buttonAppearanceHolder.Appearance
            End Get
            Set(ByVal value As Infragistics.Win.AppearanceBase)
                ' Accepted when there is no holder, the holder is empty, or the instance differs.
                ' It notifies under ScrollBarPropertyIds.ButtonAppearance.
                If Me.buttonAppearanceHolder Is Nothing OrElse _
                    Not Me.buttonAppearanceHolder.HasAppearance OrElse _
                Not value Is Me.buttonAppearanceHolder.Appearance Then

                    If Me.buttonAppearanceHolder Is Nothing Then
                        Me.buttonAppearanceHolder = New AppearanceHolder()
                        AddHandler Me.buttonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If
                    Me.buttonAppearanceHolder.Collection = Me.appearances
                    Me.buttonAppearanceHolder.Appearance = value
                    Me.NotifyPropChange(ScrollBarPropertyIds.ButtonAppearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Tested before each button merge in both the button and thumb resolvers.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasButtonAppearance() As Boolean
            Get
                Return Not Me.buttonAppearanceHolder Is Nothing AndAlso Me.buttonAppearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Controls whether GetObjectData writes the ButtonAppearance entry.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeButtonAppearance() As Boolean
            Return Me.HasButtonAppearance AndAlso Me.buttonAppearanceHolder.ShouldSerialize
        End Function

        ''' <summary>
        ''' Empties the holder and keeps it and its handler. It notifies only if something was held.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetButtonAppearance()
            If Me.HasButtonAppearance Then
                Me.buttonAppearanceHolder.Reset()
                Me.NotifyPropChange(ScrollBarPropertyIds.ButtonAppearance)
            End If
        End Sub
#End Region

#Region "ButtonAppearanceHorizontal properties"
        ''' <summary>
        ''' Horizontal button layer. It is merged before ButtonAppearance for horizontal bars in
        ''' both the button and thumb resolvers.
        ''' </summary>
        <LocalizedDescription("LD_ScrollBarLook_P_ButtonAppearanceHorizontal"), LocalizedCategory("LC_Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property ButtonAppearanceHorizontal() As Infragistics.Win.AppearanceBase
            Get
                ' Same lazy creation and collection binding as the other getters.
                If Me.buttonAppearanceHorizontalHolder Is Nothing Then
                    Me.buttonAppearanceHorizontalHolder = New AppearanceHolder()
                    AddHandler Me.buttonAppearanceHorizontalHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Me.buttonAppearanceHorizontalHolder.Collection = Me.appearances
                Return Me.buttonAppearanceHorizontalHolder.Appearance
            End Get
            Set(ByVal value As Infragistics.Win.AppearanceBase)
                ' Same acceptance rule as the other setters. It notifies under
                ' ScrollBarPropertyIds.ButtonAppearanceHorizontal.
                If Me.buttonAppearanceHorizontalHolder Is Nothing OrElse _
                    Not Me.buttonAppearanceHorizontalHolder.HasAppearance OrElse _
                Not value Is Me.buttonAppearanceHorizontalHolder.Appearance Then

                    If Me.buttonAppearanceHorizontalHolder Is Nothing Then
                        Me.buttonAppearanceHorizontalHolder = New AppearanceHolder()
                        AddHandler Me.buttonAppearanceHorizontalHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If
                    Me.buttonAppearanceHorizontalHolder.Collection = Me.appearances
                    Me.buttonAppearanceHorizontalHolder.Appearance = value
                    Me.NotifyPropChange(ScrollBarPropertyIds.ButtonAppearanceHorizontal)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Guards the horizontal button merges and the dispose step for this holder.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasButtonAppearanceHorizontal() As Boolean
            Get
                Return Not Me.buttonAppearanceHorizontalHolder Is Nothing AndAlso Me.buttonAppearanceHorizontalHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Controls whether GetObjectData writes the ButtonAppearanceHorizontal entry.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeButtonAppearanceHorizontal() As Boolean
            Return Me.HasButtonAppearanceHorizontal AndAlso Me.buttonAppearanceHorizontalHolder.ShouldSerialize
        End Function

        ''' <summary>
        ''' Empties the holder without releasing it.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetButtonAppearanceHorizontal()
            If Me.HasButtonAppearanceHorizontal Then
                Me.buttonAppearanceHorizontalHolder.Reset()
                Me.NotifyPropChange(ScrollBarPropertyIds.ButtonAppearanceHorizontal)
            End If
        End Sub

#End Region

#Region "ButtonAppearanceVertical properties"

        ''' <summary>
        ''' Vertical button layer. It is merged before ButtonAppearance for vertical bars in both
        ''' the button and thumb resolvers.
        ''' </summary>
        <LocalizedDescription("LD_ScrollBarLook_P_ButtonAppearanceVertical"), LocalizedCategory("LC_Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property ButtonAppearanceVertical() As Infragistics.Win.AppearanceBase
            Get
                ' Same lazy creation and collection binding as the other getters.
                If Me.buttonAppearanceVerticalHolder Is Nothing Then
                    Me.buttonAppearanceVerticalHolder = New AppearanceHolder()
                    AddHandler Me.buttonAppearanceVerticalHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Me.buttonAppearanceVerticalHolder.Collection = Me.appearances
                Return Me.buttonAppearanceVerticalHolder.Appearance
            End Get
            Set(ByVal value As Infragistics.Win.AppearanceBase)
                ' Same acceptance rule as the other setters. It notifies under
                ' ScrollBarPropertyIds.ButtonAppearanceVertical.
                If Me.buttonAppearanceVerticalHolder Is Nothing OrElse _
                    Not Me.buttonAppearanceVerticalHolder.HasAppearance OrElse _
                Not value Is Me.buttonAppearanceVerticalHolder.Appearance Then

                    If Me.buttonAppearanceVerticalHolder Is Nothing Then
                        Me.buttonAppearanceVerticalHolder = New AppearanceHolder()
                        AddHandler Me.buttonAppearanceVerticalHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If
                    Me.buttonAppearanceVerticalHolder.Collection = Me.appearances
                    Me.buttonAppearanceVerticalHolder.Appearance = value
                    Me.NotifyPropChange(ScrollBarPropertyIds.ButtonAppearanceVertical)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Guards the vertical button merges and the dispose step for this holder.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasButtonAppearanceVertical() As Boolean
            Get
                Return Not Me.buttonAppearanceVerticalHolder Is Nothing AndAlso Me.buttonAppearanceVerticalHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Controls whether GetObjectData writes the ButtonAppearanceVertical entry.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeButtonAppearanceVertical() As Boolean
            Return Me.HasButtonAppearanceVertical AndAlso Me.buttonAppearanceVerticalHolder.ShouldSerialize
        End Function

        ''' <summary>
        ''' Empties the holder without releasing it.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetButtonAppearanceVertical()
            If Me.HasButtonAppearanceVertical Then
                Me.buttonAppearanceVerticalHolder.Reset()
                Me.NotifyPropChange(ScrollBarPropertyIds.ButtonAppearanceVertical)
            End If
        End Sub
#End Region

#End Region
#End Region

#Region "ThumbAppearance Properties"

#Region "ThumbAppearance Property"
        ''' <summary>
        ''' General thumb layer. ResolveScrollThumbAppearance merges it after the
        ''' orientation-specific thumb holder and before any button layer.
        ''' </summary>
        <LocalizedDescription("LD_ScrollBarLook_P_ThumbAppearance"), LocalizedCategory("LC_Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property ThumbAppearance() As Infragistics.Win.AppearanceBase
            Get
                ' Same lazy creation and collection binding as the other getters.
                If Me.thumbAppearanceHolder Is Nothing Then
                    Me.thumbAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.thumbAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Me.thumbAppearanceHolder.Collection = Me.appearances
                Return Me.thumbAppearanceHolder.Appearance
            End Get
            Set(ByVal value As Infragistics.Win.AppearanceBase)
                ' Same acceptance rule as the other setters. It notifies under
                ' ScrollBarPropertyIds.ThumbAppearance.
                If Me.thumbAppearanceHolder Is Nothing OrElse _
                    Not Me.thumbAppearanceHolder.HasAppearance OrElse _
                Not value Is Me.thumbAppearanceHolder.Appearance Then

                    If Me.thumbAppearanceHolder Is Nothing Then
                        Me.thumbAppearanceHolder = New AppearanceHolder()
                        AddHandler Me.thumbAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If
                    Me.thumbAppearanceHolder.Collection = Me.appearances
                    Me.thumbAppearanceHolder.Appearance = value
                    Me.NotifyPropChange(ScrollBarPropertyIds.ThumbAppearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Guards the general thumb merge and the dispose step for this holder.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasThumbAppearance() As Boolean
            Get
                Return Not Me.thumbAppearanceHolder Is Nothing AndAlso Me.thumbAppearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Controls whether GetObjectData writes the ThumbAppearance entry.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeThumbAppearance() As Boolean
            Return Me.HasThumbAppearance AndAlso Me.thumbAppearanceHolder.ShouldSerialize
        End Function

        ''' <summary>
        ''' Empties the holder without releasing it.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetThumbAppearance()
            If Me.HasThumbAppearance Then
                Me.thumbAppearanceHolder.Reset()
                Me.NotifyPropChange(ScrollBarPropertyIds.ThumbAppearance)
            End If
        End Sub
#End Region

#Region "ThumbAppearanceHorizontal Property"
        ''' <summary>
        ''' Horizontal thumb layer. It is the first layer merged for a horizontal thumb when no
        ''' thumb callback is set.
        ''' </summary>
        <LocalizedDescription("LD_ScrollBarLook_P_ThumbAppearanceHorizontal"), LocalizedCategory("LC_Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property ThumbAppearanceHorizontal() As Infragistics.Win.AppearanceBase
            Get
                ' Same lazy creation and collection binding as the other getters.
                If Me.thumbAppearanceHorizontalHolder Is Nothing Then
                    Me.thumbAppearanceHorizontalHolder = New AppearanceHolder()
                    AddHandler Me.thumbAppearanceHorizontalHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Me.thumbAppearanceHorizontalHolder.Collection = Me.appearances
                Return Me.thumbAppearanceHorizontalHolder.Appearance
            End Get
            Set(ByVal value As Infragistics.Win.AppearanceBase)
                ' Same acceptance rule as the other setters. It notifies under
                ' ScrollBarPropertyIds.ThumbAppearanceHorizontal.
                If Me.thumbAppearanceHorizontalHolder Is Nothing OrElse _
                    Not Me.thumbAppearanceHorizontalHolder.HasAppearance OrElse _
                Not value Is Me.thumbAppearanceHorizontalHolder.Appearance Then

                    If Me.thumbAppearanceHorizontalHolder Is Nothing Then
                        Me.thumbAppearanceHorizontalHolder = New AppearanceHolder()
                        AddHandler Me.thumbAppearanceHorizontalHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If
                    Me.thumbAppearanceHorizontalHolder.Collection = Me.appearances
                    Me.thumbAppearanceHorizontalHolder.Appearance = value
                    Me.NotifyPropChange(ScrollBarPropertyIds.ThumbAppearanceHorizontal)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Guards the horizontal thumb merge and the dispose step for this holder.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasThumbAppearanceHorizontal() As Boolean
            Get
                Return Not Me.thumbAppearanceHorizontalHolder Is Nothing AndAlso Me.thumbAppearanceHorizontalHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Controls whether GetObjectData writes the ThumbAppearanceHorizontal entry.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeThumbAppearanceHorizontal() As Boolean
            Return Me.HasThumbAppearanceHorizontal AndAlso Me.thumbAppearanceHorizontalHolder.ShouldSerialize
        End Function

        ''' <summary>
        ''' Empties the holder without releasing it.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetThumbAppearanceHorizontal()
            If Me.HasThumbAppearanceHorizontal Then
                Me.thumbAppearanceHorizontalHolder.Reset()
                Me.NotifyPropChange(ScrollBarPropertyIds.ThumbAppearanceHorizontal)
            End If
        End Sub

#End Region

#Region "ThumbAppearanceVertical Property"
        ''' <summary>
        ''' Vertical thumb layer. It is the first layer merged for a vertical thumb when no thumb
        ''' callback is set.
        ''' </summary>
        <LocalizedDescription("LD_ScrollBarLook_P_ThumbAppearanceVertical"), LocalizedCategory("LC_Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property ThumbAppearanceVertical() As Infragistics.Win.AppearanceBase
            Get
                ' Same lazy creation and collection binding as the other getters.
                If Me.thumbAppearanceVerticalHolder Is Nothing Then
                    Me.thumbAppearanceVerticalHolder = New AppearanceHolder()
                    AddHandler Me.thumbAppearanceVerticalHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Me.thumbAppearanceVerticalHolder.Collection = Me.appearances
                Return Me.thumbAppearanceVerticalHolder.Appearance
            End Get
            Set(ByVal value As Infragistics.Win.AppearanceBase)
                ' Same acceptance rule as the other setters. It notifies under
                ' ScrollBarPropertyIds.ThumbAppearanceVertical.
                If Me.thumbAppearanceVerticalHolder Is Nothing OrElse _
                    Not Me.thumbAppearanceVerticalHolder.HasAppearance OrElse _
                Not value Is Me.thumbAppearanceVerticalHolder.Appearance Then

                    If Me.thumbAppearanceVerticalHolder Is Nothing Then
                        Me.thumbAppearanceVerticalHolder = New AppearanceHolder()
                        AddHandler Me.thumbAppearanceVerticalHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If
                    Me.thumbAppearanceVerticalHolder.Collection = Me.appearances
                    Me.thumbAppearanceVerticalHolder.Appearance = value
                    Me.NotifyPropChange(ScrollBarPropertyIds.ThumbAppearanceVertical)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Guards the vertical thumb merge and the dispose step for this holder.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasThumbAppearanceVertical() As Boolean
            Get
                Return Not Me.thumbAppearanceVerticalHolder Is Nothing AndAlso Me.thumbAppearanceVerticalHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Controls whether GetObjectData writes the ThumbAppearanceVertical entry.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeThumbAppearanceVertical() As Boolean
            Return Me.HasThumbAppearanceVertical AndAlso Me.thumbAppearanceVerticalHolder.ShouldSerialize
        End Function

        ''' <summary>
        ''' Empties the holder without releasing it.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetThumbAppearanceVertical()
            If Me.HasThumbAppearanceVertical Then
                Me.thumbAppearanceVerticalHolder.Reset()
                Me.NotifyPropChange(ScrollBarPropertyIds.ThumbAppearanceVertical)
            End If
        End Sub

#End Region

#End Region
#Region "TrackAppearance Properties"

#Region "Common TrackAppearance members"
        ''' <summary>
        ''' General track layer. ResolveScrollTrackAppearance merges it after the
        ''' orientation-specific track holder and before the track BackColor derivation.
        ''' </summary>
        <LocalizedDescription("LD_ScrollBarLook_P_TrackAppearance"), LocalizedCategory("LC_Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property TrackAppearance() As Infragistics.Win.AppearanceBase
            Get
                ' Same lazy creation and collection binding as the other getters.
                If Me.trackAppearanceHolder Is Nothing Then
                    Me.trackAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.trackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Me.trackAppearanceHolder.Collection = Me.appearances
                Return Me.trackAppearanceHolder.Appearance
            End Get
            Set(ByVal value As Infragistics.Win.AppearanceBase)
                ' Same acceptance rule as the other setters. It notifies under
                ' ScrollBarPropertyIds.TrackAppearance.
                If Me.trackAppearanceHolder Is Nothing OrElse _
                    Not Me.trackAppearanceHolder.HasAppearance OrElse _
                Not value Is Me.trackAppearanceHolder.Appearance Then

                    If Me.trackAppearanceHolder Is Nothing Then
                        Me.trackAppearanceHolder = New AppearanceHolder()
                        AddHandler Me.trackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If
                    Me.trackAppearanceHolder.Collection = Me.appearances
                    Me.trackAppearanceHolder.Appearance = value
                    Me.NotifyPropChange(ScrollBarPropertyIds.TrackAppearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Guards the general track merge and the dispose step for this holder.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasTrackAppearance() As Boolean
            Get
                Return Not Me.trackAppearanceHolder Is Nothing AndAlso Me.trackAppearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Controls whether GetObjectData writes the TrackAppearance entry.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeTrackAppearance() As Boolean
            Return Me.HasTrackAppearance AndAlso Me.trackAppearanceHolder.ShouldSerialize
        End Function

        ''' <summary>
        ''' Empties the holder without releasing it.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetTrackAppearance()
            If Me.HasTrackAppearance Then
                Me.trackAppearanceHolder.Reset()
                Me.NotifyPropChange(ScrollBarPropertyIds.TrackAppearance)
            End If
        End Sub
#End Region

#Region "TrackAppearanceHorizontal Property"
        ''' <summary>
        ''' Horizontal track layer. It is the first layer merged for a horizontal track when no
        ''' track callback is set.
        ''' </summary>
        <LocalizedDescription("LD_ScrollBarLook_P_TrackAppearanceHorizontal"), LocalizedCategory("LC_Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property TrackAppearanceHorizontal() As Infragistics.Win.AppearanceBase
            Get
                ' Same lazy creation and collection binding as the other getters.
                If Me.trackAppearanceHorizontalHolder Is Nothing Then
                    Me.trackAppearanceHorizontalHolder = New AppearanceHolder()
                    AddHandler Me.trackAppearanceHorizontalHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Me.trackAppearanceHorizontalHolder.Collection = Me.appearances
                Return Me.trackAppearanceHorizontalHolder.Appearance
            End Get
            Set(ByVal value As Infragistics.Win.AppearanceBase)
                ' Same acceptance rule as the other setters. It notifies under
                ' ScrollBarPropertyIds.TrackAppearanceHorizontal.
                If Me.trackAppearanceHorizontalHolder Is Nothing OrElse _
                    Not Me.trackAppearanceHorizontalHolder.HasAppearance OrElse _
                Not value Is Me.trackAppearanceHorizontalHolder.Appearance Then

                    If Me.trackAppearanceHorizontalHolder Is Nothing Then
                        Me.trackAppearanceHorizontalHolder = New AppearanceHolder()
                        AddHandler Me.trackAppearanceHorizontalHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If
                    Me.trackAppearanceHorizontalHolder.Collection = Me.appearances
                    Me.trackAppearanceHorizontalHolder.Appearance = value
                    Me.NotifyPropChange(ScrollBarPropertyIds.TrackAppearanceHorizontal)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Guards the horizontal track merge and the dispose step for this holder.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasTrackAppearanceHorizontal() As Boolean
            Get
                Return Not Me.trackAppearanceHorizontalHolder Is Nothing AndAlso Me.trackAppearanceHorizontalHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Controls whether GetObjectData writes the TrackAppearanceHorizontal entry.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeTrackAppearanceHorizontal() As Boolean
            Return Me.HasTrackAppearanceHorizontal AndAlso Me.trackAppearanceHorizontalHolder.ShouldSerialize
        End Function

        ''' <summary>
        ''' Empties the holder without releasing it.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetTrackAppearanceHorizontal()
            If Me.HasTrackAppearanceHorizontal Then
                Me.trackAppearanceHorizontalHolder.Reset()
                Me.NotifyPropChange(ScrollBarPropertyIds.TrackAppearanceHorizontal)
            End If
        End Sub
#End Region

#Region "TrackAppearanceVertical Property"
        ''' <summary>
        ''' Vertical track layer. It is the first layer merged for a vertical track when no track
        ''' callback is set.
        ''' </summary>
        <LocalizedDescription("LD_ScrollBarLook_P_TrackAppearanceVertical"), LocalizedCategory("LC_Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property TrackAppearanceVertical() As Infragistics.Win.AppearanceBase
            Get
                ' Same lazy creation and collection binding as the other getters.
                If Me.trackAppearanceVerticalHolder Is Nothing Then
                    Me.trackAppearanceVerticalHolder = New AppearanceHolder()
                    AddHandler Me.trackAppearanceVerticalHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Me.trackAppearanceVerticalHolder.Collection = Me.appearances
                Return Me.trackAppearanceVerticalHolder.Appearance
            End Get
            Set(ByVal value As Infragistics.Win.AppearanceBase)
                ' Same acceptance rule as the other setters. It notifies under
                ' ScrollBarPropertyIds.TrackAppearanceVertical.
                If Me.trackAppearanceVerticalHolder Is Nothing OrElse _
                    Not Me.trackAppearanceVerticalHolder.HasAppearance OrElse _
                Not value Is Me.trackAppearanceVerticalHolder.Appearance Then

                    If Me.trackAppearanceVerticalHolder Is Nothing Then
                        Me.trackAppearanceVerticalHolder = New AppearanceHolder()
                        AddHandler Me.trackAppearanceVerticalHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If
                    Me.trackAppearanceVerticalHolder.Collection = Me.appearances
                    Me.trackAppearanceVerticalHolder.Appearance = value
                    Me.NotifyPropChange(ScrollBarPropertyIds.TrackAppearanceVertical)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Guards the vertical track merge and the dispose step for this holder.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasTrackAppearanceVertical() As Boolean
            Get
                Return Not Me.trackAppearanceVerticalHolder Is Nothing AndAlso Me.trackAppearanceVerticalHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Controls whether GetObjectData writes the TrackAppearanceVertical entry.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeTrackAppearanceVertical() As Boolean
            Return Me.HasTrackAppearanceVertical AndAlso Me.trackAppearanceVerticalHolder.ShouldSerialize
        End Function

        ''' <summary>
        ''' Empties the holder without releasing it.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetTrackAppearanceVertical()
            If Me.HasTrackAppearanceVertical Then
                Me.trackAppearanceVerticalHolder.Reset()
                Me.NotifyPropChange(ScrollBarPropertyIds.TrackAppearanceVertical)
            End If
        End Sub

#End Region

#End Region

#End Region

#Region " Infrastructure "

#Region "Callback Property Backings"
        ''' <summary>
        ''' Setting a callback raises no notification, so a callback installed after drawing takes
        ''' effect only on the next resolve. ResolveAppearance consults it, and the button, thumb
        ''' and track resolvers all end by calling ResolveAppearance, so this callback replaces the
        ''' general, horizontal and vertical base layers and the system-color defaults for every
        ''' part.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property AppearanceCallback() As ResolveAppearanceCallback
            Get
                Return Me.appearanceCallbackValue
            End Get
            Set(ByVal value As ResolveAppearanceCallback)
                Me.appearanceCallbackValue = value
            End Set
        End Property

        ''' <summary>
        ''' Read by ResolveButtonAppearance, where it ends resolution. It is also read by
        ''' ResolveScrollThumbAppearance, where it is invoked and the button holders are still
        ''' merged afterwards.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property ButtonAppearanceCallback() As ResolveAppearanceCallback
            Get
                Return Me.buttonAppearanceCallbackValue
            End Get
            Set(ByVal value As ResolveAppearanceCallback)
                Me.buttonAppearanceCallbackValue = value
            End Set
        End Property

        ''' <summary>
        ''' Read only by ResolveScrollThumbAppearance. When set, it receives the data and nothing
        ''' else is merged for the thumb, not even the base appearance.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property ThumbAppearanceCallback() As ResolveAppearanceCallback
            Get
                Return Me.thumbAppearanceCallbackValue
            End Get
            Set(ByVal value As ResolveAppearanceCallback)
                Me.thumbAppearanceCallbackValue = value
            End Set
        End Property

        ''' <summary>
        ''' Read only by ResolveScrollTrackAppearance. When set, it also bypasses the derived track
        ''' BackColor and the base appearance chain.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property TrackAppearanceCallback() As ResolveAppearanceCallback
            Get
                Return Me.trackAppearanceCallbackValue
            End Get
            Set(ByVal value As ResolveAppearanceCallback)
                Me.trackAppearanceCallbackValue = value
            End Set
        End Property

#End Region

#Region "Initialize Appearances"

        ''' <summary>
        ''' Stores the collection for holders created later and pushes it into every holder that
        ''' already exists. This is the way to bind holders restored by the deserialization
        ''' constructor, which leaves the collection Nothing. It raises no notification.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub InitializeAppearances(ByVal appearances As AppearancesCollection)
            Me.appearances = appearances

            If Me.appearanceHolder IsNot Nothing Then
                Me.appearanceHolder.Collection = appearances
            End If

            If Me.appearanceHorizontalHolder IsNot Nothing Then
                Me.appearanceHorizontalHolder.Collection = appearances
            End If

            If Me.appearanceVerticalHolder IsNot Nothing Then
                Me.appearanceVerticalHolder.Collection = appearances
            End If

            If Me.buttonAppearanceHolder IsNot Nothing Then
                Me.buttonAppearanceHolder.Collection = appearances
            End If

            If Me.buttonAppearanceHorizontalHolder IsNot Nothing Then
                Me.buttonAppearanceHorizontalHolder.Collection = appearances
            End If

            If Me.buttonAppearanceVerticalHolder IsNot Nothing Then
                Me.buttonAppearanceVerticalHolder.Collection = appearances
            End If

            If Me.thumbAppearanceHolder IsNot Nothing Then
                Me.thumbAppearanceHolder.Collection = appearances
            End If

            If Me.thumbAppearanceHorizontalHolder IsNot Nothing Then
                Me.thumbAppearanceHorizontalHolder.Collection = appearances
            End If

            If Me.thumbAppearanceVerticalHolder IsNot Nothing Then
                Me.thumbAppearanceVerticalHolder.Collection = appearances
            End If

            If Me.trackAppearanceHolder IsNot Nothing Then
                Me.trackAppearanceHolder.Collection = appearances
            End If

            If Me.trackAppearanceHorizontalHolder IsNot Nothing Then
                Me.trackAppearanceHorizontalHolder.Collection = appearances
            End If

            If Me.trackAppearanceVerticalHolder IsNot Nothing Then
                Me.trackAppearanceVerticalHolder.Collection = appearances
            End If
        End Sub

#End Region

#Region "Method - Reset"

        ''' <summary>
        ''' Returns every serialized setting to its default: all twelve appearance holders, both
        ''' simple options and the tag. Each step notifies only if it changed something, so a look
        ''' already at defaults raises nothing. The callbacks are left as they are.
        ''' </summary>
        Public Sub Reset()

            Me.ResetAppearance()
            Me.ResetAppearanceHorizontal()
            Me.ResetAppearanceVertical()

            Me.ResetButtonAppearance()
            Me.ResetButtonAppearanceHorizontal()
            Me.ResetButtonAppearanceVertical()

            Me.ResetThumbAppearance()
            Me.ResetThumbAppearanceHorizontal()
            Me.ResetThumbAppearanceVertical()

            Me.ResetTrackAppearance()
            Me.ResetTrackAppearanceHorizontal()
            Me.ResetTrackAppearanceVertical()

            Me.ResetMinMaxButtonsVisible()
            Me.ResetScrollBarArrowStyle()

            ' Resets the base class tag, which ShouldSerialize and GetObjectData also include.
            Me.ResetTag()

        End Sub

#End Region

#Region "Method - ShouldSerialize"

        ''' <summary>
        ''' True as soon as any holder, option or the tag would be written by GetObjectData. OrElse
        ''' stops at the first True, so later checks are not run.
        ''' </summary>
        Public Function ShouldSerialize() As Boolean

            Return Me.ShouldSerializeAppearance OrElse _
                Me.ShouldSerializeAppearanceHorizontal OrElse _
                Me.ShouldSerializeAppearanceVertical OrElse _
                Me.ShouldSerializeButtonAppearance OrElse _
                Me.ShouldSerializeButtonAppearanceHorizontal OrElse _
                Me.ShouldSerializeButtonAppearanceVertical OrElse _
                Me.ShouldSerializeThumbAppearance OrElse _
                Me.ShouldSerializeThumbAppearanceHorizontal OrElse _
                Me.ShouldSerializeThumbAppearanceVertical OrElse _
                Me.ShouldSerializeTrackAppearance OrElse _
                Me.ShouldSerializeTrackAppearanceHorizontal OrElse _
                Me.ShouldSerializeTrackAppearanceVertical OrElse _
                Me.ShouldSerializeMinMaxButtonsVisible OrElse _
                Me.ShouldSerializeScrollBarArrowStyle OrElse _
                Me.ShouldSerializeTag

        End Function

#End Region

#Region "OnDispose"

        ''' <summary>
        ''' Only holders whose Has property is True are processed. For each one it detaches this
        ''' object's change handler, empties the holder and drops the reference, so those holders
        ''' can no longer call back into a disposed look. The base OnDispose runs last, after all
        ''' holders are handled.
        ''' </summary>
        Protected Overrides Sub OnDispose()

            ' unhook the PCEH
            '
            If Me.HasAppearance Then
                ' The handler is removed before Reset, so the reset itself cannot trigger a
                ' notification through OnSubObjectPropChanged during disposal.
                RemoveHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me.appearanceHolder.Reset()
                Me.appearanceHolder = Nothing
            End If

            ' unhook the PCEH
            '
            If Me.HasAppearanceHorizontal Then
                RemoveHandler Me.appearanceHorizontalHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me.appearanceHorizontalHolder.Reset()
                Me.appearanceHorizontalHolder = Nothing
            End If

            ' unhook the PCEH
            '
            If Me.HasAppearanceVertical Then
                RemoveHandler Me.appearanceVerticalHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me.appearanceVerticalHolder.Reset()
                Me.appearanceVerticalHolder = Nothing
            End If

            ' unhook the PCEH
            '
            If Me.HasButtonAppearance Then
                RemoveHandler Me.buttonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me.buttonAppearanceHolder.Reset()
                Me.buttonAppearanceHolder = Nothing
            End If

            ' unhook the PCEH
            '
            If Me.HasButtonAppearanceHorizontal Then
                RemoveHandler Me.buttonAppearanceHorizontalHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me.buttonAppearanceHorizontalHolder.Reset()
                Me.buttonAppearanceHorizontalHolder = Nothing
            End If

            ' unhook the PCEH
            '
            If Me.HasButtonAppearanceVertical Then
                RemoveHandler Me.buttonAppearanceVerticalHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me.buttonAppearanceVerticalHolder.Reset()
                Me.buttonAppearanceVerticalHolder = Nothing
            End If

            ' unhook the PCEH
            '
            If Me.HasThumbAppearance Then
                RemoveHandler Me.thumbAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me.thumbAppearanceHolder.Reset()
                Me.thumbAppearanceHolder = Nothing
            End If

            ' unhook the PCEH
            '
            If Me.HasThumbAppearanceHorizontal Then
                RemoveHandler Me.thumbAppearanceHorizontalHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me.thumbAppearanceHorizontalHolder.Reset()
                Me.thumbAppearanceHorizontalHolder = Nothing
            End If

            ' unhook the PCEH
            '
            If Me.HasThumbAppearanceVertical Then
                RemoveHandler Me.thumbAppearanceVerticalHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me.thumbAppearanceVerticalHolder.Reset()
                Me.thumbAppearanceVerticalHolder = Nothing
            End If

            ' unhook the PCEH
            '
            If Me.HasTrackAppearance Then
                RemoveHandler Me.trackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me.trackAppearanceHolder.Reset()
                Me.trackAppearanceHolder = Nothing
            End If

            ' unhook the PCEH
            '
            If Me.HasTrackAppearanceHorizontal Then
                RemoveHandler Me.trackAppearanceHorizontalHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me.trackAppearanceHorizontalHolder.Reset()
                Me.trackAppearanceHorizontalHolder = Nothing
            End If

            ' unhook the PCEH
            '
            If Me.HasTrackAppearanceVertical Then
                RemoveHandler Me.trackAppearanceVerticalHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me.trackAppearanceVerticalHolder.Reset()
                Me.trackAppearanceVerticalHolder = Nothing
            End If


            MyBase.OnDispose()

        End Sub

#End Region

#Region "OnSubObjectPropChanged"

        ''' <summary>
        ''' Routes a change coming from inside a holder to the property it belongs to. The source is
        ''' compared by reference with each holder's RootAppearance, and the first match is
        ''' re-raised with its ScrollBarPropertyIds value and the original info attached. Each Has
        ''' test runs before the holder is dereferenced, so Nothing holders are skipped. A change
        ''' whose source matches no holder is not forwarded.
        ''' </summary>
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChangeInfo As Infragistics.Shared.PropChangeInfo)
            If Me.HasAppearance AndAlso propChangeInfo.Source Is Me.appearanceHolder.RootAppearance Then
                Me.NotifyPropChange(ScrollBarPropertyIds.Appearance, propChangeInfo)
                Return
            End If
            If Me.HasAppearanceHorizontal AndAlso propChangeInfo.Source Is Me.appearanceHorizontalHolder.RootAppearance Then
                Me.NotifyPropChange(ScrollBarPropertyIds.AppearanceHorizontal, propChangeInfo)
                Return
            End If
            If Me.HasAppearanceVertical AndAlso propChangeInfo.Source Is Me.appearanceVerticalHolder.RootAppearance Then
                Me.NotifyPropChange(ScrollBarPropertyIds.AppearanceVertical, propChangeInfo)
                Return
            End If
            If Me.HasButtonAppearance AndAlso propChangeInfo.Source Is Me.buttonAppearanceHolder.RootAppearance Then
                Me.NotifyPropChange(ScrollBarPropertyIds.ButtonAppearance, propChangeInfo)
                Return
            End If
            If Me.HasButtonAppearanceHorizontal AndAlso propChangeInfo.Source Is Me.buttonAppearanceHorizontalHolder.RootAppearance Then
                Me.NotifyPropChange(ScrollBarPropertyIds.ButtonAppearanceHorizontal, propChangeInfo)
                Return
            End If
            If Me.HasButtonAppearanceVertical AndAlso propChangeInfo.Source Is Me.buttonAppearanceVerticalHolder.RootAppearance Then
                Me.NotifyPropChange(ScrollBarPropertyIds.ButtonAppearanceVertical, propChangeInfo)
                Return
            End If
            If Me.HasThumbAppearance AndAlso propChangeInfo.Source Is Me.thumbAppearanceHolder.RootAppearance Then
                Me.NotifyPropChange(ScrollBarPropertyIds.ThumbAppearance, propChangeInfo)
                Return
            End If
            If Me.HasThumbAppearanceHorizontal AndAlso propChangeInfo.Source Is Me.thumbAppearanceHorizontalHolder.RootAppearance Then
                Me.NotifyPropChange(ScrollBarPropertyIds.ThumbAppearanceHorizontal, propChangeInfo)
                Return
            End If
            If Me.HasThumbAppearanceVertical AndAlso propChangeInfo.Source Is Me.thumbAppearanceVerticalHolder.RootAppearance Then
                Me.NotifyPropChange(ScrollBarPropertyIds.ThumbAppearanceVertical, propChangeInfo)
                Return
            End If
            If Me.HasTrackAppearance AndAlso propChangeInfo.Source Is Me.trackAppearanceHolder.RootAppearance Then
                Me.NotifyPropChange(ScrollBarPropertyIds.TrackAppearance, propChangeInfo)
                Return
            End If
            If Me.HasTrackAppearanceHorizontal AndAlso propChangeInfo.Source Is Me.trackAppearanceHorizontalHolder.RootAppearance Then
                Me.NotifyPropChange(ScrollBarPropertyIds.TrackAppearanceHorizontal, propChangeInfo)
                Return
            End If
            If Me.HasTrackAppearanceVertical AndAlso propChangeInfo.Source Is Me.trackAppearanceVerticalHolder.RootAppearance Then
                Me.NotifyPropChange(ScrollBarPropertyIds.TrackAppearanceVertical, propChangeInfo)
                Return
            End If
        End Sub

#End Region

#Region "Method - Resolve"

        ''' <summary>
        ''' Kept for callers without an orientation. It resolves as Vertical, so horizontal holders
        ''' are never consulted through this overload.
        ''' </summary>
        <Obsolete("This method has been deprecated. An additional overload that accepts an UltraScrollbar 'Orientation' should be used instead.")> _
        Public Sub ResolveButtonAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Me.ResolveButtonAppearance(appearance, requestedProps, System.Windows.Forms.Orientation.Vertical)
        End Sub

        ''' <summary>
        ''' Resolves a button's appearance. A button callback takes over completely. Otherwise the
        ''' holder matching the orientation is merged first, then the general ButtonAppearance, then
        ''' ResolveAppearance adds the bar-wide layers and system defaults. For example, with
        ''' orientation Horizontal and both ButtonAppearanceHorizontal and ButtonAppearance set, the
        ''' horizontal holder is merged before the general one.
        ''' </summary>
        Public Sub ResolveButtonAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal orientation As System.Windows.Forms.Orientation)
            '// if there is a ButtonAppearanceCallback hooked up,
            '// then call it and that is all we will do
            If Not Me.ButtonAppearanceCallback Is Nothing Then
                Me.ButtonAppearanceCallback.Invoke(appearance, requestedProps)
                Return
            End If

            '// Otherwise, we will merge the button appearances
            If (Me.HasButtonAppearanceHorizontal AndAlso CInt(orientation) = System.Windows.Forms.Orientation.Horizontal) Then
                ' CInt(orientation) and the Orientation member compare the same underlying value
                ' as the Vertical test below. At most one of the two orientation branches runs per
                ' call.
                Me.ButtonAppearanceHorizontal.MergeData(appearance, requestedProps)
            End If
            If (Me.HasButtonAppearanceVertical AndAlso orientation = System.Windows.Forms.Orientation.Vertical) Then
                Me.ButtonAppearanceVertical.MergeData(appearance, requestedProps)
            End If
            If Me.HasButtonAppearance Then
                Me.ButtonAppearance.MergeData(appearance, requestedProps)
            End If

            '// Call the Regular "Appearance" Callback
            Me.ResolveAppearance(appearance, requestedProps, orientation)
        End Sub

        <Obsolete("This method has been deprecated. An additional overload that accepts an UltraScrollbar 'Orientation' should be used instead.")> _
        Public Sub ResolveScrollThumbAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Me.ResolveScrollThumbAppearance(appearance, requestedProps, System.Windows.Forms.Orientation.Vertical)
        End Sub

        ''' <summary>
        ''' Resolves the thumb. A thumb callback ends everything. Otherwise the thumb layers are
        ''' merged, then the button layers so that the thumb inherits button settings the thumb
        ''' layers leave unset, and finally ResolveAppearance. A button callback here is invoked,
        ''' but merging continues after it returns.
        ''' </summary>
        Public Sub ResolveScrollThumbAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal orientation As System.Windows.Forms.Orientation)
            '// if there is a ScrollThumbAppearanceCallback hooked up,
            '// then call it and that is all we will do
            If Not Me.ThumbAppearanceCallback Is Nothing Then
                Me.ThumbAppearanceCallback.Invoke(appearance, requestedProps)
                Return
            End If

            '// Thumb Appearance
            If (Me.HasThumbAppearanceHorizontal AndAlso CInt(orientation) = System.Windows.Forms.Orientation.Horizontal) Then
                Me.ThumbAppearanceHorizontal.MergeData(appearance, requestedProps)
            End If

            If (Me.HasThumbAppearanceVertical AndAlso orientation = System.Windows.Forms.Orientation.Vertical) Then
                Me.ThumbAppearanceVertical.MergeData(appearance, requestedProps)
            End If

            If Me.HasThumbAppearance Then
                Me.ThumbAppearance.MergeData(appearance, requestedProps)
            End If

            '// Button Appearance
            If Not Me.ButtonAppearanceCallback Is Nothing Then
                Me.ButtonAppearanceCallback.Invoke(appearance, requestedProps)
            End If

            If (Me.HasButtonAppearanceHorizontal AndAlso CInt(orientation) = System.Windows.Forms.Orientation.Horizontal) Then
                Me.ButtonAppearanceHorizontal.MergeData(appearance, requestedProps)
            End If

            If (Me.HasButtonAppearanceVertical AndAlso orientation = System.Windows.Forms.Orientation.Vertical) Then
                Me.ButtonAppearanceVertical.MergeData(appearance, requestedProps)
            End If

            If Me.HasButtonAppearance Then
                Me.ButtonAppearance.MergeData(appearance, requestedProps)
            End If

            '// Call the Regular "Appearance" Callback
            Me.ResolveAppearance(appearance, requestedProps, orientation)
        End Sub

        <Obsolete("This method has been deprecated. An additional overload that accepts an UltraScrollbar 'Orientation' should be used instead.")> _
        Public Sub ResolveScrollTrackAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Me.ResolveScrollTrackAppearance(appearance, requestedProps, System.Windows.Forms.Orientation.Vertical)
        End Sub

        ''' <summary>
        ''' Resolves the track. A track callback ends everything. Otherwise the orientation-specific
        ''' and general track holders are merged. If BackColor is still requested and unset, it is
        ''' derived from the bar-wide appearances or from system colors before ResolveAppearance
        ''' runs.
        ''' </summary>
        Public Sub ResolveScrollTrackAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal orientation As System.Windows.Forms.Orientation)
            '// if there is a TrackAppearanceCallback hooked up,
            '// then call it and that is all we will do
            If Not Me.TrackAppearanceCallback Is Nothing Then
                Me.TrackAppearanceCallback.Invoke(appearance, requestedProps)
                Return
            End If

            If (Me.HasTrackAppearanceHorizontal AndAlso CInt(orientation) = System.Windows.Forms.Orientation.Horizontal) Then
                Me.TrackAppearanceHorizontal.MergeData(appearance, requestedProps)
            End If

            If (Me.HasTrackAppearanceVertical AndAlso orientation = System.Windows.Forms.Orientation.Vertical) Then
                Me.TrackAppearanceVertical.MergeData(appearance, requestedProps)
            End If

            If Me.HasTrackAppearance Then
                Me.TrackAppearance.MergeData(appearance, requestedProps)
            End If

            ' Runs only when the caller asked for BackColor and no track layer supplied it.
            If CBool(requestedProps And AppearancePropFlags.BackColor) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                ' True when any bar-wide layer has an explicit BackColor, whatever the current
                ' orientation, so a vertical-only color still takes this branch on a horizontal
                ' bar.
                If (Me.HasAppearance AndAlso Me.Appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor)) OrElse _
                    (Me.HasAppearanceHorizontal AndAlso Me.AppearanceHorizontal.HasPropertyBeenSet(AppearancePropFlags.BackColor)) OrElse _
                    (Me.HasAppearanceVertical AndAlso Me.AppearanceVertical.HasPropertyBeenSet(AppearancePropFlags.BackColor)) Then
                    Dim scrollbarBaseColor As Color

                    ' Chooses the base color. The orientation-specific appearance wins when it
                    ' matches the requested orientation, otherwise the general Appearance is used.
                    ' Reading AppearanceHorizontal or AppearanceVertical here goes through the
                    ' lazy getters, so it can create an empty, hooked holder as a side effect
                    ' without any notification.
                    If Me.AppearanceHorizontal.HasPropertyBeenSet(AppearancePropFlags.BackColor) AndAlso CInt(orientation) = System.Windows.Forms.Orientation.Horizontal Then
                        scrollbarBaseColor = Me.AppearanceHorizontal.BackColor
                    ElseIf Me.AppearanceVertical.HasPropertyBeenSet(AppearancePropFlags.BackColor) AndAlso orientation = System.Windows.Forms.Orientation.Vertical Then
                        scrollbarBaseColor = Me.AppearanceVertical.BackColor
                    Else
                        scrollbarBaseColor = Me.Appearance.BackColor
                    End If

                    ' The general Appearance's BackColor decides the outcome. When it equals
                    ' SystemColors.Control, the track uses SystemColors.ScrollBar. Otherwise the
                    ' track gets DrawUtility.LightLight of the base color chosen above.
                    If Me.Appearance.BackColor = SystemColors.Control Then
                        appearance.BackColor = SystemColors.ScrollBar
                    Else
                        appearance.BackColor = Infragistics.Win.DrawUtility.LightLight(scrollbarBaseColor)
                    End If
                ElseIf Not XPThemes.IsThemeActive Then
                    appearance.BackColor = SystemColors.ControlLightLight

                    If CBool(requestedProps And AppearancePropFlags.BackColor2) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor2) Then
                        appearance.BackColor2 = SystemColors.Control
                        requestedProps = requestedProps And Not AppearancePropFlags.BackColor2
                    End If

                    If CBool(requestedProps And AppearancePropFlags.BackHatchStyle) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackHatchStyle) Then
                        appearance.BackHatchStyle = BackHatchStyle.Percent50
                        requestedProps = requestedProps And Not AppearancePropFlags.BackHatchStyle
                    End If
                Else
                    ' With a theme active and no bar-wide BackColor, the track uses the flat
                    ' ControlLight color and no hatch.
                    appearance.BackColor = SystemColors.ControlLight
                End If

                ' Clearing the BackColor flag keeps ResolveAppearance from merging another
                ' BackColor or applying its SystemColors.Control default over the derived color.
                ' Any AppearanceCallback also receives the flags without BackColor.
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If

            Me.ResolveAppearance(appearance, requestedProps, orientation)
        End Sub

        ''' <summary>
        ''' Backward-compatible overload that resolves as Vertical.
        ''' </summary>
        <Obsolete("This method has been deprecated. An additional overload that accepts an UltraScrollbar 'Orientation' should be used instead.")> _
        Public Sub ResolveAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            '// Resolve to orientation.Vertical by default for backwards compatibility
            Me.ResolveAppearance(appearance, requestedProps, System.Windows.Forms.Orientation.Vertical)

        End Sub

        ''' <summary>
        ''' Base of every resolve chain. The AppearanceCallback, when set, replaces everything
        ''' below, including the defaults. Otherwise the orientation-matching holder and then the
        ''' general Appearance are merged. Three fallbacks follow: BorderColor3DBase mirrors a
        ''' resolved BackColor, BackColor falls back to SystemColors.Control, and ForeColor falls
        ''' back to SystemColors.ControlText. Each fallback clears its flag once applied.
        ''' </summary>
        Public Sub ResolveAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal orientation As System.Windows.Forms.Orientation)

            If Not Me.AppearanceCallback Is Nothing Then
                Me.AppearanceCallback.Invoke(appearance, requestedProps)
                Return
            End If

            If Me.HasAppearanceHorizontal AndAlso CInt(orientation) = System.Windows.Forms.Orientation.Horizontal Then
                Me.AppearanceHorizontal.MergeData(appearance, requestedProps)
            End If

            If Me.HasAppearanceVertical AndAlso orientation = System.Windows.Forms.Orientation.Vertical Then
                Me.AppearanceVertical.MergeData(appearance, requestedProps)
            End If

            If Me.HasAppearance Then
                Me.Appearance.MergeData(appearance, requestedProps)
            End If

            '// If we are returning a BackColor when the BorderColor3DBase hasn't been set,
            '// then set the BorderColor3DBase to the same BackColor
            If (appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor3DBase)) Then
                ' Only filled when the caller requested BorderColor3DBase. For example, a resolved
                ' BackColor with an unset BorderColor3DBase gives 3D borders the same base color
                ' as the background.
                If CBool(requestedProps And AppearancePropFlags.BorderColor3DBase) = True Then
                    appearance.BorderColor3DBase = appearance.BackColor
                    requestedProps = requestedProps And Not AppearancePropFlags.BorderColor3DBase
                End If
            End If

            '// If the Control BackColor or ForeColor properties have not been set
            '// and the values returned for BackColor or ForeColor indicate that
            '// they should not be set to SystemColors.Control, then set them accordingly
            '// This is done here instead of the individual elements so that they behave
            '// consistently and can be set in one way or another depending on the
            '// User Appearance Properties set
            If CBool(requestedProps And AppearancePropFlags.BackColor) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) AndAlso appearance.BackColor <> Color.Transparent Then
                '// If the item is being drawn over a Form or Control object (or any object that
                '// implements WinControlAppearanceDataProvider, then set this control's Appearance
                '// to SystemColors.Control.
                appearance.BackColor = SystemColors.Control
                ' Clearing the flag tells the caller BackColor is resolved. The assignment is
                ' skipped when the data already carries Color.Transparent, so a transparent value
                ' is left in place even though it is not marked as set.
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If

            If CBool(requestedProps And AppearancePropFlags.ForeColor) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
                appearance.ForeColor = SystemColors.ControlText
                ' Last-resort foreground, applied only when requested and not supplied by any
                ' layer.
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If

        End Sub

#End Region

#Region "Method - Clone"

        ''' <summary>
        ''' Builds a copy that shares this look's appearances collection. Every held appearance is
        ''' cloned and assigned through the property setters, so the copy gets its own hooked
        ''' holders and raises its own notifications. Callbacks and the tag are not copied.
        ''' </summary>
        Public Function Clone() As ScrollBarLook

            ' create the new instance, using the same collection so the
            ' appearance data can be shared
            '
            Dim newZoomLevel As New ScrollBarLook(Me.appearances)

            ' Only holders whose Has property is True are copied. Empty holders stay Nothing on
            ' the copy, which keeps ShouldSerialize and Reset behaving the same for both objects.
            If Me.HasAppearance Then newZoomLevel.Appearance = DirectCast(Me.Appearance.Clone(), AppearanceBase)
            If Me.HasAppearanceHorizontal Then newZoomLevel.AppearanceHorizontal = DirectCast(Me.AppearanceHorizontal.Clone(), AppearanceBase)
            If Me.HasAppearanceVertical Then newZoomLevel.AppearanceVertical = DirectCast(Me.AppearanceVertical.Clone(), AppearanceBase)
            If Me.HasButtonAppearance Then newZoomLevel.ButtonAppearance = DirectCast(Me.ButtonAppearance.Clone(), AppearanceBase)
            If Me.HasButtonAppearanceHorizontal Then newZoomLevel.ButtonAppearanceHorizontal = DirectCast(Me.ButtonAppearanceHorizontal.Clone(), AppearanceBase)
            If Me.HasButtonAppearanceVertical Then newZoomLevel.ButtonAppearanceVertical = DirectCast(Me.ButtonAppearanceVertical.Clone(), AppearanceBase)
            If Me.HasThumbAppearance Then newZoomLevel.ThumbAppearance = DirectCast(Me.ThumbAppearance.Clone(), AppearanceBase)
            If Me.HasThumbAppearanceHorizontal Then newZoomLevel.ThumbAppearanceHorizontal = DirectCast(Me.ThumbAppearanceHorizontal.Clone(), AppearanceBase)
            If Me.HasThumbAppearanceVertical Then newZoomLevel.ThumbAppearanceVertical = DirectCast(Me.ThumbAppearanceVertical.Clone(), AppearanceBase)
            If Me.HasTrackAppearance Then newZoomLevel.TrackAppearance = DirectCast(Me.TrackAppearance.Clone(), AppearanceBase)
            If Me.HasTrackAppearanceHorizontal Then newZoomLevel.TrackAppearanceHorizontal = DirectCast(Me.TrackAppearanceHorizontal.Clone(), AppearanceBase)
            If Me.HasTrackAppearanceVertical Then newZoomLevel.TrackAppearanceVertical = DirectCast(Me.TrackAppearanceVertical.Clone(), AppearanceBase)

            ' Assigned straight to the field, so the copy raises no MinMaxButtonsVisible
            ' notification. The arrow style below goes through its setter and notifies if it is
            ' not the default.
            newZoomLevel.minMaxButtonsVisibleValue = Me.minMaxButtonsVisibleValue
            newZoomLevel.ScrollBarArrowStyle = Me.scrollBarArrowStyleValue

            Return newZoomLevel

        End Function

#End Region

#Region "ISerializable And IDeserializationCallback Methods"

        ''' <summary>
        ''' Extension point for subclasses. It runs after all of this class's entries and the tag
        ''' have been written to the SerializationInfo.
        ''' </summary>
        Protected Overridable Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        End Sub

        ''' <summary>
        ''' Extension point for subclasses. It runs after the restored holders have had their change
        ''' handlers attached.
        ''' </summary>
        Protected Overridable Sub OnDeserialization(ByVal sender As Object)
        End Sub

#End Region

#End Region

        ''' <summary>
        ''' Lists the property names that a preset of the requested type may set. The Appearance
        ''' flag is tested bitwise, so a combined PresetType that includes it still matches. Any
        ''' type without that flag yields an empty array rather than Nothing. The names must match
        ''' the public property names exactly.
        ''' </summary>
        Private Function ISupportPresets_GetPresetProperties(ByVal requestedType As PresetType) As String() Implements ISupportPresets.GetPresetProperties

            Dim arr As New System.Collections.ArrayList()

            If (requestedType And PresetType.Appearance) = PresetType.Appearance Then
                arr.Add("Appearance")
                arr.Add("AppearanceHorizontal")
                arr.Add("AppearanceVertical")
                arr.Add("ButtonAppearance")
                arr.Add("ButtonAppearanceHorizontal")
                arr.Add("ButtonAppearanceVertical")
                arr.Add("ThumbAppearance")
                arr.Add("ThumbAppearanceHorizontal")
                arr.Add("ThumbAppearanceVertical")
                arr.Add("TrackAppearance")
                arr.Add("TrackAppearanceHorizontal")
                arr.Add("TrackAppearanceVertical")

                ' The two non-appearance options are included with the appearance preset
                ' properties.
                arr.Add("MinMaxButtonsVisible")
                arr.Add("ScrollBarArrowStyle")

            End If

            ' ToArray with GetType(String) produces a typed String array, so the CType cast
            ' succeeds.
            Return CType(arr.ToArray(GetType(System.String)), String())
        End Function

        ''' <summary>
        ''' Constant name that identifies this object as a preset target.
        ''' </summary>
        Private Function ISupportPresets_GetPresetTargetTypeName() As String Implements ISupportPresets.GetPresetTargetTypeName
            Return "ScrollBarLook"
        End Function
    End Class

End Namespace
