' Holds a tool's per-instance settings (small and large appearances, caption, display style and
' three widths) with change notification, design-time ShouldSerialize/Reset pairs and name-keyed
' binary serialization. The serialization constructor reads back exactly the entries GetObjectData
' wrote, and GetObjectData writes only values that differ from their defaults. The width
' properties are governed by the owning tool's ShouldSerializeWidthProperties: when it is False
' they read as WidthResolved, refuse assignment and are never serialized. MergeAppearance chooses
' one appearance slot by phase, placement and image size, and Has* checks keep lookups from
' creating appearance objects.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization

Namespace Infragistics.Win.UltraWinToolbars

#Region "ToolPropsBase"
    ''' <summary>
    ''' Base class for all ToolProp object. Used only to inherit from in the
    ''' ToolBase class. Do not use directly.
    ''' </summary>
    Public MustInherit Class ToolPropsBase

        Inherits SubObjectBase

#Region "Abstract Members"

        ''' <summary>
        ''' Can be Nothing; the width guards and VerifyCanBeModified treat a missing tool as having
        ''' no restrictions, but ShouldSerialize of the widths then returns False.
        ''' </summary>
        Protected Friend MustOverride ReadOnly Property Tool() As ToolBase

        Protected Friend MustOverride ReadOnly Property ToolbarsManager() As UltraToolbarsManager

#End Region

#Region "Member Variables"

        ''' <summary>
        ''' The appearance objects stay Nothing until their property is first read.
        ''' </summary>
        Private _appearancesSmall As ToolAppearances = Nothing
        Private _appearancesLarge As ToolAppearances = Nothing
        Private _displayStyle As ToolDisplayStyle = ToolDisplayStyle.Default
        ''' <summary>
        ''' -1 marks each width as not set; ShouldSerializeMaxWidth and ShouldSerializeMinWidth test
        ''' for exactly -1, and ShouldSerializeWidth tests for any negative value.
        ''' </summary>
        Private _width As Int32 = -1
        Private _minWidth As Int32 = -1
        Private _maxWidth As Int32 = -1
        Private _caption As System.String = String.Empty

#End Region

#Region "Constructor"

        ' make the default ctor internal so it cannot be created publicly, but it is
        ' present to allow ToolProps created in designer to be serialized/deserialized properly
        Friend Sub New()

        End Sub

        ''' <summary>
        ''' Makes a deep copy of a ToolProp object. 
        ''' </summary>
        ''' <param name="info"></param>
        ''' <param name="context"></param>
        ''' <remarks>This is the default serialization constructor.</remarks>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

            ' Every entry is matched by name and names that do not match are ignored, so a value
            ' absent from the stream keeps its field default; the current field value is passed as
            ' the fallback argument.
            Dim entry As SerializationEntry
            Dim infoEnum As SerializationInfoEnumerator = info.GetEnumerator()
            Do While infoEnum.MoveNext
                entry = infoEnum.Current

                Select Case entry.Name
                    Case "AppearancesSmall"
                        Me._appearancesSmall = DirectCast(Utils.DeserializeProperty(entry, GetType(ToolAppearances), Nothing), ToolAppearances)
                    Case "AppearancesLarge"
                        Me._appearancesLarge = DirectCast(Utils.DeserializeProperty(entry, GetType(ToolAppearances), Nothing), ToolAppearances)
                    Case "Caption"
                        Me._caption = DirectCast(Utils.DeserializeProperty(entry, GetType(System.String), Me._caption), String)
                    Case "DisplayStyle"
                        Me._displayStyle = DirectCast(Utils.DeserializeProperty(entry, GetType(ToolDisplayStyle), Me._displayStyle), ToolDisplayStyle)
                    Case "MaxWidth"
                        Me._maxWidth = DirectCast(Utils.DeserializeProperty(entry, GetType(System.Int32), Me._maxWidth), Integer)
                    Case "MinWidth"
                        Me._minWidth = DirectCast(Utils.DeserializeProperty(entry, GetType(System.Int32), Me._minWidth), Integer)
                    ' The tag entry is read by the base class under its shared name.
                    Case TagSerializationName
                        Me.DeserializeTag(entry)
                    Case "Width"
                        Me._width = DirectCast(Utils.DeserializeProperty(entry, GetType(System.Int32), Me._width), Integer)
                End Select
            Loop

        End Sub

        ''' <summary>
        ''' Manual serialization routine. Supports ISerializable interface.
        ''' </summary>
        ''' <param name="info"></param>
        ''' <param name="context"></param>
        Protected Overridable Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)

            ' Each value is written only when its ShouldSerialize test passes, so a width is
            ' omitted when Tool is Nothing even if it was set; the entry names match the cases in
            ' the constructor above.
            If Me.ShouldSerializeAppearancesSmall Then
                Utils.SerializeProperty(info, "AppearancesSmall", Me._appearancesSmall)
            End If

            If Me.ShouldSerializeAppearancesLarge Then
                Utils.SerializeProperty(info, "AppearancesLarge", Me._appearancesLarge)
            End If

            If Me.ShouldSerializeCaption Then
                Utils.SerializeProperty(info, "Caption", Me._caption)
            End If

            If Me.ShouldSerializeDisplayStyle Then
                Utils.SerializeProperty(info, "DisplayStyle", Me._displayStyle)
            End If

            If Me.ShouldSerializeMaxWidth Then
                Utils.SerializeProperty(info, "MaxWidth", Me._maxWidth)
            End If

            If Me.ShouldSerializeMinWidth Then
                Utils.SerializeProperty(info, "MinWidth", Me._minWidth)
            End If

            If Me.ShouldSerializeWidth Then
                Utils.SerializeProperty(info, "Width", Me._width)
            End If

            Me.SerializeTag(info)
        End Sub

