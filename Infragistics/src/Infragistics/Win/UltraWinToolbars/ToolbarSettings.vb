' Stores the settings for one toolbar: docking, floating, hiding and customizing flags, border and
' grab-handle styles, padding, tool spacing, caption placement, and separate docked and floating
' appearances. Each setter ignores a value equal to the current one, calls VerifyCanBeModified,
' stores the value and reports the change through NotifyPropChange with the matching PropertyIds
' value. The ShouldSerializeX functions treat "Default" or -1 as unset and drive GetObjectData,
' the aggregate ShouldSerialize and designer persistence, while the ResetX methods go back through
' the setters. The deserialization constructor restores fields by looking up entry names in a
' shared table. The appearance holders are bound to the ToolbarsManager's Appearances collection,
' and Initialize wires their change events, which OnSubObjectPropChanged forwards.
#Region " Imports "

Imports System.Runtime.Serialization

Imports System
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization

#End Region


Namespace Infragistics.Win.UltraWinToolbars

#Region "ToolbarSettings Class"

    ''' <summary>
    ''' Specifies general settings for a Toolbar.
    ''' </summary>
    <Serializable(), TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class ToolbarSettings
        Inherits SettingsBase
        Implements ISerializable

        ''' <summary>
        ''' Shared across all instances and built once, by the first deserialization, mapping each
        ''' serialized entry name to its PropertyIds value so the constructor can switch on an enum
        ''' rather than compare strings.
        ''' </summary>
        Private Shared DeserializationOptimizationTable As Hashtable

        ''' <summary>
        ''' Created lazily by the appearance accessors or restored by deserialization; Nothing means
        ''' no appearance has been touched, which HasDockedAppearance and HasFloatingAppearance test
        ''' before using them.
        ''' </summary>
        Private dockedAppearanceHolder As AppearanceHolder = Nothing
        Private floatingAppearanceHolder As AppearanceHolder = Nothing

        ''' <summary>
        ''' The DefaultableBoolean and enum fields start at their Default member, and
        ''' ShouldSerializeX treats that member as unset, so only explicitly chosen values are
        ''' persisted.
        ''' </summary>
        Private _allowCustomize As DefaultableBoolean = DefaultableBoolean.Default
        Private _allowDockTop As DefaultableBoolean = DefaultableBoolean.Default
        Private _allowDockBottom As DefaultableBoolean = DefaultableBoolean.Default
        Private _allowDockLeft As DefaultableBoolean = DefaultableBoolean.Default
        Private _allowDockRight As DefaultableBoolean = DefaultableBoolean.Default
        Private _allowFloating As DefaultableBoolean = DefaultableBoolean.Default
        Private _allowHiding As DefaultableBoolean = DefaultableBoolean.Default
        Private _fillEntireRow As DefaultableBoolean = DefaultableBoolean.Default
        Private _borderStyleDocked As UIElementBorderStyle = UIElementBorderStyle.Default
        Private _grabHandleStyle As Infragistics.Win.UltraWinToolbars.GrabHandleStyle = Infragistics.Win.UltraWinToolbars.GrabHandleStyle.Default
        ''' <summary>
        ''' -1 marks an unset padding or spacing value. ShouldSerializeX compares against -1, so 0
        ''' is a real value that is persisted, while -1 is not.
        ''' </summary>
        Private _paddingTop As Integer = -1
        Private _paddingBottom As Integer = -1
        Private _paddingLeft As Integer = -1
        Private _paddingRight As Integer = -1
        Private _toolSpacing As Integer = -1

        ''' <summary>
        ''' Starts at TextPlacement.Default, the value ShouldSerializeCaptionPlacement treats as
        ''' unset.
        ''' </summary>
        Private _captionPlacement As TextPlacement = TextPlacement.Default

#Region "Constructor"

        ''' <summary>
        ''' Used within the assembly to create settings tied to an owner, which the base class
        ''' receives unchanged.
        ''' </summary>
        Friend Sub New(ByVal owner As Object)
            MyBase.New(owner)
        End Sub

#End Region

