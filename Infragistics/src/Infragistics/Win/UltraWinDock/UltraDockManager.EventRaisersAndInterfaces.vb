' Raises the dock manager's pane events and implements its ISupportInitialize, ISerializable and
' IDeserializationCallback handling, along with explicit ImageList and License members. Each On…
' raiser throws on a null argument and looks its handler up in the Events list by key. At run
' time, EndInit snapshots the settings into a memory stream, records every pane's id as inherited
' and queues an AllowDrop check on the host control's thread. At design time, BeginInit clears the
' collections and, for an inherited component, reloads that snapshot. GetObjectData writes only
' properties that differ from their defaults, and OnDeserialization lets the dock areas finish
' before the control pane collection is rebuilt.
#Region "Imports"
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.Collections.Specialized
Imports System.IO

Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win.Design
Imports Infragistics.Win.UltraWinDock.Design
Imports System.Runtime.Serialization
#End Region ' Imports

Namespace Infragistics.Win.UltraWinDock

	Partial Public Class UltraDockManager
		Inherits UltraComponentControlManagerBase
		Implements IUltraLicensedComponent, ISupportInitialize, ISerializable, IDeserializationCallback, IImageListProvider

#Region "Member Variables"

		' Default DragWindowColor
		''' <summary>
		''' GetObjectData writes AutoHideDelay only when it differs from this value.
		''' </summary>
		Private Const AutoHideDelayDefault As Integer = 500

		''' <summary>
		''' This field is exposed only through the explicit IUltraLicensedComponent.License member
		''' at the end of the class.
		''' </summary>
		Private license As Infragistics.Shared.UltraLicense
#End Region

#Region "Events"

		''' <summary>
		''' Handlers are stored in the component's Events list under EventPaneDeactivate; a null
		''' argument throws ArgumentException before the lookup.
		''' </summary>
		Protected Overridable Sub OnPaneDeactivate(ByVal e As ControlPaneEventArgs)
			If Nothing Is e Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_50"))
			End If

			Dim handler As ControlPaneEventHandler = DirectCast(Me.Events(EventPaneDeactivate), ControlPaneEventHandler)
			If Not handler Is Nothing Then
				handler.Invoke(Me, e)
			End If
		End Sub

		Protected Overridable Sub OnInitializePane(ByVal e As InitializePaneEventArgs)
			If (e Is Nothing) Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_50"))
			End If
			' The pane's Initialized call after this lookup runs whether or not a handler is
			' attached, so the pane is always told when the event is over.
			Dim handler As InitializePaneEventHandler = DirectCast(Events(EventInitializePane), InitializePaneEventHandler)
			If (Not (handler) Is Nothing) Then
				handler(Me, e)
			End If
			' Alert the pane that everything the user may have done in this event handler is done.
			e.Pane.Initialized()
		End Sub

		''' <summary>
		''' The arguments are cancelable, so a handler may mark the flyout as cancelled; this method
		''' itself does not read that flag.
		''' </summary>
		Protected Overridable Sub OnBeforeShowFlyout(ByVal e As CancelableControlPaneEventArgs)
			If Nothing Is e Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_50"))
			End If
			Dim handler As CancelableControlPaneEventHandler = DirectCast(Me.Events(EventBeforeShowFlyout), CancelableControlPaneEventHandler)
			If Not handler Is Nothing Then
				handler.Invoke(Me, e)
			End If
		End Sub

		Protected Overridable Sub OnAfterHideFlyout(ByVal e As ControlPaneEventArgs)
			If Nothing Is e Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_50"))
			End If
			Dim handler As ControlPaneEventHandler = DirectCast(Me.Events(EventAfterHideFlyout), ControlPaneEventHandler)
			If Not handler Is Nothing Then
				handler.Invoke(Me, e)
			End If
		End Sub
#End Region

#Region "Structures"
		''' <summary>
		''' Pairs a pane with the menu action to apply to it.
		''' </summary>
		Private Structure MenuItemInfo
			Public action As MenuItemAction
			Public pane As DockablePaneBase
			Friend Sub New(ByVal pane As DockablePaneBase, ByVal action As MenuItemAction)
				Me.action = action
				Me.pane = pane
			End Sub
		End Structure
#End Region

#Region "Enumerations"
		Private Enum MenuItemAction
			Hide
			Float
			AutoHide
			Activate
			MdiChild
		End Enum

#End Region