#End Region

#Region "OnSubObjectPropChanged"

        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
            ' The source is matched by reference to decide which property id to raise; a change
            ' from any other sub-object is not passed on.
            If Me._appearancesSmall Is propChange.Source Then
                Me.NotifyPropChange(PropertyIds.AppearancesSmall, propChange)
            ElseIf Me._appearancesLarge Is propChange.Source Then
                Me.NotifyPropChange(PropertyIds.AppearancesLarge, propChange)
            End If
        End Sub

#End Region

#Region "ToString"

        Public Overrides Function ToString() As String
            Return String.Empty
        End Function

#End Region

#Region "Public Properties"

#Region "AppearancesSmall"

        <LocalizedCategory("LC_Appearance"), _
    LocalizedDescription("LD_ToolPropsBase_P_AppearancesSmall"), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property AppearancesSmall() As ToolAppearances
            Get
                ' Reading this property creates the object and hooks its changes into
                ' OnSubObjectPropChanged; use HasAppearancesSmall to test without creating it.
                If Me._appearancesSmall Is Nothing Then
                    Me._appearancesSmall = New ToolAppearances(Me)
                    AddHandler Me._appearancesSmall.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Return Me._appearancesSmall
            End Get
        End Property

        <Browsable(False), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasAppearancesSmall() As Boolean
            Get
                Return Nothing IsNot Me._appearancesSmall
            End Get
        End Property

        Protected Function ShouldSerializeAppearancesSmall() As Boolean
            ' An appearance object that exists but holds only defaults is not serialized.
            Return Me._appearancesSmall IsNot Nothing AndAlso Me._appearancesSmall.ShouldSerialize()
        End Function

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetAppearancesSmall()
            ' Resets the existing object in place, keeping it and its handler; with no object
            ' there is nothing to reset and no notification.
            If Not Me._appearancesSmall Is Nothing Then
                Me._appearancesSmall.Reset()
                Me.NotifyPropChange(PropertyIds.AppearancesSmall)
            End If
        End Sub

#End Region

#Region "AppearancesLarge"

        <LocalizedCategory("LC_Appearance"), _
         LocalizedDescription("LD_ToolPropsBase_P_AppearancesLarge"), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property AppearancesLarge() As ToolAppearances
            Get
                If Me._appearancesLarge Is Nothing Then
                    Me._appearancesLarge = New ToolAppearances(Me)
                    AddHandler Me._appearancesLarge.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Return Me._appearancesLarge
            End Get
        End Property

        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasAppearancesLarge() As Boolean
            Get
                Return Nothing IsNot Me._appearancesLarge
            End Get
        End Property

        Protected Function ShouldSerializeAppearancesLarge() As Boolean
            Return Me._appearancesLarge IsNot Nothing AndAlso Me._appearancesLarge.ShouldSerialize()
        End Function

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetAppearancesLarge()
            If Not Me._appearancesLarge Is Nothing Then
                Me._appearancesLarge.Reset()
                Me.NotifyPropChange(PropertyIds.AppearancesLarge)
            End If
        End Sub