#Region "Deserialization Constructor"

        ''' <summary>
        ''' Special constructor used during deserialization to restore values from the serialized object
        ''' </summary>
        ''' <param name="info">SerializationInfo object that contains the properties of the serialized object.</param>
        ''' <param name="context">StreamingContext object that specifies the serialization context.</param>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' The base class restores its own state first. In VB the field initializers then run
            ' before the rest of this body, so any property missing from the stream keeps its
            ' Default or -1 value.
            MyBase.New(info, context)

            ' Load the DeserializationOptimizationTable if we haven't 
            ' yet, and get the associated enum for this property name.
            '
            If DeserializationOptimizationTable Is Nothing Then
                ' Populate the table of property names and their deserialization enum values.
                '
                Dim table As New Hashtable(38, 0.5F)

                table.Add("AllowCustomize", PropertyIds.AllowCustomize)
                table.Add("AllowDockTop", PropertyIds.AllowDockTop)
                table.Add("AllowDockBottom", PropertyIds.AllowDockBottom)
                table.Add("AllowDockLeft", PropertyIds.AllowDockLeft)
                table.Add("AllowDockRight", PropertyIds.AllowDockRight)
                table.Add("AllowFloating", PropertyIds.AllowFloating)
                table.Add("AllowHiding", PropertyIds.AllowHiding)
                table.Add("BorderStyleDocked", PropertyIds.BorderStyleDocked)
                table.Add("DockedAppearance", PropertyIds.DockedAppearance)
                table.Add("FillEntireRow", PropertyIds.FillEntireRow)
                table.Add("FloatingAppearance", PropertyIds.FloatingAppearance)
                table.Add("GrabHandleStyle", PropertyIds.GrabHandleStyle)
                table.Add("PaddingTop", PropertyIds.PaddingTop)
                table.Add("PaddingBottom", PropertyIds.PaddingBottom)
                table.Add("PaddingLeft", PropertyIds.PaddingLeft)
                table.Add("PaddingRight", PropertyIds.PaddingRight)
                ' The tag entry is keyed by TagSerializationName rather than a literal, so it
                ' matches whatever name the base type uses for it.
                table.Add(TagSerializationName, PropertyIds.ToolBaseTag)
                table.Add("CaptionPlacement", PropertyIds.CaptionPlacement)
                table.Add("ToolSpacing", PropertyIds.ToolSpacing)

                ' The table is fully built before it is published to the shared field, so a later
                ' constructor never sees a half-filled table.
                DeserializationOptimizationTable = table
            End If

            Dim propId As PropertyIds
            Dim val As Object

            ' Loop through the SerializationInfo.
            '
            Dim entry As SerializationEntry
            ' Entries are visited in stream order. Each lookup is by name, so the order in which
            ' GetObjectData wrote them does not matter.
            Dim enumerator As SerializationInfoEnumerator = info.GetEnumerator()

            Do While enumerator.MoveNext()
                entry = enumerator.Current

                ' For a name not in the table the Hashtable indexer returns Nothing. The TypeOf
                ' test below then fails and the entry is skipped, which lets entries owned by the
                ' base class or unknown to this type pass through harmlessly.
                val = DeserializationOptimizationTable(entry.Name)

                If TypeOf val Is PropertyIds Then
                    propId = DirectCast(val, PropertyIds)

                    ' Get the value from the serialized object and 
                    ' set the appropriate member variable.
                    '
                    Select Case propId

                        ' For each scalar property the current field value, still its initializer
                        ' default at this point, is passed to Utils.DeserializeProperty as the
                        ' third argument. The result is cast back to the field's type.
                        Case PropertyIds.AllowCustomize : Me._allowCustomize = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._allowCustomize), DefaultableBoolean)
                        Case PropertyIds.AllowDockTop : Me._allowDockTop = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._allowDockTop), DefaultableBoolean)
                        Case PropertyIds.AllowDockBottom : Me._allowDockBottom = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._allowDockBottom), DefaultableBoolean)
                        Case PropertyIds.AllowDockLeft : Me._allowDockLeft = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._allowDockLeft), DefaultableBoolean)
                        Case PropertyIds.AllowDockRight : Me._allowDockRight = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._allowDockRight), DefaultableBoolean)
                        Case PropertyIds.AllowFloating : Me._allowFloating = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._allowFloating), DefaultableBoolean)
                        Case PropertyIds.AllowHiding : Me._allowHiding = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._allowHiding), DefaultableBoolean)
                        Case PropertyIds.BorderStyleDocked : Me._borderStyleDocked = DirectCast(Utils.DeserializeProperty(entry, GetType(UIElementBorderStyle), Me._borderStyleDocked), UIElementBorderStyle)
                        ' The appearance holders are passed Nothing as the third argument rather
                        ' than a current value. No SubObjectPropChanged handler is attached here;
                        ' Initialize attaches one later.
                        Case PropertyIds.DockedAppearance : Me.dockedAppearanceHolder = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                        Case PropertyIds.FillEntireRow : Me._fillEntireRow = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._fillEntireRow), DefaultableBoolean)
                        Case PropertyIds.FloatingAppearance : Me.floatingAppearanceHolder = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                        Case PropertyIds.GrabHandleStyle : Me._grabHandleStyle = DirectCast(Utils.DeserializeProperty(entry, GetType(Infragistics.Win.UltraWinToolbars.GrabHandleStyle), Me._grabHandleStyle), Infragistics.Win.UltraWinToolbars.GrabHandleStyle)
                        Case PropertyIds.PaddingTop : Me._paddingTop = DirectCast(Utils.DeserializeProperty(entry, GetType(Integer), Me._paddingTop), Integer)
                        Case PropertyIds.PaddingBottom : Me._paddingBottom = DirectCast(Utils.DeserializeProperty(entry, GetType(Integer), Me._paddingBottom), Integer)
                        Case PropertyIds.PaddingLeft : Me._paddingLeft = DirectCast(Utils.DeserializeProperty(entry, GetType(Integer), Me._paddingLeft), Integer)
                        Case PropertyIds.PaddingRight : Me._paddingRight = DirectCast(Utils.DeserializeProperty(entry, GetType(Integer), Me._paddingRight), Integer)
                        ' The tag is handed to DeserializeTag with the whole entry instead of
                        ' being assigned to a field here.
                        Case PropertyIds.ToolBaseTag : Me.DeserializeTag(entry)
                        Case PropertyIds.CaptionPlacement : Me._captionPlacement = DirectCast(Utils.DeserializeProperty(entry, GetType(TextPlacement), Me._captionPlacement), TextPlacement)
                        Case PropertyIds.ToolSpacing : Me._toolSpacing = DirectCast(Utils.DeserializeProperty(entry, GetType(Integer), Me._toolSpacing), Integer)
                    End Select
                End If
            Loop


        End Sub


#End Region

#Region "ISerializable.GetObjectdata"

        ''' <summary>
        ''' Private explicit implementation of ISerializable. The base class writes its data first,
        ''' then each property is written only when its ShouldSerializeX says it differs from the
        ''' unset value. The names written here match the keys in DeserializationOptimizationTable,
        ''' which is what lets the deserialization constructor find them again. For example,
        ''' PaddingLeft = 0 is written as "PaddingLeft", while PaddingLeft = -1 is omitted and comes
        ''' back as -1 through the field initializer.
        ''' </summary>
        Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            MyBase.GetObjectData(info, context)

            If Me.ShouldSerializeAllowCustomize() Then
                Utils.SerializeProperty(info, "AllowCustomize", Me._allowCustomize)
            End If

            If Me.ShouldSerializeAllowDockTop() Then
                Utils.SerializeProperty(info, "AllowDockTop", Me._allowDockTop)
            End If

            If Me.ShouldSerializeAllowDockBottom() Then
                Utils.SerializeProperty(info, "AllowDockBottom", Me._allowDockBottom)
            End If

            If Me.ShouldSerializeAllowDockLeft() Then
                Utils.SerializeProperty(info, "AllowDockLeft", Me._allowDockLeft)
            End If

            If Me.ShouldSerializeAllowDockRight() Then
                Utils.SerializeProperty(info, "AllowDockRight", Me._allowDockRight)
            End If

            If Me.ShouldSerializeAllowFloating() Then
                Utils.SerializeProperty(info, "AllowFloating", Me._allowFloating)
            End If

            If Me.ShouldSerializeAllowHiding() Then
                Utils.SerializeProperty(info, "AllowHiding", Me._allowHiding)
            End If

            If Me.ShouldSerializeBorderStyleDocked() Then
                Utils.SerializeProperty(info, "BorderStyleDocked", Me._borderStyleDocked)
            End If

            ' The appearance holder is written as a whole object, and only when one exists, has an
            ' appearance and reports through its own ShouldSerialize that it has something to
            ' save.
            If Me.ShouldSerializeDockedAppearance() Then
                Utils.SerializeProperty(info, "DockedAppearance", Me.dockedAppearanceHolder)
            End If

            If Me.ShouldSerializeFillEntireRow() Then
                Utils.SerializeProperty(info, "FillEntireRow", Me._fillEntireRow)
            End If

            If Me.ShouldSerializeFloatingAppearance() Then
                Utils.SerializeProperty(info, "FloatingAppearance", Me.floatingAppearanceHolder)
            End If

            If Me.ShouldSerializeGrabHandleStyle() Then
                Utils.SerializeProperty(info, "GrabHandleStyle", Me._grabHandleStyle)
            End If

            If Me.ShouldSerializePaddingTop() Then
                Utils.SerializeProperty(info, "PaddingTop", Me._paddingTop)
            End If

            If Me.ShouldSerializePaddingBottom() Then
                Utils.SerializeProperty(info, "PaddingBottom", Me._paddingBottom)
            End If

            If Me.ShouldSerializePaddingLeft() Then
                Utils.SerializeProperty(info, "PaddingLeft", Me._paddingLeft)
            End If

            If Me.ShouldSerializePaddingRight() Then
                Utils.SerializeProperty(info, "PaddingRight", Me._paddingRight)
            End If

            If Me.ShouldSerializeCaptionPlacement() Then
                Utils.SerializeProperty(info, "CaptionPlacement", Me._captionPlacement)
            End If

            If Me.ShouldSerializeToolSpacing() Then
                Utils.SerializeProperty(info, "ToolSpacing", Me._toolSpacing)
            End If

        End Sub

#End Region

#Region "Properties"

#Region "AllowCustomize"

        ''' <summary>
        ''' Follows the pattern shared by the DefaultableBoolean properties below. Assigning the
        ''' current value does nothing: VerifyCanBeModified is not called and no change notification
        ''' is raised. A different value is first checked by VerifyCanBeModified, then stored, then
        ''' reported.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_ToolbarSettings_P_AllowCustomize")> _
        Public Property AllowCustomize() As DefaultableBoolean
            Get
                Return Me._allowCustomize
            End Get

            Set(ByVal Value As DefaultableBoolean)
                ' This equality guard keeps redundant assignments, such as repeated designer or
                ' Reset calls, from raising notifications or failing the modification check.
                If Value <> Me._allowCustomize Then
                    Me.VerifyCanBeModified()
                    Me._allowCustomize = Value

                    Me.NotifyPropChange(PropertyIds.AllowCustomize)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Used both by GetObjectData and by the aggregate ShouldSerialize. Any value other than
        ''' Default, whether True or False, counts as set.
        ''' </summary>
        Protected Function ShouldSerializeAllowCustomize() As Boolean
            Return Me._allowCustomize <> DefaultableBoolean.Default
        End Function

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetAllowCustomize()
            ' Goes through the property setter rather than the field, so resetting a non-default
            ' value still runs VerifyCanBeModified and raises the change notification. Resetting
            ' an already default value is a no-op.
            Me.AllowCustomize = DefaultableBoolean.Default
        End Sub