#Region "Delegates"

		''' <summary>
		''' A predicate that tests a pane against an arbitrary criteria object.
		''' </summary>
		Private Delegate Function DoesPaneMeetCriteria(ByVal pane As DockablePaneBase, ByVal criteria As Object) As Boolean

		Friend Delegate Function FindElementHandler(ByVal control As Control, ByVal element As UIElement, ByVal pt As Point) As Boolean

#End Region

		' This property is only of meaning at design-time.
		<DesignOnly(True), LocalizedCategory("LC_Design"), EditorBrowsable(EditorBrowsableState.Never), Editor(GetType(Infragistics.Shared.AboutDialogEditor), GetType(System.Drawing.Design.UITypeEditor)), LocalizedDescription("LD_MenuItemInfo_P_About"), MergableProperty(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), ParenthesizePropertyName(True)> _
		Public Overloads ReadOnly Property About() As Object
			Get
				' Always Nothing; the attributes let the designer open the About dialog editor for
				' this property.
				Return Nothing
			End Get
		End Property

#Region "Initialization Code"

#Region "ISupportInitialize interface"

		''' <summary>
		''' True only while BeginInit clears DockAreas, ControlPanes and the tab groups at design
		''' time.
		''' </summary>
		Friend ReadOnly Property IsInitializingCollections() As Boolean
			Get
				Return initializingCollections
			End Get
		End Property

		''' <summary>
		''' Returns true if the pane appears in the inherited panes collection
		''' </summary>
		Friend Function IsInheritedPane(ByVal pane As DockablePaneBase) As Boolean

			' The ids are recorded by EndInit outside design mode; until then the list is Nothing
			' and no pane counts as inherited.
			If inheritedPaneIds Is Nothing Then
				Return False
			End If

			' We must be a sub-class of the component for there to be in inherited pane collection
			If Not IsInheritedDesignComponent(Me) Then
				Return False
			End If

			' Panes are matched by InternalIdString, so a different instance with the same id also
			' counts as inherited.
			Return inheritedPaneIds.Contains(pane.InternalIdString)

		End Function 'IsInheritedPane

		Private Sub System_ComponentModel_ISupportInitialize_BeginInit() Implements ISupportInitialize.BeginInit
			' The design-time reset runs only when a designer host exists and is not loading;
			' while the host is loading, the collections are left untouched.
			If MyBase.DesignMode = True Then
				Dim host As IDesignerHost = Me.DesignerHost
				Dim inherited As Boolean = IsInheritedDesignComponent(Me)

				If Not host Is Nothing AndAlso _
				  Not host.Loading Then
					' The clears below run with this flag set, and IsInitializingCollections
					' reports it.
					Me.initializingCollections = True

					Me.DockAreas.Clear()
					Me.ControlPanes.Clear()
					If Not Me.tabAreas Is Nothing Then
						Dim tabArea As UnpinnedTabArea
						For Each tabArea In Me.tabAreas
							If Not tabArea Is Nothing Then
								tabArea.TabGroups.Clear()
							End If
						Next
					End If

					Me.initializingCollections = False

					' For an inherited component, the snapshot saved by EndInit is replayed with
					' loadingBaseClassSettings set; the Finally block resets the flag even if
					' loading throws.
					If inherited Then
						Me.loadingBaseClassSettings = True
						Try
							Me.LoadManagerSettings()
						Finally
							Me.loadingBaseClassSettings = False
						End Try
					End If
				Else
					inherited = False
				End If
			End If

			' These flags are set in every mode, after any design-time reset has finished.
			Me.initializing = True
			Me._initializingComponent = True
			Me.OnBeginInit()
		End Sub

		Private Sub SaveManagerSettings()

			' Any earlier snapshot is closed before a new one is written, so only the latest
			' settings are kept.
			Me.DeleteSavedManagerSettings()

			Me.msDockManager = New MemoryStream()
			Me.SaveAsBinary(Me.msDockManager)
		End Sub

		Private Sub LoadManagerSettings()
			If Me.msDockManager IsNot Nothing Then
				' Rewinds the stream so LoadFromBinary reads the whole snapshot; when there is no
				' snapshot, nothing is loaded.
				Me.msDockManager.Position = 0
				Me.LoadFromBinary(Me.msDockManager)
			End If
		End Sub

		Private Sub DeleteSavedManagerSettings()
			If Me.msDockManager IsNot Nothing Then
				Me.msDockManager.Close()
				Me.msDockManager = Nothing
			End If
		End Sub

		Private Sub CheckDragDropAllowed()

			' If an earlier BeginInvoke has not completed, a check is already queued, so no second
			' one is posted.
			If Me.checkDragDropInvoke IsNot Nothing AndAlso Not Me.checkDragDropInvoke.IsCompleted Then
				Return
			End If

			If Me.HostControl Is Nothing Then
				Return
			End If

			' BeginInvoke needs a window handle, so without one the check waits for HandleCreated
			' instead.
			If Not Me.HostControl.IsHandleCreated Then
				AddHandler Me.HostControl.HandleCreated, AddressOf HostControlHandleCreated
				Return
			End If

			'Make the call
			Me.checkDragDropInvoke = Me.HostControl.BeginInvoke(New MethodInvoker(AddressOf CheckDragDropCallBack))

		End Sub

		Private Sub HostControlHandleCreated(ByVal sender As Object, ByVal e As EventArgs)
			Dim senderControl As Control = TryCast(sender, Control)
			If (senderControl IsNot Nothing) Then
				' The handler unhooks itself so that a later handle creation does not post another
				' check.
				RemoveHandler senderControl.HandleCreated, AddressOf HostControlHandleCreated
			End If
			Me.checkDragDropInvoke = Me.HostControl.BeginInvoke(New MethodInvoker(AddressOf CheckDragDropCallBack))
		End Sub

		Private Sub CheckDragDropCallBack()

			' The error shows only at run time, while the manager is not disposing, when AllowDrop
			' is True and CanSetAllowDrop is False; every other run-time, non-disposing case
			' applies the current AllowDrop value.
			If Me.DesignMode OrElse Me.IsDisposing OrElse
				Not Me.AllowDrop OrElse Me.CanSetAllowDrop Then

				If Not Me.DesignMode AndAlso Not Me.IsDisposing Then
					Me.InitializeAllowDrop(Me.AllowDrop)
				End If

				Return
			End If

			Dim caption As String = SR.GetString("AllowDropErrorMessageTitle")
			Dim message As String = SR.GetString("AllowDropErrorMessage")

			MessageBox.Show(Me.HostControl, message, caption, MessageBoxButtons.OK, MessageBoxIcon.Error)

		End Sub

		Private Sub System_ComponentModel_ISupportInitialize_EndInit() Implements ISupportInitialize.EndInit
			If MyBase.DesignMode Then

			Else
				' This is the run-time path only; at design time EndInit just calls OnEndInit.
				Me.InitializeComponent()

				Try
					' A failure to snapshot the settings is ignored, so initialization still
					' completes.
					SaveManagerSettings()
				Catch
				End Try

				' Refreshes panesCollection before its ids are recorded below.
				Me.UpdatePanesCollection()

				If Me.inheritedPaneIds Is Nothing Then
					' The list is reused across calls; when it is first created, its capacity
					' matches the current pane count.
					Me.inheritedPaneIds = New ArrayList(panesCollection.Count)
				Else
					Me.inheritedPaneIds.Clear()
				End If

				For Each pane As DockablePaneBase In Me.panesCollection.Values
					Me.inheritedPaneIds.Add(pane.InternalIdString)
				Next

				' The check is queued on the host control rather than run inline, so it happens
				' only once the host has a handle.
				Me.CheckDragDropAllowed()

			End If

			Me.OnEndInit()

		End Sub

