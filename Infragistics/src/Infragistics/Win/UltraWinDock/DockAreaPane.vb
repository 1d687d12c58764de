' A DockAreaPane is the top-level group pane for one docked side or one floating window. Its
' DockedLocation is fixed at construction. It also keeps a floating location, an unfilled size,
' and a DockedBefore id, which DockAreasCollection uses to rebuild the order of the areas. Binary
' serialization writes the location values only when they differ from their defaults, and the
' deserialization callback reapplies the unfilled size. After size processing, the final size is
' pushed to the containing IDockAreaContainer. Shared helpers map between DockedLocation,
' DockStyle and DockedSide, and DockAreaPaneConverter lets the designer emit the (DockedLocation,
' Guid) constructor.
#Region "Imports"

Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Security.Permissions
Imports System.Runtime.Serialization

Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
#End Region ' Imports

Namespace Infragistics.Win.UltraWinDock

	<Serializable> _
	<TypeConverter(GetType(DockAreaPaneConverter))> _
	Public Class DockAreaPane
		Inherits DockableGroupPane
		Implements ISerializable

#Region "Base Class Overrides"

#Region "ParentGroupSettingsResolved"

		''' <summary>
		''' The settings object is created lazily with no parent. Manager is reassigned on every
		''' read, so the cached object always follows the pane's current manager.
		''' </summary>
		Protected Friend Overrides ReadOnly Property ParentGroupSettingsResolved() As GroupSettingsResolved
			Get
				If Me._parentGroupSettingsResolved Is Nothing Then
					Me._parentGroupSettingsResolved = New GroupSettingsResolved(Nothing)
				End If

				' make sure the manager property is always set
				Me._parentGroupSettingsResolved.Manager = Me.Manager

				Return Me._parentGroupSettingsResolved
			End Get
		End Property

#End Region ' ParentGroupSettingsResolved