#End Region

#Region "AllowDockTop"

        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_ToolbarSettings_P_AllowDockTop")> _
        Public Property AllowDockTop() As DefaultableBoolean
            Get
                Return Me._allowDockTop
            End Get

            Set(ByVal Value As DefaultableBoolean)
                ' Compares with the stored value before any checks, so assigning the current value
                ' never triggers the modification check.
                If Value <> Me._allowDockTop Then
                    Me.VerifyCanBeModified()
                    Me._allowDockTop = Value

                    Me.NotifyPropChange(PropertyIds.AllowDockTop)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeAllowDockTop() As Boolean
            Return Me._allowDockTop <> DefaultableBoolean.Default
        End Function

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetAllowDockTop()
            Me.AllowDockTop = DefaultableBoolean.Default
        End Sub

#End Region

#Region "AllowDockBottom"

        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_ToolbarSettings_P_AllowDockBottom")> _
        Public Property AllowDockBottom() As DefaultableBoolean
            Get
                Return Me._allowDockBottom
            End Get

            Set(ByVal Value As DefaultableBoolean)
                ' Same guard, verify, store and notify sequence as AllowCustomize, reported under
                ' PropertyIds.AllowDockBottom.
                If Value <> Me._allowDockBottom Then
                    Me.VerifyCanBeModified()
                    Me._allowDockBottom = Value

                    Me.NotifyPropChange(PropertyIds.AllowDockBottom)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeAllowDockBottom() As Boolean
            Return Me._allowDockBottom <> DefaultableBoolean.Default
        End Function

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetAllowDockBottom()
            Me.AllowDockBottom = DefaultableBoolean.Default
        End Sub

