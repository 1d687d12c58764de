' Holds the per-item settings of an explorer bar: drag permissions, height, indent, hot-track
' styles, item style, image flags, enabled state, separator style, and two appearance objects that
' are created only on first access. Each public setter stores a value only when it differs from
' the current one, then raises a property-change notification with that property's id. Changes
' inside either appearance object come back through OnSubObjectPropChanged and are re-raised under
' AppearancesLarge or AppearancesSmall. The ISerializable path writes a value only when its
' ShouldSerialize method reports it as non-default, and the deserializing constructor reads
' entries back by name. The Reset methods go through the setters, while InitializeFrom copies
' fields directly.
#Region "Imports directives"

Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports System.Runtime.Serialization
	
#End Region

Namespace Infragistics.Win.UltraWinExplorerBar
	
	' BR08941
	' Made the class serializable.
	'
	<Serializable(), TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
	Public Class UltraExplorerBarItemSettings
        Inherits UltraExplorerBarSettingsBase
		Implements ISerializable

		#Region "Constants"

		''' <summary>
		''' A Height equal to this value counts as unset: ShouldSerializeHeight skips it and
		''' ResetHeight restores it.
		''' </summary>
		Friend Const defaultHeight As Integer = 0
		''' <summary>
		''' An Indent equal to this value counts as unset. Because it is not zero, an explicit
		''' Indent of 0 is treated as a real setting and is serialized.
		''' </summary>
		Friend Const defaultIndent As Integer = -1

		#End Region 'Constants

		#Region "Member Variables"

		''' <summary>
		''' Every enum field starts at its Default member, which is the same value its
		''' ShouldSerialize method compares against. A newly built instance therefore reports
		''' nothing of its own to serialize.
		''' </summary>
		Private _allowDragCopy As ItemDragStyle = ItemDragStyle.Default
		Private _allowDragMove As ItemDragStyle = ItemDragStyle.Default
		Private _height As Integer = defaultHeight
		Private _hotTrackStyle As ItemHotTrackStyle = ItemHotTrackStyle.Default
        Private _hotTrackBorderStyle As UIElementBorderStyle = UIElementBorderStyle.Default
		Private _indent As Integer = defaultIndent
		Private _style As ItemStyle = ItemStyle.Default
		Private _useDefaultImage As DefaultableBoolean = DefaultableBoolean.Default

		''' <summary>
		''' Both appearance fields stay Nothing until their public getter is first read. The
		''' HasAppearances properties, the ShouldSerialize methods and the Reset methods test these
		''' fields directly, so they never create the objects.
		''' </summary>
		Private _appearancesSmall As UltraExplorerBarItemAppearances = Nothing
		Private _appearancesLarge As UltraExplorerBarItemAppearances = Nothing

		''' <summary>
		''' ShouldSerializeEnabled compares this field directly rather than going through the
		''' Enabled property.
		''' </summary>
		Private _enabled As DefaultableBoolean = DefaultableBoolean.Default

        ''' <summary>
        ''' SeparatorStyle takes part in ShouldSerialize, Reset and InitializeFrom in the same way
        ''' as the other enum settings.
        ''' </summary>
        Private _separatorStyle As SeparatorStyle = Infragistics.Win.UltraWinExplorerBar.SeparatorStyle.Default

        ' BR29245
        Private _reserveImageSpace As DefaultableBoolean = DefaultableBoolean.Default

		#End Region 'Member Variables

		#Region "Constructor"

		''' <summary>
		''' The owner goes to the base class. The Item property later reads it back and casts it to
		''' an explorer bar item.
		''' </summary>
		Friend Sub New(ByVal owner As Object)
			MyBase.New(owner)
		End Sub
		''' <summary>
		''' With no owner, Item returns Nothing until the base class is given one, for example
		''' through Initialize.
		''' </summary>
		Friend Sub New()
			MyBase.New(Nothing)
		End Sub
		#End Region 'Constructor

		#Region "Remoting"