#Region "ContainingControl"

		''' <summary>
		''' The containing control is the WindowDockingArea assigned through Container. It stays
		''' Nothing until that is set, and the visibility and size code below skips its work while
		''' it is Nothing.
		''' </summary>
		Protected Friend Overrides ReadOnly Property ContainingControl() As DockControlBase
			Get
				Return Me.Container
			End Get
		End Property

#End Region ' ContainingControl

#End Region ' Base Class Overrides

#Region "Member Variables"

		Private Const DockedLocationDefault As DockedLocation = Infragistics.Win.UltraWinDock.DockedLocation.DockedTop

		''' <summary>
		''' These defaults are what the ShouldSerialize, Reset and deserialization-callback
		''' comparisons test against.
		''' </summary>
		Friend Shared ReadOnly FloatingLocationDefault As Point
		Private Shared ReadOnly UnfilledSizeDefault As Size

		''' <summary>
		''' Holds the InternalId of the area that follows this one. It is Guid.Empty when the pane
		''' is unlinked and DockAreasCollection.SentinalEnd when the pane is the last area.
		''' </summary>
		Private _dockedBefore As Guid
		Private _dockedLocation As DockedLocation = Infragistics.Win.UltraWinDock.DockedLocation.DockedTop
		Private _container As WindowDockingArea = Nothing
		Private _floatingLocation As Point = DockAreaPane.FloatingLocationDefault
		Private _parentGroupSettingsResolved As GroupSettingsResolved = Nothing
		Private _unfilledSize As Size = DockAreaPane.UnfilledSizeDefault
#End Region ' Member Variables

#Region "Constructors"

		''' <summary>
		''' Only this constructor validates location: an undefined enum value throws
		''' InvalidEnumArgumentException. The key-based constructor stores any value unchecked.
		''' </summary>
		Public Sub New(ByVal location As DockedLocation, ByVal internalId As Guid)
			MyBase.New(internalId, Guid.Empty, -1, Guid.Empty, -1)

			If Not [Enum].IsDefined(GetType(DockedLocation), location) Then
				Throw New InvalidEnumArgumentException("location", CInt(location), GetType(DockedLocation))
			End If
			Me._dockedLocation = location
		End Sub ' New

		Public Sub New(ByVal location As DockedLocation, ByVal key As String)
			MyBase.New(key)

			Me._dockedLocation = location
		End Sub ' New

		Public Sub New(ByVal location As DockedLocation)
			Me.New(location, String.Empty)
		End Sub ' New

#End Region ' Constructors

#Region "Deserializing Constructor"

		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)

			For Each entry As SerializationEntry In info
				' String.IsInterned returns the interned instance or Nothing, and Select Case then
				' compares by value. Names not listed here are left to the base constructor. A
				' missing entry keeps the field's initial value, for example DockedTop.
				Select Case String.IsInterned(entry.Name)
					Case "DockedLocation"
						' The current field value is passed as the fallback that
						' DeserializeProperty can return.
						Me._dockedLocation = CType(Utils.DeserializeProperty(entry, GetType(DockedLocation), Me._dockedLocation), DockedLocation)
						Exit Select
					Case "FloatingLocation"
						Me._floatingLocation = CType(Utils.DeserializeProperty(entry, GetType(Point), Me._floatingLocation), Point)
						Exit Select
				End Select
			Next entry
		End Sub ' New

#End Region ' Deserializing Constructor

#Region "Properties"

#Region "Public Properties"

#Region "DockedLocation"

		<LocalizedDescription("LD_DockAreaPane_P_DockedLocation") _
		, Browsable(False) _
		, LocalizedCategory("LC_Appearance") _
		, DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property DockedLocation As DockedLocation
			Get
				Return Me._dockedLocation
			End Get
		End Property

#End Region ' DockedLocation

#Region "FloatingLocation"

		<LocalizedDescription("LD_DockAreaPane_P_FloatingLocation") _
		, LocalizedCategory("LC_Appearance")> _
		Public Property FloatingLocation As Point
			Get
				Return Me._floatingLocation
			End Get
			Set(ByVal value As Point)
				' Returning early on an equal value means PropertyChanged fires only on a real
				' change.
				If value = Me._floatingLocation Then
					Return
				End If

				Me._floatingLocation = value

				Me.PropertyChanged(PropertyIds.FloatingLocation)
			End Set
		End Property

		Protected Function ShouldSerializeFloatingLocation() As Boolean
			Return Me._floatingLocation <> DockAreaPane.FloatingLocationDefault
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetFloatingLocation()
			Me.FloatingLocation = DockAreaPane.FloatingLocationDefault
		End Sub

#End Region ' FloatingLocation

#Region "MinimumSizeResolved"

		Public Overrides ReadOnly Property MinimumSizeResolved As Size
			Get
				' An empty actual minimum means none was set, so a 20x20 floor is used.
				' Size.IsEmpty needs both dimensions to be zero: (0,0) becomes 20x20, while (0,50)
				' is returned unchanged.
				Dim minSize As Size = MyBase.ActualMinimumSize
				If minSize.IsEmpty Then
					Return New Size(20, 20)
				End If

				Return minSize
			End Get
		End Property

#End Region ' MinimumSizeResolved

#End Region ' Public Properties

#Region "Internal Properties"

#Region "DockedBefore"

		<Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
		Public Property DockedBefore As Guid
			Get
				Return Me._dockedBefore
			End Get
			Set(ByVal value As Guid)
				Me._dockedBefore = value
			End Set
		End Property

		Protected Function ShouldSerializeDockedBefore() As Boolean
			' Neither an unlinked pane (Empty) nor the last pane (SentinalEnd) has its link
			' persisted.
			Return (Me._dockedBefore <> Guid.Empty) AndAlso (Me._dockedBefore <> DockAreasCollection.SentinalEnd)
		End Function

#End Region ' DockedBefore

#Region "Container"

		Friend Property Container As WindowDockingArea
			Get
				Return Me._container
			End Get
			Set(ByVal value As WindowDockingArea)
				Me._container = value
			End Set
		End Property

#End Region ' Container

#Region "Unfilled Size"

		<Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
		Public Property UnfilledSize As Size
			Get
				Return Me._unfilledSize
			End Get
			Set(ByVal value As Size)
				Me._unfilledSize = value
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Never)> _
		Protected Function ShouldSerializeUnfilledSize() As Boolean
			Return Me._unfilledSize <> DockAreaPane.UnfilledSizeDefault
		End Function

		Friend Sub ResetUnfilledSize()
			Me.UnfilledSize = DockAreaPane.UnfilledSizeDefault
		End Sub

#End Region ' Unfilled Size

#End Region ' Internal Properties

#End Region ' Properties

#Region "Methods"

#Region "Serialization"

#Region "OnSerialization"

		Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.GetObjectData(info, context)

			' DockedTop is not written. A missing entry deserializes back to the DockedTop initial
			' value, so the round trip is preserved.
			If Me._dockedLocation <> DockedLocation.DockedTop Then
				Utils.SerializeProperty(info, "DockedLocation", Me._dockedLocation)
			End If

			If Me.ShouldSerializeFloatingLocation() Then
				Utils.SerializeProperty(info, "FloatingLocation", Me._floatingLocation)
			End If
		End Sub

#End Region ' OnSerialization

#End Region ' Serialization

#Region "Reset"

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Overrides Sub Reset()
			' Only the floating location is reset here. DockedLocation is read-only and cannot
			' change after construction, and UnfilledSize is left as it is.
			MyBase.Reset()

			' reset any properties that should default to non-0 values here
			Me.ResetFloatingLocation()
		End Sub

#End Region ' Reset

#Region "ToString"

		Public Overrides Function ToString() As String
			' For example, this returns "DockAreaPane (DockedLeft) - left1" when a key is set and
			' "DockAreaPane - DockedLeft" when the key is Nothing or empty.
			If Not (Me.Key Is Nothing) AndAlso Me.Key.Length > 0 Then
				Return String.Format("DockAreaPane ({0}) - {1}", Me.DockedLocation.ToString(), Me.Key)
			End If

			Return String.Format("DockAreaPane - {0}", Me.DockedLocation.ToString())
		End Function

#End Region ' ToString

#Region "IsFillPane"

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
		, Browsable(False)> _
		Public ReadOnly Property IsFillPane As Boolean
			Get
				If Manager Is Nothing Then
					Return False
				End If

				Return Manager.IsFillPane(Me)
			End Get
		End Property

#End Region ' IsFillPane

#Region "CanParent"

		Protected Friend Overrides Function CanParent(ByVal pane As DockablePaneBase) As Boolean
			' Dock areas cannot nest. The pane itself, any other DockAreaPane, and Nothing are all
			' rejected as children.
			If pane Is Me OrElse TypeOf pane Is DockAreaPane OrElse pane Is Nothing Then
				Return False
			End If

			Return True
		End Function

#End Region ' CanParent

#Region "RequiresSplitterBar"

		Friend ReadOnly Property RequiresSplitterBar As Boolean
			Get
				' Only floating areas go without a splitter bar.
				Return Me.DockedState <> DockedState.Floating
			End Get
		End Property

#End Region ' RequiresSplitterBar

#Region "DockedLocationToDockStyle"

		''' <summary>
		''' Floating, and any value not listed, maps to Fill.
		''' </summary>
		Friend Shared Function DockedLocationToDockStyle(ByVal location As DockedLocation) As DockStyle
			Select Case location
				Case DockedLocation.DockedBottom
					Return DockStyle.Bottom
				Case DockedLocation.DockedLeft
					Return DockStyle.Left
				Case DockedLocation.DockedRight
					Return DockStyle.Right
				Case DockedLocation.DockedTop
					Return DockStyle.Top
				Case Else ' DockedLocation.Floating
					Return DockStyle.Fill
			End Select
		End Function