#End Region

#Region "AllowDockLeft"

        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_ToolbarSettings_P_AllowDockLeft")> _
        Public Property AllowDockLeft() As DefaultableBoolean
            Get
                Return Me._allowDockLeft
            End Get

            Set(ByVal Value As DefaultableBoolean)
                ' Same guard, verify, store and notify sequence, reported under
                ' PropertyIds.AllowDockLeft.
                If Value <> Me._allowDockLeft Then
                    Me.VerifyCanBeModified()
                    Me._allowDockLeft = Value

                    Me.NotifyPropChange(PropertyIds.AllowDockLeft)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeAllowDockLeft() As Boolean
            Return Me._allowDockLeft <> DefaultableBoolean.Default
        End Function

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetAllowDockLeft()
            Me.AllowDockLeft = DefaultableBoolean.Default
        End Sub


#End Region

#Region "AllowDockRight"

        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_ToolbarSettings_P_AllowDockRight")> _
        Public Property AllowDockRight() As DefaultableBoolean
            Get
                Return Me._allowDockRight
            End Get

            Set(ByVal Value As DefaultableBoolean)
                ' Same guard, verify, store and notify sequence, reported under
                ' PropertyIds.AllowDockRight.
                If Value <> Me._allowDockRight Then
                    Me.VerifyCanBeModified()
                    Me._allowDockRight = Value

                    Me.NotifyPropChange(PropertyIds.AllowDockRight)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeAllowDockRight() As Boolean
            Return Me._allowDockRight <> DefaultableBoolean.Default
        End Function

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetAllowDockRight()
            Me.AllowDockRight = DefaultableBoolean.Default
        End Sub


#End Region

#Region "AllowFloating"

        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_ToolbarSettings_P_AllowFloating")> _
        Public Property AllowFloating() As DefaultableBoolean
            Get
                Return Me._allowFloating
            End Get

            Set(ByVal Value As DefaultableBoolean)
                ' Same guard, verify, store and notify sequence, reported under
                ' PropertyIds.AllowFloating.
                If Value <> Me._allowFloating Then
                    Me.VerifyCanBeModified()
                    Me._allowFloating = Value

                    Me.NotifyPropChange(PropertyIds.AllowFloating)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeAllowFloating() As Boolean
            Return Me._allowFloating <> DefaultableBoolean.Default
        End Function

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetAllowFloating()
            Me.AllowFloating = DefaultableBoolean.Default
        End Sub


#End Region