#End Region

#Region "Caption"

        <LocalizedCategory("LC_Data"), _
        Localizable(True), _
        LocalizedDescription("LD_ToolPropsBase_P_Caption")> _
        Public Property Caption() As System.String
            Get
                Return Me._caption
            End Get
            Set(ByVal Value As System.String)
                ' VB string comparison treats Nothing as equal to an empty string, so assigning
                ' Nothing to an empty caption changes nothing and raises no notification.
                If Me._caption <> Value Then
                    Me.VerifyCanBeModified()

                    Me._caption = Value
                    Me.NotifyPropChange(PropertyIds.Caption)
                End If
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Friend Function ShouldSerializeCaption() As Boolean
            ' Since Nothing compares equal to String.Empty, a Nothing caption is not serialized
            ' either.
            Return Me._caption <> String.Empty
        End Function

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetCaption()
            Me.Caption = String.Empty
        End Sub

#End Region

#Region "ToolDisplayStyle"

        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_ToolPropsBase_P_DisplayStyle")> _
        Public Property DisplayStyle() As ToolDisplayStyle
            Get
                Return Me._displayStyle
            End Get
            Set(ByVal Value As ToolDisplayStyle)
                ' The modify check runs before the enum check, so a read-only tool fails with its
                ' own error even for an undefined value; a value such as CType(99,
                ' ToolDisplayStyle), if 99 is not defined, raises InvalidEnumArgumentException.
                If (Value <> Me._displayStyle) Then
                    Me.VerifyCanBeModified()

                    If Not System.Enum.IsDefined(GetType(ToolDisplayStyle), Value) Then
                        Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString("LE_V2_Exception_45"))
                    End If

                    Me._displayStyle = Value
                    Me.NotifyPropChange(PropertyIds.DisplayStyle)
                End If
            End Set
        End Property

        Protected Friend Function ShouldSerializeDisplayStyle() As Boolean
            Return Me._displayStyle <> ToolDisplayStyle.Default
        End Function

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetDisplayStyle()
            Me.DisplayStyle = ToolDisplayStyle.Default
        End Sub

#End Region

#Region "MaxWidth"

        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_ToolPropsBase_P_MaxWidth")> _
        Public Property MaxWidth() As System.Int32
            Get
                ' When the tool does not allow width properties, MaxWidth, MinWidth and Width all
                ' report the same resolved width, whatever is stored.
                If Not Me.Tool Is Nothing AndAlso Not Me.Tool.ShouldSerializeWidthProperties Then
                    Return Me.Tool.WidthResolved
                End If
                Return Me._maxWidth
            End Get
            Set(ByVal Value As System.Int32)
                ' The guard runs before the equality test, so even assigning the current value
                ' throws for a tool that does not allow width properties.
                If Not Me.Tool Is Nothing AndAlso Not Me.Tool.ShouldSerializeWidthProperties Then
                    Throw New InvalidOperationException(SR.GetString("LER_Exception_7", Me.Tool.GetType().ToString()))
                End If

                If Value <> Me._maxWidth Then
                    Me.VerifyCanBeModified()

                    Me._maxWidth = Value
                    Me.NotifyPropChange(PropertyIds.MaxWidth)
                End If
            End Set
        End Property

        Protected Friend Function ShouldSerializeMaxWidth() As Boolean
            ' The serializer skips only exactly -1; another negative value such as -5 is still
            ' written, unlike Width, which needs a value of at least 0.
            Return Not Me.Tool Is Nothing AndAlso Me.Tool.ShouldSerializeWidthProperties AndAlso Me._maxWidth <> -1
        End Function

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetMaxWidth()
            ' The reset goes through the setter only when there is no tool or the tool allows width
            ' properties, since the setter would otherwise throw.
            If Me.Tool Is Nothing OrElse Me.Tool.ShouldSerializeWidthProperties Then
                Me.MaxWidth = -1
            End If
        End Sub

#End Region