#End Region

#Region "ISerializable.GetObjectData"

		''' <summary>
		''' Serializes our custom data
		''' </summary>
		Private Sub System_Runtime_Serialization_ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData

			' Each property below is written only when it differs from its default; for example,
			' AutoHideDelay is skipped at 500 and written at 600.
			If Me.ShouldSerializeAppearances() Then
				Utils.SerializeProperty(info, "Appearances", Me._appearances)
			End If

			If Me._autoHideDelay <> UltraDockManager.AutoHideDelayDefault Then
				Utils.SerializeProperty(info, "AutoHideDelay", Me._autoHideDelay)
			End If

			If Me._borderStyleSplitterBars <> Infragistics.Win.UIElementBorderStyle.Default Then
				Utils.SerializeProperty(info, "BorderStyleSplitterBars", Me._borderStyleSplitterBars)
			End If

			If Me._borderStyleUnpinnedTabArea <> Infragistics.Win.UIElementBorderStyle.Default Then
				Utils.SerializeProperty(info, "BorderStyleUnpinnedTabArea", Me._borderStyleUnpinnedTabArea)
			End If

			If Me.ShouldSerializeControlPanes() Then
				Utils.SerializeProperty(info, "ControlPanes", Me._controlPanes)
			End If

			If Me.ShouldSerializeDefaultGroupSettings() Then
				Utils.SerializeProperty(info, "DefaultGroupSettings", Me._defaultGroupSettings)
			End If

			If Me.ShouldSerializeDefaultPaneSettings() Then
				Utils.SerializeProperty(info, "DefaultPaneSettings", Me._defaultPaneSettings)
			End If

			If Me._dragWindowStyle <> DragWindowStyle.Default Then
				Utils.SerializeProperty(info, "DragWindowStyle", Me._dragWindowStyle)
			End If

			If Me.ShouldSerializeCursor() Then
				Utils.SerializeProperty(info, "Cursor", Me.Cursor)
			End If

			If Me.ShouldSerializeDockAreas() Then
				Utils.SerializeProperty(info, "DockAreas", Me._dockAreas)
			End If

			If Me.ShouldSerializeImageSizeCaption() Then
				Utils.SerializeProperty(info, "ImageSizeCaption", Me._imageSizeCaption)
			End If
			If Me.ShouldSerializeImageSizeTab() Then
				Utils.SerializeProperty(info, "ImageSizeTab", Me._imageSizeTab)
			End If

			If Me._scaleImages <> ScaleImage.OnlyWhenNeeded Then
				Utils.SerializeProperty(info, "ScaleImages", Me._scaleImages)
			End If

			' Flags that default to True are written only when False, and those that default to
			' False, such as ShowMaximizeButton, only when True.
			If Me._showCloseButton = False Then
				Utils.SerializeProperty(info, "ShowCloseButton", Me._showCloseButton)
			End If

			If Me._showFloatingWindows = False Then
				Utils.SerializeProperty(info, "ShowFloatingWindows", Me._showFloatingWindows)
			End If

			If Me._showMaximizeButton <> False Then
				Utils.SerializeProperty(info, "ShowMaximizeButton", Me._showMaximizeButton)
			End If

			If Me._showMinimizeButton <> False Then
				Utils.SerializeProperty(info, "ShowMinimizeButton", Me._showMinimizeButton)
			End If

			If Me._showPinButton = False Then
				Utils.SerializeProperty(info, "ShowPinButton", Me._showPinButton)
			End If

			If Me._showToolTips = False Then
				Utils.SerializeProperty(info, "ShowToolTips", Me._showToolTips)
			End If

			If Me.ShouldSerializeSplitterBarAppearance() Then
				Utils.SerializeProperty(info, "SplitterBarAppearance", Me.splitterBarAppearanceHolder)
			End If

			If Me.ShouldSerializeUnpinnedTabAreaAppearance() Then
				Utils.SerializeProperty(info, "UnpinnedTabAreaAppearance", Me.unpinnedTabAreaAppearanceHolder)
			End If

			' The width is written unless it is 5, the value treated here as the default.
			If Me._splitterBarWidth <> 5 Then
				Utils.SerializeProperty(info, "SplitterBarWidth", Me._splitterBarWidth)
			End If

			If Me._useDefaultContextMenus = False Then
				Utils.SerializeProperty(info, "UseDefaultContextMenus", Me._useDefaultContextMenus)
			End If

			If Me._showUnpinnedTabAreas <> DefaultableBoolean.Default Then
				Utils.SerializeProperty(info, "ShowUnpinnedTabAreas", Me._showUnpinnedTabAreas)
			End If

			If Me._captionButtonStyle <> Infragistics.Win.UIElementButtonStyle.Default Then
				Utils.SerializeProperty(info, "CaptionButtonStyle", Me._captionButtonStyle)
			End If

			' Only serialize this property if its value is different than the default.
			'
			If Me._hotTracking <> True Then
				Utils.SerializeProperty(info, "HotTracking", Me._hotTracking)
			End If

			If Me._dragWindowColor <> UltraDockManager.DragWindowColorDefault Then
				Utils.SerializeProperty(info, "DragWindowColor", Me._dragWindowColor)
			End If

			' An opacity of 0.5 is treated as the default and is skipped.
			If Me._dragWindowOpacity <> 0.5 Then
				Utils.SerializeProperty(info, "DragWindowOpacity", Me._dragWindowOpacity)
			End If

			If Me._captionButtonAlignment <> CaptionButtonAlignment.Default Then
				Utils.SerializeProperty(info, "CaptionButtonAlignment", Me._captionButtonAlignment)
			End If

			If Me._showDisabledButtons = False Then
				Utils.SerializeProperty(info, "ShowDisabledButtons", Me._showDisabledButtons)
			End If

			If Me.AnimationEnabled = False Then
				Utils.SerializeProperty(info, "AnimationEnabled", Me._animationEnabled)
			End If

			If Me.AnimationSpeed <> Infragistics.Win.UltraWinDock.AnimationSpeed.StandardSpeed Then
				Utils.SerializeProperty(info, "AnimationSpeed", Me.AnimationSpeed)
			End If

			If Me.WindowStyle <> Infragistics.Win.UltraWinDock.WindowStyle.Default Then
				Utils.SerializeProperty(info, "WindowStyle", Me.WindowStyle)
			End If

			If Me.CaptionStyle <> Infragistics.Win.UltraWinDock.CaptionStyle.ShowText Then
				Utils.SerializeProperty(info, "CaptionStyle", Me.CaptionStyle)
			End If

			If Me.ShouldSerializeImageTransparentColor() Then
				Utils.SerializeProperty(info, "ImageTransparentColor", Me.ImageTransparentColor)
			End If

			' Serialize AllowDrop if the value has changed
			If Me.AllowDrop <> True Then
				Utils.SerializeProperty(info, "AllowDrop", Me.AllowDrop)
			End If

			' Serialize the base class properties
			If Me.AlphaBlendMode <> Infragistics.Win.AlphaBlendMode.Optimized Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "AlphaBlendMode", Me.AlphaBlendMode)
			End If

			If Me.SupportThemes <> True Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "SupportThemes", Me.SupportThemes)
			End If

			If Me.FlatMode <> False Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "FlatMode", Me.FlatMode)
			End If

			If Me.CompressUnpinnedTabs <> True Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "CompressUnpinnedTabs", Me.CompressUnpinnedTabs)
			End If

			If Me.UnpinnedTabStyle <> Infragistics.Win.UltraWinTabs.TabStyle.Default Then
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "UnpinnedTabStyle", Me.UnpinnedTabStyle)
			End If

			If Me.UnpinnedTabHoverAction <> UnpinnedTabHoverAction.Default Then
				Utils.SerializeProperty(info, "UnpinnedTabHoverAction", Me.UnpinnedTabHoverAction)
			End If

			If Me.LayoutStyle <> Infragistics.Win.UltraWinDock.DockAreaLayoutStyle.Default Then
				Utils.SerializeProperty(info, "LayoutStyle", Me.LayoutStyle)
			End If

			Dim tabArea As UnpinnedTabArea
			Dim key As String
			' Each tab area that is not Nothing gets its own entry, keyed by the prefix plus the
			' area's docked side, so the tab layout of each side is stored separately.
			For Each tabArea In Me.tabAreas
				If Not tabArea Is Nothing Then
					key = String.Format("UnpinnedTabInfo{0}", DockStyleToDockedSide(tabArea.Dock))
					Utils.SerializeProperty(info, key, New UnpinnedTabAreaInfo(tabArea))
				End If
			Next

			If Me.ShowMenuButton <> DefaultableBoolean.Default Then
				Utils.SerializeProperty(info, "ShowMenuButton", Me.ShowMenuButton)
			End If

			' Finally passes the same info and context to the class's own GetObjectData overload,
			' after all the entries above.
			Me.GetObjectData(info, context)

		End Sub

#End Region

#Region "ISerializable.OnDeserialization"

		Private Sub System_Runtime_Serialization_IDeserializationCallback_OnDeserialization(ByVal sender As Object) Implements IDeserializationCallback.OnDeserialization
			' Each dock area finishes its own deserialization before the control pane collection
			' is rebuilt and before OnDeserialization runs.
			For Each pane As DockAreaPane In Me.DockAreas

				pane.DeserializationCallback(Nothing)
			Next

			Me.InitializeControlPanesCollection()

			OnDeserialization(sender)
		End Sub

#End Region ' End ISerializable.OnDeserialization

#End Region ' End Initialization Code


#Region "IImageListProvider Members"

		''' <summary>
		''' An explicit implementation that returns the private imageList field.
		''' </summary>
		Private ReadOnly Property IImageListProvider_ImageList() As System.Windows.Forms.ImageList Implements IImageListProvider.ImageList
			Get
				Return Me.imageList
			End Get
		End Property

#End Region ' IImageListProvider


#Region "IUltraLicensedComponent Members"

		Private ReadOnly Property IUltraLicensedComponent_License() As Infragistics.Shared.UltraLicense Implements IUltraLicensedComponent.License
			Get
				Return Me.license
			End Get
		End Property

#End Region


	End Class

End Namespace