#Region "AllowHiding"

        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_ToolbarSettings_P_AllowHiding")> _
        Public Property AllowHiding() As DefaultableBoolean
            Get
                Return Me._allowHiding
            End Get

            Set(ByVal Value As DefaultableBoolean)
                ' Same guard, verify, store and notify sequence, reported under
                ' PropertyIds.AllowHiding.
                If Value <> Me._allowHiding Then
                    Me.VerifyCanBeModified()
                    Me._allowHiding = Value

                    Me.NotifyPropChange(PropertyIds.AllowHiding)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeAllowHiding() As Boolean
            Return Me._allowHiding <> DefaultableBoolean.Default
        End Function

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetAllowHiding()
            Me.AllowHiding = DefaultableBoolean.Default
        End Sub

#End Region

#Region "BorderStyleDocked"

        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_ToolbarSettings_P_BorderStyleDocked")> _
        Public Property BorderStyleDocked() As UIElementBorderStyle
            Get
                Return Me._borderStyleDocked
            End Get

            Set(ByVal Value As UIElementBorderStyle)
                ' Because VerifyCanBeModified runs before the enum check, a changed value is
                ' checked for modifiability even when it later turns out to be undefined.
                If Value <> Me._borderStyleDocked Then
                    Me.VerifyCanBeModified()

                    ' Rejects integers cast to UIElementBorderStyle that are not declared members.
                    ' The field is left unchanged and no notification is sent when the exception
                    ' is thrown.
                    If Not System.Enum.IsDefined(GetType(UIElementBorderStyle), Value) Then
                        Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString("LE_V2_Exception_61"))
                    End If

                    Me._borderStyleDocked = Value

                    Me.NotifyPropChange(PropertyIds.BorderStyleDocked)
                End If
            End Set
        End Property

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeBorderStyleDocked() As Boolean
            ' Default is the unset value. Any other defined border style is persisted.
            Return Me._borderStyleDocked <> UIElementBorderStyle.Default
        End Function

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetBorderStyleDocked()
            Me.BorderStyleDocked = UIElementBorderStyle.Default
        End Sub

#End Region

#Region "DockedAppearance"

        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_ToolbarSettings_P_DockedAppearance"), _
        DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)> _
        Public Property DockedAppearance() As AppearanceBase
            Get
                ' The getter creates the holder on first read and subscribes to its
                ' SubObjectPropChanged event, so callers can set sub-properties on the returned
                ' appearance without assigning one first.
                If Me.dockedAppearanceHolder Is Nothing Then
                    Me.dockedAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.dockedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                ' The holder's Collection is refreshed on every read whenever a ToolbarsManager is
                ' available, so the appearance is resolved against that manager's Appearances
                ' collection. With no manager the holder keeps whatever collection it had.
                If Me.ToolbarsManager IsNot Nothing Then
                    Me.dockedAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
                End If

                Return Me.dockedAppearanceHolder.Appearance
            End Get

            Set(ByVal Value As AppearanceBase)
                ' The setter skips work only when a holder exists, already has an appearance and
                ' Value is that same object, compared by reference. Assigning an equal but
                ' distinct appearance object still counts as a change.
                If Not (Me.dockedAppearanceHolder IsNot Nothing AndAlso Me.dockedAppearanceHolder.HasAppearance AndAlso Value Is Me.dockedAppearanceHolder.Appearance) Then
                    Me.VerifyCanBeModified()

                    ' The holder is created and subscribed the same way as in the getter, so a
                    ' first assignment works whether or not the property was read before.
                    If Me.dockedAppearanceHolder Is Nothing Then
                        Me.dockedAppearanceHolder = New AppearanceHolder()
                        AddHandler Me.dockedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    If Me.ToolbarsManager IsNot Nothing Then
                        Me.dockedAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
                    End If

                    ' Collection is set before Appearance, so the holder already knows the
                    ' manager's collection when it receives the value.
                    Me.dockedAppearanceHolder.Appearance = Value

                    Me.NotifyPropChange(PropertyIds.DockedAppearance)
                End If
            End Set
        End Property

        <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasDockedAppearance() As Boolean
            Get
                ' Checks for Nothing first so that asking the question never creates a holder,
                ' unlike reading DockedAppearance.
                Return Not Me.dockedAppearanceHolder Is Nothing AndAlso Me.dockedAppearanceHolder.HasAppearance
            End Get
        End Property

        Protected Function ShouldSerializeDockedAppearance() As Boolean
            ' Short-circuits so the holder's own ShouldSerialize is reached only when a holder
            ' with an appearance exists.
            Return Me.HasDockedAppearance AndAlso Me.dockedAppearanceHolder.ShouldSerialize
        End Function

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetDockedAppearance()
            ' With no holder or no appearance there is nothing to clear, so no notification is
            ' raised. Otherwise the holder is reset in place, keeping its event subscription, and
            ' the change is reported.
            If Me.HasDockedAppearance Then
                Me.dockedAppearanceHolder.Reset()
                Me.NotifyPropChange(PropertyIds.DockedAppearance)
            End If
        End Sub

#End Region