#Region "MinWidth"

        <LocalizedCategory("LC_Appearance"), _
                LocalizedDescription("LD_ToolPropsBase_P_MinWidth")> _
        Public Property MinWidth() As System.Int32
            Get
                If Not Me.Tool Is Nothing AndAlso Not Me.Tool.ShouldSerializeWidthProperties Then
                    Return Me.Tool.WidthResolved
                End If
                Return Me._minWidth
            End Get
            Set(ByVal Value As System.Int32)
                ' Same rule as MaxWidth: a tool that does not allow width properties rejects every
                ' assignment.
                If Not Me.Tool Is Nothing AndAlso Not Me.Tool.ShouldSerializeWidthProperties Then
                    Throw New InvalidOperationException(SR.GetString("LER_Exception_8", Me.Tool.GetType().ToString()))
                End If

                If Value <> Me._minWidth Then
                    Me.VerifyCanBeModified()

                    Me._minWidth = Value
                    Me.NotifyPropChange(PropertyIds.MinWidth)
                End If
            End Set
        End Property

        Protected Friend Function ShouldSerializeMinWidth() As Boolean
            ' The same exactly -1 test as MaxWidth, so only the unset marker is skipped.
            Return Not Me.Tool Is Nothing AndAlso Me.Tool.ShouldSerializeWidthProperties AndAlso Me._minWidth <> -1
        End Function

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetMinWidth()
            ' Guarded like ResetMaxWidth, so a tool that does not allow width properties leaves
            ' the stored value alone.
            If Me.Tool Is Nothing OrElse Me.Tool.ShouldSerializeWidthProperties Then
                Me.MinWidth = -1
            End If
        End Sub

#End Region ' MinWidth

#Region "Width"

        <LocalizedCategory("LC_Appearance"), _
                       LocalizedDescription("LD_ToolPropsBase_P_Width")> _
        Public Property Width() As System.Int32
            Get
                If Not Me.Tool Is Nothing AndAlso Not Me.Tool.ShouldSerializeWidthProperties Then
                    Return Me.Tool.WidthResolved
                End If
                Return Me._width
            End Get
            Set(ByVal Value As System.Int32)
                ' Same guard as the other widths; unlike them, any negative width counts as unset
                ' when serializing.
                If Not Me.Tool Is Nothing AndAlso Not Me.Tool.ShouldSerializeWidthProperties Then
                    Throw New InvalidOperationException(SR.GetString("LER_Exception_9", Me.Tool.GetType().ToString()))
                End If

                If Value <> Me._width Then
                    Me.VerifyCanBeModified()
                    Me._width = Value
                    Me.NotifyPropChange(PropertyIds.Width)
                End If
            End Set
        End Property

        Protected Friend Function ShouldSerializeWidth() As Boolean
            ' The >= 0 test means Width = -5 is not written and comes back as -1 after a load.
            Return Not Me.Tool Is Nothing AndAlso Me.Tool.ShouldSerializeWidthProperties AndAlso Me._width >= 0
        End Function

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetWidth()
            ' The guard keeps the setter from throwing for a tool that does not allow width
            ' properties.
            If Me.Tool Is Nothing OrElse Me.Tool.ShouldSerializeWidthProperties Then
                Me.Width = -1
            End If
        End Sub

#End Region ' Width

#End Region ' Public Properties


#Region "Public Methods"

        ''' <summary>
        ''' Each step goes through its setter or appearance reset, so every change raises its own
        ''' notification; if VerifyCanBeModified throws partway, the earlier resets stay applied.
        ''' </summary>
        Public Overridable Sub Reset()

            Me.ResetAppearancesSmall()
            Me.ResetAppearancesLarge()
            Me.ResetCaption()
            Me.ResetDisplayStyle()
            Me.ResetMaxWidth()
            Me.ResetMinWidth()
            Me.ResetTag()
            Me.ResetWidth()
        End Sub

#End Region ' Public Methods