#End Region ' DockedLocationToDockStyle

#Region "DockStyleToDockedLocation"

		''' <summary>
		''' Fill, None and any other unlisted style become Floating, so Floating survives a round
		''' trip through DockedLocationToDockStyle.
		''' </summary>
		Friend Shared Function DockStyleToDockedLocation(ByVal style As DockStyle) As DockedLocation
			Select Case style
				Case DockStyle.Bottom
					Return DockedLocation.DockedBottom
				Case DockStyle.Left
					Return DockedLocation.DockedLeft
				Case DockStyle.Right
					Return DockedLocation.DockedRight
				Case DockStyle.Top
					Return DockedLocation.DockedTop
				Case Else ' DockStyle.None
					Return DockedLocation.Floating
			End Select
		End Function

#End Region ' DockStyleToDockedLocation

#Region "DockedSideToDockedLocation"

		Friend Shared Function DockedSideToDockedLocation(ByVal side As DockedSide) As DockedLocation
			Select Case side
				Case DockedSide.Left
					Return DockedLocation.DockedLeft
				Case DockedSide.Right
					Return DockedLocation.DockedRight
				Case DockedSide.Bottom
					Return DockedLocation.DockedBottom
				Case DockedSide.Top
					Return DockedLocation.DockedTop
				Case Else
					Return DockedLocation.Floating
			End Select
		End Function