#Region "FillEntireRow"

        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_ToolbarSettings_P_FillEntireRow")> _
        Public Property FillEntireRow() As DefaultableBoolean
            Get
                Return Me._fillEntireRow
            End Get

            Set(ByVal Value As DefaultableBoolean)
                ' Same guard, verify, store and notify sequence as the other DefaultableBoolean
                ' properties, reported under PropertyIds.FillEntireRow.
                If Value <> Me._fillEntireRow Then
                    Me.VerifyCanBeModified()
                    Me._fillEntireRow = Value

                    Me.NotifyPropChange(PropertyIds.FillEntireRow)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeFillEntireRow() As Boolean
            Return Me._fillEntireRow <> DefaultableBoolean.Default
        End Function

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetFillEntireRow()
            Me.FillEntireRow = DefaultableBoolean.Default
        End Sub

#End Region

#Region "FloatingAppearance"

        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_ToolbarSettings_P_FloatingAppearance"), _
        DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)> _
        Public Property FloatingAppearance() As AppearanceBase
            Get
                ' Same lazy creation and subscription as DockedAppearance, using the separate
                ' floating holder so docked and floating appearances never share state.
                If Me.floatingAppearanceHolder Is Nothing Then
                    Me.floatingAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.floatingAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                ' The collection is rebound on each read whenever a ToolbarsManager exists.
                If Me.ToolbarsManager IsNot Nothing Then
                    Me.floatingAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
                End If

                Return Me.floatingAppearanceHolder.Appearance
            End Get

            Set(ByVal Value As AppearanceBase)
                ' Skips only when the same appearance object is reassigned to a holder that
                ' already has one. Any other assignment creates or reuses the holder, rebinds it,
                ' stores the value and notifies under PropertyIds.FloatingAppearance.
                If Not (Me.floatingAppearanceHolder IsNot Nothing AndAlso Me.floatingAppearanceHolder.HasAppearance AndAlso Value Is Me.floatingAppearanceHolder.Appearance) Then
                    Me.VerifyCanBeModified()

                    If Me.floatingAppearanceHolder Is Nothing Then
                        Me.floatingAppearanceHolder = New AppearanceHolder()
                        AddHandler Me.floatingAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    If Me.ToolbarsManager IsNot Nothing Then
                        Me.floatingAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
                    End If

                    Me.floatingAppearanceHolder.Appearance = Value

                    Me.NotifyPropChange(PropertyIds.FloatingAppearance)
                End If
            End Set
        End Property

        <DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
        BrowsableAttribute(False)> _
        Public ReadOnly Property HasFloatingAppearance() As Boolean
            Get
                ' Reports True only when a holder exists and it reports HasAppearance. It never
                ' creates the holder.
                Return Not Me.floatingAppearanceHolder Is Nothing AndAlso Me.floatingAppearanceHolder.HasAppearance
            End Get
        End Property

        Protected Function ShouldSerializeFloatingAppearance() As Boolean
            Return Me.HasFloatingAppearance AndAlso Me.floatingAppearanceHolder.ShouldSerialize
        End Function

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetFloatingAppearance()
            ' Skips resetting and notifying when there is no floating appearance to clear.
            If Me.HasFloatingAppearance Then
                Me.floatingAppearanceHolder.Reset()
                Me.NotifyPropChange(PropertyIds.FloatingAppearance)
            End If
        End Sub

#End Region

#Region "GrabHandleStyle"

        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_ToolbarSettings_P_GrabHandleStyle")> _
        Public Property GrabHandleStyle() As Infragistics.Win.UltraWinToolbars.GrabHandleStyle
            Get
                Return Me._grabHandleStyle
            End Get

            Set(ByVal Value As Infragistics.Win.UltraWinToolbars.GrabHandleStyle)
                ' As with BorderStyleDocked, an unchanged value returns early, and a changed one
                ' is checked by VerifyCanBeModified before the Enum.IsDefined check.
                If Value <> Me._grabHandleStyle Then
                    Me.VerifyCanBeModified()

                    ' An undefined GrabHandleStyle value raises InvalidEnumArgumentException and
                    ' leaves the stored style as it was.
                    If Not System.Enum.IsDefined(GetType(Infragistics.Win.UltraWinToolbars.GrabHandleStyle), Value) Then
                        Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString("LE_V2_Exception_62"))
                    End If

                    Me._grabHandleStyle = Value

                    Me.NotifyPropChange(PropertyIds.GrabHandleStyle)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Protected Friend, unlike the AllowX checks, so other types in the assembly can also ask
        ''' whether a grab handle style was set explicitly.
        ''' </summary>
        Protected Friend Function ShouldSerializeGrabHandleStyle() As Boolean
            Return Me._grabHandleStyle <> Infragistics.Win.UltraWinToolbars.GrabHandleStyle.Default
        End Function

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetGrabHandleStyle()
            Me.GrabHandleStyle = Infragistics.Win.UltraWinToolbars.GrabHandleStyle.Default
        End Sub

#End Region