#Region "Internal Methods"

        Protected Friend Overridable Function ShouldSerialize() As Boolean

            ' True when any single part, including the base tag, differs from its default; the
            ' width parts count only when a tool is present and allows them.
            Return Me.ShouldSerializeAppearancesSmall OrElse _
                   Me.ShouldSerializeAppearancesLarge OrElse _
                   Me.ShouldSerializeCaption OrElse _
                   Me.ShouldSerializeDisplayStyle OrElse _
                   Me.ShouldSerializeMaxWidth OrElse _
                   Me.ShouldSerializeMinWidth OrElse _
                   Me.ShouldSerializeTag OrElse _
                   Me.ShouldSerializeWidth
        End Function

        ''' <summary>
        ''' Points appearance objects that already exist (for example, ones restored by
        ''' deserialization) back at this instance; missing ones are not created.
        ''' </summary>
        Protected Friend Overridable Sub Initialize(ByVal tool As ToolBase)
            If Me._appearancesSmall IsNot Nothing Then
                Me._appearancesSmall.Initialize(Me)
            End If
            If Me._appearancesLarge IsNot Nothing Then
                Me._appearancesLarge.Initialize(Me)
            End If
        End Sub

        ''' <summary>
        ''' Fields are assigned directly, skipping the setters, so no VerifyCanBeModified check and
        ''' no notifications take place; the tag is not copied.
        ''' </summary>
        Friend Sub InitializeFrom(ByVal sourceProps As ToolPropsBase)
            ' An appearance is created on this object only when the source has one; an appearance
            ' already here is kept when the source lacks one.
            If sourceProps.HasAppearancesSmall Then
                Me.AppearancesSmall.InitializeFrom(sourceProps.AppearancesSmall)
            End If
            If sourceProps.HasAppearancesLarge Then
                Me.AppearancesLarge.InitializeFrom(sourceProps.AppearancesLarge)
            End If
            Me._displayStyle = sourceProps.DisplayStyle

            ' The guard makes the source getters return stored values rather than WidthResolved;
            ' when the source tool does not allow width properties, this object keeps its own
            ' widths.
            If sourceProps.Tool Is Nothing OrElse sourceProps.Tool.ShouldSerializeWidthProperties Then
                Me._maxWidth = sourceProps.MaxWidth
                Me._minWidth = sourceProps.MinWidth
                Me._width = sourceProps.Width
            End If

            Me._caption = sourceProps.Caption
        End Sub

#End Region


#Region "MergeAppearance"

        Friend Sub MergeAppearance( _
            ByVal phase As ToolBase.AppearanceResolutionPhase, _
            ByRef appearance As AppearanceData, _
            ByRef requestedProps As AppearancePropFlags, _
            ByVal largeImages As Boolean, _
            ByVal onMenu As Boolean, _
            ByVal onToolbar As Boolean)

            ' The phase picks a state, onMenu takes precedence over onToolbar, and largeImages
            ' picks the large or small set. For example, HotTrack with onMenu and onToolbar both
            ' True and largeImages False merges AppearancesSmall.HotTrackAppearanceOnMenu. A phase
            ' not listed merges nothing.
            Select Case phase
                Case ToolBase.AppearanceResolutionPhase.Tool
                    If onMenu Then
                        If largeImages Then
                            ' The Has* checks are evaluated before each slot is used, so resolving
                            ' appearances never creates empty appearance objects.
                            If Me.HasAppearancesLarge AndAlso Me.AppearancesLarge.HasAppearanceOnMenu Then
                                Me._appearancesLarge.AppearanceOnMenu.MergeData(appearance, requestedProps)
                            End If
                        Else
                            If Me.HasAppearancesSmall AndAlso Me.AppearancesSmall.HasAppearanceOnMenu Then
                                Me.AppearancesSmall.AppearanceOnMenu.MergeData(appearance, requestedProps)
                            End If
                        End If
                    ElseIf onToolbar Then
                        If largeImages Then
                            If Me.HasAppearancesLarge AndAlso Me.AppearancesLarge.HasAppearanceOnToolbar Then
                                Me._appearancesLarge.AppearanceOnToolbar.MergeData(appearance, requestedProps)
                            End If
                        Else
                            If Me.HasAppearancesSmall AndAlso Me.AppearancesSmall.HasAppearanceOnToolbar Then
                                Me.AppearancesSmall.AppearanceOnToolbar.MergeData(appearance, requestedProps)
                            End If
                        End If
                    Else
                        If largeImages Then
                            If Me.HasAppearancesLarge AndAlso Me.AppearancesLarge.HasAppearance Then
                                Me._appearancesLarge.Appearance.MergeData(appearance, requestedProps)
                            End If
                        Else
                            If Me.HasAppearancesSmall AndAlso Me.AppearancesSmall.HasAppearance Then
                                Me._appearancesSmall.Appearance.MergeData(appearance, requestedProps)
                            End If
                        End If
                    End If
                    Exit Select
                ' Same menu, toolbar and default layout as the Tool phase, using the hot-track
                ' slots.
                Case ToolBase.AppearanceResolutionPhase.HotTrack
                    If onMenu Then
                        If largeImages Then
                            If Me.HasAppearancesLarge AndAlso Me.AppearancesLarge.HasHotTrackAppearanceOnMenu Then
                                Me._appearancesLarge.HotTrackAppearanceOnMenu.MergeData(appearance, requestedProps)
                            End If
                        Else
                            If Me.HasAppearancesSmall AndAlso Me.AppearancesSmall.HasHotTrackAppearanceOnMenu Then
                                Me.AppearancesSmall.HotTrackAppearanceOnMenu.MergeData(appearance, requestedProps)
                            End If
                        End If
                    ElseIf onToolbar Then
                        If largeImages Then
                            If Me.HasAppearancesLarge AndAlso Me.AppearancesLarge.HasHotTrackAppearanceOnToolbar Then
                                Me._appearancesLarge.HotTrackAppearanceOnToolbar.MergeData(appearance, requestedProps)
                            End If
                        Else
                            If Me.HasAppearancesSmall AndAlso Me.AppearancesSmall.HasHotTrackAppearanceOnToolbar Then
                                Me.AppearancesSmall.HotTrackAppearanceOnToolbar.MergeData(appearance, requestedProps)
                            End If
                        End If
                    Else
                        If largeImages Then
                            If Me.HasAppearancesLarge AndAlso Me.AppearancesLarge.HasHotTrackAppearance Then
                                Me._appearancesLarge.HotTrackAppearance.MergeData(appearance, requestedProps)
                            End If
                        Else
                            If Me.HasAppearancesSmall AndAlso Me.AppearancesSmall.HasHotTrackAppearance Then
                                Me._appearancesSmall.HotTrackAppearance.MergeData(appearance, requestedProps)
                            End If
                        End If
                    End If
                    Exit Select
                ' Same layout again, using the pressed slots.
                Case ToolBase.AppearanceResolutionPhase.Pressed
                    If onMenu Then
                        If largeImages Then
                            If Me.HasAppearancesLarge AndAlso Me.AppearancesLarge.HasPressedAppearanceOnMenu Then
                                Me._appearancesLarge.PressedAppearanceOnMenu.MergeData(appearance, requestedProps)
                            End If
                        Else
                            If Me.HasAppearancesSmall AndAlso Me.AppearancesSmall.HasPressedAppearanceOnMenu Then
                                Me.AppearancesSmall.PressedAppearanceOnMenu.MergeData(appearance, requestedProps)
                            End If
                        End If
                    ElseIf onToolbar Then
                        If largeImages Then
                            If Me.HasAppearancesLarge AndAlso Me.AppearancesLarge.HasPressedAppearanceOnToolbar Then
                                Me._appearancesLarge.PressedAppearanceOnToolbar.MergeData(appearance, requestedProps)
                            End If
                        Else
                            If Me.HasAppearancesSmall AndAlso Me.AppearancesSmall.HasPressedAppearanceOnToolbar Then
                                Me.AppearancesSmall.PressedAppearanceOnToolbar.MergeData(appearance, requestedProps)
                            End If
                        End If
                    Else
                        If largeImages Then
                            If Me.HasAppearancesLarge AndAlso Me.AppearancesLarge.HasPressedAppearance Then
                                Me._appearancesLarge.PressedAppearance.MergeData(appearance, requestedProps)
                            End If
                        Else
                            If Me.HasAppearancesSmall AndAlso Me.AppearancesSmall.HasPressedAppearance Then
                                Me._appearancesSmall.PressedAppearance.MergeData(appearance, requestedProps)
                            End If
                        End If
                    End If
                    Exit Select
            End Select
        End Sub

#End Region ' MergeAppearance

#Region "VerifyCanBeModified"

        Friend Sub VerifyCanBeModified()
            ' With no owning tool there is nothing to check, so a free-standing props object can
            ' always be modified.
            If Not Me.Tool Is Nothing Then
                Me.Tool.VerifyCanBeModified()
            End If
        End Sub

#End Region ' VerifyCanBeModified

    End Class 'ToolPropsBase

#End Region

End Namespace