#End Region ' DockedSideToDockedLocation

#Region "DockedLocationToDockedSide"

		''' <summary>
		''' Floating maps to Right. DockedSideToDockedLocation on that result gives DockedRight, not
		''' Floating, so this mapping does not round-trip.
		''' </summary>
		Friend Shared Function DockedLocationToDockedSide(ByVal location As DockedLocation) As DockedSide
			Select Case location
				Case DockedLocation.DockedLeft
					Return DockedSide.Left
				Case DockedLocation.DockedRight
					Return DockedSide.Right
				Case DockedLocation.DockedBottom
					Return DockedSide.Bottom
				Case DockedLocation.DockedTop
					Return DockedSide.Top
				Case Else ' DockedLocation.Floating
					Return DockedSide.Right
			End Select
		End Function

#End Region ' DockedLocationToDockedSide

#Region "CreateNewPane"

		Protected Friend Overrides Function CreateNewPane() As DockablePaneBase
			' The new pane has the same location and an empty key. Other property values are
			' carried over through InitializeFrom.
			Return New DockAreaPane(Me._dockedLocation)
		End Function

#End Region ' CreateNewPane

#Region "InitializeFrom"

		Protected Friend Overrides Sub InitializeFrom(ByVal source As DockablePaneBase, ByVal categories As PropertyCategories)
			' With no categories, nothing is copied, not even by the base class.
			If CInt(categories) = 0 Then
				Return
			End If

			MyBase.InitializeFrom(source, categories)

			Dim dockAreaPaneSource As DockAreaPane = TryCast(source, DockAreaPane)
			If dockAreaPaneSource Is Nothing Then
				Return
			End If

			' Only the General category copies the floating location and unfilled size. A source
			' that is not a DockAreaPane gets only the base copy.
			If (categories And PropertyCategories.General) <> 0 Then
				Me._floatingLocation = dockAreaPaneSource.FloatingLocation
				Me._unfilledSize = dockAreaPaneSource._unfilledSize
			End If

		End Sub

#End Region ' InitializeFrom

#Region "OnSubObjectPropChanged"

		Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
			MyBase.OnSubObjectPropChanged(propChange)

			' This reacts only to changes in the child Panes collection: the container's
			' visibility follows IsVisible, then the size is resynced and the element is redrawn.
			If Me.HasChildPanes() AndAlso (propChange.Source Is Me.Panes) Then

				Dim containingCtl As Control = Me.ContainingControl

				If (Not containingCtl Is Nothing) Then
					containingCtl.Visible = Me.IsVisible
					Me.SyncPaneSize()
					Me.DirtyUIElement()
				End If

			End If
		End Sub


#End Region ' OnSubObjectPropChanged

#Region "PropertyChanged"

		Protected Overrides Sub PropertyChanged(ByVal propId As PropertyIds)
			Select Case propId
				' A change to Closed updates the container's visibility before the base class
				' handles the notification.
				Case PropertyIds.Closed
					Dim containingCtl As Control = Me.ContainingControl

					If (Not containingCtl Is Nothing) Then
						containingCtl.Visible = Me.IsVisible
					End If
					Exit Select
				Case Else

			End Select

			MyBase.PropertyChanged(propId)
		End Sub

#End Region ' PropertyChanged