#Region "PaddingTop"

        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_ToolbarSettings_P_PaddingTop")> _
        Public Property PaddingTop() As Integer
            Get
                Return Me._paddingTop
            End Get

            Set(ByVal Value As Integer)
                ' No range check is made, so any integer, including negative values other than -1,
                ' is stored as given. Only -1 is treated as unset by ShouldSerializePaddingTop.
                If Value <> Me._paddingTop Then
                    Me.VerifyCanBeModified()
                    Me._paddingTop = Value

                    Me.NotifyPropChange(PropertyIds.PaddingTop)
                End If
            End Set
        End Property

        Protected Friend Function ShouldSerializePaddingTop() As Boolean
            ' Example: PaddingTop = 0 returns True and is persisted, while PaddingTop = -1 returns
            ' False and is left out.
            Return Me._paddingTop <> -1
        End Function

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetPaddingTop()
            ' -1 restores the unset state through the setter, so a change from, say, 4 back to -1
            ' is verified and reported.
            Me.PaddingTop = -1
        End Sub

#End Region

#Region "PaddingBottom"

        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_ToolbarSettings_P_PaddingBottom")> _
        Public Property PaddingBottom() As Integer
            Get
                Return Me._paddingBottom
            End Get

            Set(ByVal Value As Integer)
                ' Same pattern as PaddingTop: no range check, and -1 means unset.
                If Value <> Me._paddingBottom Then
                    Me.VerifyCanBeModified()
                    Me._paddingBottom = Value

                    Me.NotifyPropChange(PropertyIds.PaddingBottom)
                End If
            End Set
        End Property

        Protected Friend Function ShouldSerializePaddingBottom() As Boolean
            Return Me._paddingBottom <> -1
        End Function

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetPaddingBottom()
            Me.PaddingBottom = -1
        End Sub

#End Region

#Region "PaddingLeft"

        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_ToolbarSettings_P_PaddingLeft")> _
        Public Property PaddingLeft() As Integer
            Get
                Return Me._paddingLeft
            End Get

            Set(ByVal Value As Integer)
                ' Same pattern as PaddingTop: no range check, and -1 means unset.
                If Value <> Me._paddingLeft Then
                    Me.VerifyCanBeModified()
                    Me._paddingLeft = Value

                    Me.NotifyPropChange(PropertyIds.PaddingLeft)
                End If
            End Set
        End Property

        Protected Friend Function ShouldSerializePaddingLeft() As Boolean
            Return Me._paddingLeft <> -1
        End Function

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetPaddingLeft()
            Me.PaddingLeft = -1
        End Sub

#End Region

#Region "PaddingRight"

        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_ToolbarSettings_P_PaddingRight")> _
        Public Property PaddingRight() As Integer
            Get
                Return Me._paddingRight
            End Get

            Set(ByVal Value As Integer)
                ' Same pattern as PaddingTop: no range check, and -1 means unset.
                If Value <> Me._paddingRight Then
                    Me.VerifyCanBeModified()
                    Me._paddingRight = Value

                    Me.NotifyPropChange(PropertyIds.PaddingRight)
                End If
            End Set
        End Property

        Protected Friend Function ShouldSerializePaddingRight() As Boolean
            Return Me._paddingRight <> -1
        End Function

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetPaddingRight()
            Me.PaddingRight = -1
        End Sub

#End Region

#Region "CaptionPlacement"

        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_ToolbarSettings_P_CaptionPlacement")> _
        Public Property CaptionPlacement() As TextPlacement
            Get
                Return Me._captionPlacement
            End Get
            Set(ByVal Value As TextPlacement)
                ' Guard, modification check and enum validation, in the same order as
                ' BorderStyleDocked.
                If Value <> Me._captionPlacement Then
                    Me.VerifyCanBeModified()

                    ' An undefined TextPlacement value raises InvalidEnumArgumentException before
                    ' the field is touched.
                    If Not System.Enum.IsDefined(GetType(TextPlacement), Value) Then
                        Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString("LE_V2_Exception_63"))
                    End If

                    Me._captionPlacement = Value
                    Me.NotifyPropChange(PropertyIds.CaptionPlacement)
                End If
            End Set
        End Property

        Protected Friend Function ShouldSerializeCaptionPlacement() As Boolean
            ' TextPlacement.Default counts as unset. Any other defined placement is persisted.
            Return Me._captionPlacement <> TextPlacement.Default
        End Function

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetCaptionPlacement()
            Me.CaptionPlacement = TextPlacement.Default
        End Sub

#End Region

#Region "ToolSpacing"

        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_ToolbarSettings_P_ToolSpacing")> _
        Public Property ToolSpacing() As Integer
            Get
                Return Me._toolSpacing
            End Get
            Set(ByVal Value As Integer)
                ' Like the padding properties, any integer is stored, and -1 is the unset value
                ' checked by ShouldSerializeToolSpacing.
                If Value <> Me._toolSpacing Then
                    Me.VerifyCanBeModified()
                    Me._toolSpacing = Value
                    Me.NotifyPropChange(PropertyIds.ToolSpacing)
                End If
            End Set
        End Property

        Protected Friend Function ShouldSerializeToolSpacing() As Boolean
            Return Me._toolSpacing <> -1
        End Function

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Sub ResetToolSpacing()
            Me.ToolSpacing = -1
        End Sub