#If Not WindowsCE Then
		''' <summary>
		''' The base constructor reads its own entries first. This loop then walks every entry in
		''' the same info and matches names against this class's keys, so an entry that is absent
		''' leaves the field at its initializer value. Each call passes the current field value as
		''' the third argument to DeserializeProperty.
		''' </summary>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)

			Dim enumerator As SerializationInfoEnumerator = info.GetEnumerator()

			While enumerator.MoveNext()
				Dim entry As SerializationEntry = enumerator.Current

				' Names not listed here, including those written by the base class, fall through
				' without any action.
				Select Case entry.Name
					Case "AllowDragCopy"
						Me._allowDragCopy = CType(Utils.DeserializeProperty(entry, GetType(ItemDragStyle), Me._allowDragCopy), ItemDragStyle)
					Case "AllowDragMove"
						Me._allowDragMove = CType(Utils.DeserializeProperty(entry, GetType(ItemDragStyle), Me._allowDragMove), ItemDragStyle)
					Case "AppearancesLarge"
						Me._appearancesLarge = CType(Utils.DeserializeProperty(entry, GetType(UltraExplorerBarItemAppearances), Me._appearancesLarge), UltraExplorerBarItemAppearances)
					Case "AppearancesSmall"
						Me._appearancesSmall = CType(Utils.DeserializeProperty(entry, GetType(UltraExplorerBarItemAppearances), Me._appearancesSmall), UltraExplorerBarItemAppearances)
					Case "Enabled"
						Me._enabled = CType(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._enabled), DefaultableBoolean)
					Case "Height"
						Me._height = CType(Utils.DeserializeProperty(entry, GetType(Integer), Me._height), Integer)
					Case "HotTrackStyle"
						Me._hotTrackStyle = CType(Utils.DeserializeProperty(entry, GetType(ItemHotTrackStyle), Me._hotTrackStyle), ItemHotTrackStyle)
                    Case "HotTrackBorderStyle"
                        Me._hotTrackBorderStyle = CType(Utils.DeserializeProperty(entry, GetType(UIElementBorderStyle), Me._hotTrackBorderStyle), UIElementBorderStyle)
					Case "Indent"
						Me._indent = CType(Utils.DeserializeProperty(entry, GetType(Integer), Me._indent), Integer)
					Case "Style"
						Me._style = CType(Utils.DeserializeProperty(entry, GetType(ItemStyle), Me._style), ItemStyle)
					Case "UseDefaultImage"
						Me._useDefaultImage = CType(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._useDefaultImage), DefaultableBoolean)

                        ' BR29245
                    Case "ReserveImageSpace"
                        Me._reserveImageSpace = CType(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._reserveImageSpace), DefaultableBoolean)

				End Select

			End While

		End Sub

		''' <summary>
		''' The base data is written first, followed by this class's entries. The key strings must
		''' match those in the deserializing constructor exactly, or a value is silently dropped on
		''' the way back.
		''' </summary>
		Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
			MyBase.GetObjectData(info, context)

			If Me.ShouldSerializeAllowDragCopy() Then
				Utils.SerializeProperty(info, "AllowDragCopy", Me._allowDragCopy)
			End If

			If Me.ShouldSerializeAllowDragMove() Then
				Utils.SerializeProperty(info, "AllowDragMove", Me._allowDragMove)
			End If

			' ShouldSerializeAppearancesLarge checks the field, so an appearance object that was
			' never created is neither written nor created here.
			If Me.ShouldSerializeAppearancesLarge() Then
				Utils.SerializeProperty(info, "AppearancesLarge", Me._appearancesLarge)
			End If

			If Me.ShouldSerializeAppearancesSmall() Then
				Utils.SerializeProperty(info, "AppearancesSmall", Me._appearancesSmall)
			End If

			If Me.ShouldSerializeEnabled() Then
				Utils.SerializeProperty(info, "Enabled", Me._enabled)
			End If

			If Me.ShouldSerializeHeight() Then
				Utils.SerializeProperty(info, "Height", Me._height)
			End If

			If Me.ShouldSerializeHotTrackStyle() Then
				Utils.SerializeProperty(info, "HotTrackStyle", Me._hotTrackStyle)
			End If

            If Me.ShouldSerializeHotTrackBorderStyle() Then
                Utils.SerializeProperty(info, "HotTrackBorderStyle", Me._hotTrackBorderStyle)
            End If

			If Me.ShouldSerializeIndent() Then
				Utils.SerializeProperty(info, "Indent", Me._indent)
			End If

			If Me.ShouldSerializeStyle() Then
				Utils.SerializeProperty(info, "Style", Me._style)
			End If

			If Me.ShouldSerializeUseDefaultImage() Then
				Utils.SerializeProperty(info, "UseDefaultImage", Me._useDefaultImage)
			End If

			' BR29245
			If Me.ShouldSerializeReserveImageSpace() Then
				Utils.SerializeProperty(info, "ReserveImageSpace", Me._reserveImageSpace)
			End If

		End Sub
#End If

        #End Region ' Remoting

		''' <summary>
		''' The base initializes first. Each appearance object that already exists is then
		''' re-initialized with this instance as its owner. The Has checks keep this step from
		''' creating objects just to initialize them.
		''' </summary>
		Protected Friend Overrides Sub Initialize(ByVal owner As Object)
			MyBase.Initialize(owner)

			If Me.HasAppearancesLarge Then
				Me.AppearancesLarge.Initialize(Me)
			End If

			If Me.HasAppearancesSmall Then
				Me.AppearancesSmall.Initialize(Me)
			End If
		End Sub


		#Region "Properties"

			#Region "Public Properties"

		<LocalizedDescription("LD_UltraExplorerBarItemSettings_P_AllowDragCopy"), _
		 LocalizedCategory("LC_Behavior")> _
		Public Property AllowDragCopy() As ItemDragStyle
			Get
				Return Me._allowDragCopy
			End Get
			Set(ByVal Value As ItemDragStyle)
				' Assigning the current value again is a no-op and raises no notification. Every
				' other setter in this class follows the same pattern.
				If Value <> Me._allowDragCopy Then
					Me._allowDragCopy = Value
					Me.NotifyPropChange(PropertyIds.AllowDragCopy)
				End If
			End Set
		End Property

		<LocalizedDescription("LD_UltraExplorerBarItemSettings_P_AllowDragMove"), _
		 LocalizedCategory("LC_Behavior")> _
		Public Property AllowDragMove() As ItemDragStyle
			Get
				Return Me._allowDragMove
			End Get
			Set(ByVal Value As ItemDragStyle)
				If Value <> Me._allowDragMove Then
					Me._allowDragMove = Value
					Me.NotifyPropChange(PropertyIds.AllowDragMove)
				End If
			End Set
		End Property

		<LocalizedDescription("LD_UltraExplorerBarItemSettings_P_AppearancesSmall"), _
		 LocalizedCategory("LC_Appearance"), _
		 DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public ReadOnly Property AppearancesSmall() As UltraExplorerBarItemAppearances
			Get
				' The object is created and subscribed together. Once the field is set, this
				' branch never runs again, so the handler is added at most once per created
				' object.
				If Me._appearancesSmall Is Nothing Then
					Me._appearancesSmall = New UltraExplorerBarItemAppearances(Me)
					AddHandler Me._appearancesSmall.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				Return Me._appearancesSmall
			End Get
		End Property

		<Browsable(False), _
		 DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasAppearancesSmall() As Boolean
			Get
				' Reads only the field. Callers can use this to ask whether small appearances
				' exist without creating them through the getter.
				Return Nothing IsNot Me._appearancesSmall
			End Get
		End Property

		<LocalizedDescription("LD_UltraExplorerBarItemSettings_P_AppearancesLarge"), _
		 LocalizedCategory("LC_Appearance"), _
		 DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public ReadOnly Property AppearancesLarge() As UltraExplorerBarItemAppearances
			Get
				' Mirrors AppearancesSmall: the object is created on first read and subscribed so
				' that its changes reach OnSubObjectPropChanged.
				If Me._appearancesLarge Is Nothing Then
					Me._appearancesLarge = New UltraExplorerBarItemAppearances(Me)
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

		<LocalizedDescription("LD_UltraExplorerBarItemSettings_P_Enabled"), _
		 LocalizedCategory("LC_Behavior")> _
		Public Property Enabled() As Infragistics.Win.DefaultableBoolean
			Get
				Return Me._enabled
			End Get
			Set(ByVal Value As Infragistics.Win.DefaultableBoolean)
				If Value <> Me._enabled Then
					Me._enabled = Value
					Me.NotifyPropChange(PropertyIds.Enabled)
				End If
			End Set
		End Property

		<LocalizedDescription("LD_UltraExplorerBarItemSettings_P_Height"), _
		 LocalizedCategory("LC_Behavior")> _
		Public Property Height() As Integer
			Get
				Return Me._height
			End Get
			Set(ByVal Value As Integer)
				' Values are stored without range checks. A value equal to defaultHeight makes the
				' height count as unset again.
				If Value <> Me._height Then
					Me._height = Value
					Me.NotifyPropChange(PropertyIds.Height)
				End If
			End Set
		End Property

		<LocalizedDescription("LD_UltraExplorerBarItemSettings_P_HotTrackStyle"), _
		 LocalizedCategory("LC_Appearance")> _
		Public Property HotTrackStyle() As ItemHotTrackStyle
			Get
				Return Me._hotTrackStyle
			End Get
			Set(ByVal Value As ItemHotTrackStyle)
				If Value <> Me._hotTrackStyle Then
					Me._hotTrackStyle = Value
					Me.NotifyPropChange(PropertyIds.HotTrackStyle)
				End If
			End Set
		End Property

        <LocalizedDescription("LD_UltraExplorerBarItemSettings_P_HotTrackBorderStyle"), _
         LocalizedCategory("LC_Appearance")> _
        Public Property HotTrackBorderStyle() As UIElementBorderStyle
            Get
                Return Me._hotTrackBorderStyle
            End Get
            Set(ByVal Value As UIElementBorderStyle)
                If Value <> Me._hotTrackBorderStyle Then
                    Me._hotTrackBorderStyle = Value
                    Me.NotifyPropChange(PropertyIds.HotTrackBorderStyle)
                End If
            End Set
        End Property

		<LocalizedDescription("LD_UltraExplorerBarItemSettings_P_Indent"), _
		 LocalizedCategory("LC_Appearance")> _
		Public Property Indent() As Integer
			Get
				Return Me._indent
			End Get
			Set(ByVal Value As Integer)
				' A value of -1 matches defaultIndent, so it is not serialized afterwards.
				If Value <> Me._indent Then
					Me._indent = Value
					Me.NotifyPropChange(PropertyIds.Indent)
				End If
			End Set
		End Property

		<LocalizedDescription("LD_UltraExplorerBarItemSettings_P_Style"), _
		 LocalizedCategory("LC_Behavior")> _
		Public Property Style() As ItemStyle
			Get
				Return Me._style
			End Get
			Set(ByVal Value As ItemStyle)
				If Value <> Me._style Then
					Me._style = Value
					Me.NotifyPropChange(PropertyIds.Style)
				End If
			End Set
		End Property

		<LocalizedDescription("LD_UltraExplorerBarItemSettings_P_UseDefaultImage"), _
		LocalizedCategory("LC_Appearance")> _
		Public Property UseDefaultImage() As Infragistics.Win.DefaultableBoolean
			Get
				Return Me._useDefaultImage
			End Get
			Set(ByVal Value As Infragistics.Win.DefaultableBoolean)
				If Value <> Me._useDefaultImage Then
					Me._useDefaultImage = Value
					Me.NotifyPropChange(PropertyIds.UseDefaultImage)
				End If
			End Set
		End Property

		<LocalizedDescription("LD_UltraExplorerBarItemSettings_P_SeparatorStyle"), _
		LocalizedCategory("LC_Appearance")> _
		Public Property SeparatorStyle() As SeparatorStyle
			Get
				Return Me._separatorStyle
			End Get
			Set(ByVal Value As SeparatorStyle)
				If Value <> Me._separatorStyle Then
					Me._separatorStyle = Value
					Me.NotifyPropChange(PropertyIds.SeparatorStyle)
				End If
			End Set
		End Property

		' BR29245
		<LocalizedDescription("LD_UltraExplorerBarItemSettings_P_ReserveImageSpace"), _
		LocalizedCategory("LC_Appearance")> _
		Public Property ReserveImageSpace() As DefaultableBoolean
			Get
				Return Me._reserveImageSpace
			End Get
			Set(ByVal Value As DefaultableBoolean)
				If Value <> Me._reserveImageSpace Then
					Me._reserveImageSpace = Value
					Me.NotifyPropChange(PropertyIds.ReserveImageSpace)
				End If
			End Set
		End Property

			#End Region 'Public Properties

		#End Region 'Properties

		#Region "Methods"

		#Region "ShouldSerialize/Reset"

		''' <summary>
		''' The source is matched by reference against the two appearance fields. A match is
		''' re-raised under the matching property id, with the original change nested inside. A
		''' change from any other source is dropped here and is not passed to the base class.
		''' </summary>
		Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
			If propChange.Source Is Me._appearancesLarge Then
				Me.NotifyPropChange(PropertyIds.AppearancesLarge, propChange)
			ElseIf propChange.Source Is Me._appearancesSmall Then
				Me.NotifyPropChange(PropertyIds.AppearancesSmall, propChange)
			End If
		End Sub

		Public Overrides Function ToString() As String
			' An empty string is returned only when an explorer bar is present and reports design
			' mode. Otherwise the base text is used.
			If Me.ExplorerBar IsNot Nothing AndAlso Me.ExplorerBar.IsDesignMode Then
				Return String.Empty
			End If
			Return MyBase.ToString()
		End Function

		''' <summary>
		''' Returns True as soon as any own setting differs from its default, checked left to right
		''' with short-circuiting. The base result is consulted last, so a single non-default own
		''' value decides the answer without asking the base.
		''' </summary>
		Public Overrides Function ShouldSerialize() As Boolean
			Return Me.ShouldSerializeAppearancesLarge() _
				OrElse Me.ShouldSerializeAppearancesSmall() _
				OrElse Me.ShouldSerializeAllowDragCopy() _
				OrElse Me.ShouldSerializeAllowDragMove() _
				OrElse Me.ShouldSerializeEnabled() _
				OrElse Me.ShouldSerializeHeight() _
				OrElse Me.ShouldSerializeHotTrackStyle() _
				OrElse Me.ShouldSerializeHotTrackBorderStyle() _
				OrElse Me.ShouldSerializeIndent() _
				OrElse Me.ShouldSerializeStyle() _
				OrElse Me.ShouldSerializeUseDefaultImage() _
				OrElse Me.ShouldSerializeSeparatorStyle() _
				OrElse Me.ShouldSerializeReserveImageSpace() _
				OrElse MyBase.ShouldSerialize()
		End Function

		#Region "ShouldSerialize methods"

		Protected Function ShouldSerializeAppearancesSmall() As Boolean
			' The field test comes first so that an appearance object that was never created
			' counts as "nothing to serialize" instead of being created.
			Return Me._appearancesSmall IsNot Nothing AndAlso Me._appearancesSmall.ShouldSerialize()
		End Function

		Protected Function ShouldSerializeAppearancesLarge() As Boolean
			Return Me._appearancesLarge IsNot Nothing AndAlso Me._appearancesLarge.ShouldSerialize()
		End Function

		Protected Function ShouldSerializeAllowDragCopy() As Boolean
			Return (Me.AllowDragCopy <> ItemDragStyle.Default)
		End Function

		Protected Function ShouldSerializeAllowDragMove() As Boolean
			Return (Me.AllowDragMove <> ItemDragStyle.Default)
		End Function

		Protected Function ShouldSerializeEnabled() As Boolean
			' Equivalent to comparing the Enabled property, since its getter simply returns this
			' field.
			Return (Me._enabled <> DefaultableBoolean.Default)
		End Function

		Protected Function ShouldSerializeHeight() As Boolean
			' For example, Height 0 gives False and nothing is written, while Height 20 gives
			' True.
			Return (Me.Height <> defaultHeight)
		End Function

		Protected Function ShouldSerializeHotTrackStyle() As Boolean
			Return (Me.HotTrackStyle <> ItemHotTrackStyle.Default)
		End Function

        Protected Function ShouldSerializeHotTrackBorderStyle() As Boolean
            Return (Me.HotTrackBorderStyle <> UIElementBorderStyle.Default)
        End Function

		Protected Function ShouldSerializeIndent() As Boolean
			' For example, Indent -1 gives False, while Indent 0 or Indent 5 gives True.
			Return (Me.Indent <> defaultIndent)
		End Function

		Protected Function ShouldSerializeStyle() As Boolean
			Return (Me.Style <> ItemStyle.Default)
		End Function

		Protected Function ShouldSerializeUseDefaultImage() As Boolean
			Return (Me.UseDefaultImage <> DefaultableBoolean.Default)
		End Function

		Protected Function ShouldSerializeSeparatorStyle() As Boolean
			Return (Me.SeparatorStyle <> Infragistics.Win.UltraWinExplorerBar.SeparatorStyle.Default)
		End Function

		Protected Function ShouldSerializeReserveImageSpace() As Boolean
			Return (Me.ReserveImageSpace <> DefaultableBoolean.Default)
		End Function

		#End Region 'ShouldSerialize methods

		#Region "Reset methods"

		<EditorBrowsable(EditorBrowsableState.Always)> _
		Public Overrides Sub Reset()
			Me.ResetAppearancesLarge()
			Me.ResetAppearancesSmall()
			Me.ResetAllowDragCopy()
			Me.ResetAllowDragMove()
			Me.ResetEnabled()
			Me.ResetHeight()
			Me.ResetHotTrackStyle()
            Me.ResetHotTrackBorderStyle()
			Me.ResetIndent()
			Me.ResetStyle()
			Me.ResetUseDefaultImage()
			Me.ResetSeparatorStyle()
			Me.ResetReserveImageSpace()

			MyBase.Reset()
		End Sub

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetAppearancesSmall()
			' An appearance object that was never created is left alone. An existing one is reset,
			' and a notification is raised whether or not anything in it changed.
			If Me._appearancesSmall IsNot Nothing Then
				Me._appearancesSmall.Reset()
				Me.NotifyPropChange(PropertyIds.AppearancesSmall)
			End If
		End Sub

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetAppearancesLarge()
			If Me._appearancesLarge IsNot Nothing Then
				Me._appearancesLarge.Reset()
				Me.NotifyPropChange(PropertyIds.AppearancesLarge)
			End If
		End Sub

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetAllowDragCopy()
			' Goes through the setter so that listeners see the change; assigning the field
			' directly would raise no notification.
			Me.AllowDragCopy = ItemDragStyle.Default
		End Sub

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetAllowDragMove()
			Me.AllowDragMove = ItemDragStyle.Default
		End Sub

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetEnabled()
			Me.Enabled = DefaultableBoolean.Default
		End Sub

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetHeight()
			' Restores 0 through the Height setter, so ShouldSerializeHeight returns False
			' afterwards.
			Me.Height = defaultHeight
		End Sub

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetHotTrackStyle()
			Me.HotTrackStyle = ItemHotTrackStyle.Default
		End Sub

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetHotTrackBorderStyle()
            Me.HotTrackBorderStyle = UIElementBorderStyle.Default
        End Sub

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetIndent()
			' Restores -1 through the Indent setter, so ShouldSerializeIndent returns False
			' afterwards.
			Me.Indent = defaultIndent
		End Sub

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetStyle()
			Me.Style = ItemStyle.Default
		End Sub

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetUseDefaultImage()
			Me.UseDefaultImage = DefaultableBoolean.Default
		End Sub

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetSeparatorStyle()
			Me.SeparatorStyle = Infragistics.Win.UltraWinExplorerBar.SeparatorStyle.Default
		End Sub

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetReserveImageSpace()
			Me.ReserveImageSpace = DefaultableBoolean.Default
		End Sub

		#End Region 'Reset methods

		#End Region 'ShouldSerialize/Reset

		Friend Function Clone() As UltraExplorerBarItemSettings
			' The copy shares this instance's Owner. All setting values are then taken from this
			' instance by InitializeFrom.
			Dim copy As New UltraExplorerBarItemSettings(Me.Owner)
			copy.InitializeFrom(Me)
			Return copy
		End Function

		Protected Friend Overrides Sub InitializeFrom(ByVal sourceItemSettings As UltraExplorerBarSettingsBase)
			MyBase.InitializeFrom(sourceItemSettings)

			' The argument must be an UltraExplorerBarItemSettings. TryCast gives Nothing for any
			' other type, and the member reads below would then fail.
			Dim source As UltraExplorerBarItemSettings = TryCast(sourceItemSettings, UltraExplorerBarItemSettings)

			Me._allowDragCopy = source.AllowDragCopy
			Me._allowDragMove = source.AllowDragMove
			' Reading the source's appearance getters creates the source's appearance objects if
			' they are missing. The copy then receives clones rather than shared references.
			Me._appearancesLarge = source.AppearancesLarge.Clone()
			Me._appearancesSmall = source.AppearancesSmall.Clone()
			' The remaining values are copied field to field, bypassing the setters, so no
			' property-change notifications are raised during the copy.
			Me._enabled = source._enabled
			Me._height = source._height
			Me._hotTrackStyle = source._hotTrackStyle
            Me._hotTrackBorderStyle = source._hotTrackBorderStyle
			Me._indent = source._indent
			Me._style = source._style
			Me._useDefaultImage = source._useDefaultImage
			Me._separatorStyle = source._separatorStyle
			Me._reserveImageSpace = source._reserveImageSpace
		End Sub


		#End Region 'Methods

		#Region "Private Properties"

		Friend ReadOnly Property Item() As UltraExplorerBarItem
			Get
				' Returns Nothing when the owner is Nothing or is not an UltraExplorerBarItem.
				Return TryCast(Me.Owner, UltraExplorerBarItem)
			End Get
		End Property

		#End Region 'Private Properties

	End Class

End Namespace