#Region "OnDeserializationCallback"

		Protected Overrides Sub OnDeserializationCallback()
			' The saved unfilled size is applied before the base callback runs.
			If Me._unfilledSize <> DockAreaPane.UnfilledSizeDefault Then
				Me.InitializeSize(Me._unfilledSize)
			End If

			MyBase.OnDeserializationCallback()
		End Sub

#End Region ' OnDeserializationCallback

#Region "EnforceMinMax"

		Protected Overrides Function EnforceMinMax(ByVal requestedSize As Size) As Size
			' The two flags depend on the side. DockedLeft or DockedRight passes (True, False),
			' DockedTop or DockedBottom passes (False, True), and Floating passes (True, True).
			Return Me.EnforceMinMax(requestedSize _
										, Me.DockedLocation <> DockedLocation.DockedBottom AndAlso Me.DockedLocation <> DockedLocation.DockedTop _
										, Me.DockedLocation <> DockedLocation.DockedLeft AndAlso Me.DockedLocation <> DockedLocation.DockedRight)
		End Function

#End Region ' EnforceMinMax

#Region "InternalProcessPaneSize"

		Protected Friend Overrides Sub InternalProcessPaneSize(ByVal enforceMinMax As Boolean, ByVal newSize As Size, ByVal displaySize As Size)

			' Nothing happens while layout is suspended. ResumeLayout later reprocesses the pane
			' with its current size.
			If Me.IsLayoutSuspended Then
				Return
			End If


			MyBase.InternalProcessPaneSize(enforceMinMax, newSize, displaySize)

			' After the base class has settled the size, the container is told the resulting Size,
			' not the requested one.
			Dim dockAreaContainer As IDockAreaContainer = TryCast(Me.ContainingControl, IDockAreaContainer)
			If Not dockAreaContainer Is Nothing Then
				dockAreaContainer.UpdateSize(Me.Size)
			End If
		End Sub

#End Region ' InternalProcessPaneSize

#Region "ResumeLayout (Internal)"

		Friend Sub ResumeLayout()

			' Reprocesses the current size with min/max enforcement turned on.
			Me.ProcessPaneSize(True, Me.Size)

		End Sub

#End Region ' ResumeLayout (Internal)

#Region "ISerializable.GetObjectData"

		Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
			' The explicit interface member forwards to the overridable GetObjectData, so data
			' added by subclasses is included.
			Me.GetObjectData(info, context)
		End Sub

#End Region ' ISerializable.GetObjectData

#End Region ' Methods

	End Class

#Region "DockAreaPaneConverter"

	Public NotInheritable Class DockAreaPaneConverter
		Inherits PaneBaseConverter

#Region "Base Class Overrides"

#Region "CanConvertTo"

		Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean

			' This is a design-time converter and it supports converting DockAreaPane values
			' to an instance descriptor.
			'
			If destinationType Is GetType(InstanceDescriptor) Then
				Return True
			End If

			Return MyBase.CanConvertTo(context, destinationType)
		End Function

#End Region ' CanConvertTo

#Region "ConvertTo"

		Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
			If destinationType Is Nothing Then
				Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_20"))
			End If

			' The runtime type is used to find the (DockedLocation, Guid) constructor. If a
			' subclass lacks that constructor, the base converter handles the value. False marks
			' the descriptor as incomplete, so the remaining properties are serialized separately.
			If destinationType Is GetType(InstanceDescriptor) AndAlso TypeOf value Is DockAreaPane Then
				Dim pane As DockAreaPane = CType(value, DockAreaPane)

				Dim valueType As Type = value.GetType()
				Dim info As ConstructorInfo = valueType.GetConstructor(New Type() {GetType(DockedLocation), GetType(Guid)})

				If info IsNot Nothing Then
					Return New InstanceDescriptor(info, New Object() {pane.DockedLocation, pane.InternalId}, False)
				End If
			End If

			Return MyBase.ConvertTo(context, culture, value, destinationType)
		End Function

#End Region ' ConvertTo

#End Region ' Base Class Overrides

	End Class

#End Region ' DockAreaPaneConverter

End Namespace