#End Region


#End Region

#Region "Methods"

        ''' <summary>
        ''' Reset
        ''' </summary>
        Public Overrides Sub Reset()
            ' The base class resets its own state first. Each ResetX then goes through its
            ' property setter, so only properties that actually change are verified and raise a
            ' notification. An object already at its defaults produces no notifications from this
            ' class.
            MyBase.Reset()

            Me.ResetAllowCustomize()
            Me.ResetAllowDockBottom()
            Me.ResetAllowDockLeft()
            Me.ResetAllowDockRight()
            Me.ResetAllowDockTop()
            Me.ResetAllowFloating()
            Me.ResetAllowHiding()
            Me.ResetBorderStyleDocked()
            ' The appearance resets clear their holders in place and notify only when an
            ' appearance exists. They do not discard the holders.
            Me.ResetDockedAppearance()
            Me.ResetFillEntireRow()
            Me.ResetFloatingAppearance()
            Me.ResetGrabHandleStyle()
            Me.ResetPaddingBottom()
            Me.ResetPaddingLeft()
            Me.ResetPaddingRight()
            Me.ResetPaddingTop()
            Me.ResetCaptionPlacement()
            Me.ResetToolSpacing()

        End Sub

#End Region

#Region "OnSubObjectPropChanged"

        ''' <summary>
        ''' Change events from both holders arrive here through SubObjectPropChangeHandler. The
        ''' source is compared by reference with each holder's RootAppearance so the change can be
        ''' re-raised under the matching property id, with the original change info attached. The
        ''' docked holder is tested first. A source matching neither holder goes to the base class.
        ''' </summary>
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
            If Me.HasDockedAppearance AndAlso Me.dockedAppearanceHolder.RootAppearance Is propChange.Source Then
                Me.NotifyPropChange(PropertyIds.DockedAppearance, propChange)
            ElseIf Me.HasFloatingAppearance AndAlso Me.floatingAppearanceHolder.RootAppearance Is propChange.Source Then
                Me.NotifyPropChange(PropertyIds.FloatingAppearance, propChange)
            Else

                MyBase.OnSubObjectPropChanged(propChange)
            End If
        End Sub

#End Region

        ''' <summary>
        ''' The base initialization runs first. After that, when a ToolbarsManager is available, any
        ''' existing holders are rebound to its Appearances collection. This covers holders restored
        ''' by the deserialization constructor, which were created without a collection or event
        ''' handler.
        ''' </summary>
        Protected Friend Overrides Sub Initialize(ByVal owner As Object)
            MyBase.Initialize(owner)

            If Me.ToolbarsManager IsNot Nothing Then
                If Not Me.dockedAppearanceHolder Is Nothing Then
                    Me.dockedAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
                    ' The handler is removed before it is added so that a holder already
                    ' subscribed by an appearance accessor does not end up with two subscriptions.
                    ' Without this, each change would be forwarded twice, and repeated Initialize
                    ' calls would add more.
                    RemoveHandler Me.dockedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    AddHandler Me.dockedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me.floatingAppearanceHolder Is Nothing Then
                    Me.floatingAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
                    RemoveHandler Me.floatingAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    AddHandler Me.floatingAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
            End If
        End Sub

        ''' <summary>
        ''' Reports True when the base class or any single property here has something to persist.
        ''' OrElse stops at the first True, so later checks are skipped. The same per-property
        ''' checks decide which entries GetObjectData writes, so this result and the serialized
        ''' content agree on every property listed here.
        ''' </summary>
        Protected Friend Overrides Function ShouldSerialize() As Boolean
            Return MyBase.ShouldSerialize() _
                    OrElse Me.ShouldSerializeAllowCustomize() _
                    OrElse Me.ShouldSerializeAllowDockBottom() _
                    OrElse Me.ShouldSerializeAllowDockLeft() _
                    OrElse Me.ShouldSerializeAllowDockRight() _
                    OrElse Me.ShouldSerializeAllowDockTop() _
                    OrElse Me.ShouldSerializeAllowFloating() _
                    OrElse Me.ShouldSerializeAllowHiding() _
                    OrElse Me.ShouldSerializeBorderStyleDocked() _
                    OrElse Me.ShouldSerializeDockedAppearance() _
                    OrElse Me.ShouldSerializeFillEntireRow() _
                    OrElse Me.ShouldSerializeFloatingAppearance() _
                    OrElse Me.ShouldSerializeGrabHandleStyle() _
                    OrElse Me.ShouldSerializePaddingBottom() _
                    OrElse Me.ShouldSerializePaddingLeft() _
                    OrElse Me.ShouldSerializePaddingRight() _
                    OrElse Me.ShouldSerializePaddingTop() _
                    OrElse Me.ShouldSerializeCaptionPlacement() _
                    OrElse Me.ShouldSerializeToolSpacing()
        End Function

    End Class

#End Region

End Namespace
