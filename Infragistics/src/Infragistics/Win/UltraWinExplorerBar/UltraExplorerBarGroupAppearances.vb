' Holds the sixteen optional appearance settings of an explorer bar group and keeps them
' serializable, resettable and tied into change notification. Each setting lives in its own
' AppearanceHolder. A holder is created on the first get or set, subscribed to
' SubObjectPropChangeHandler, and pointed at the explorer bar's Appearances collection whenever
' the owning group settings lead to an explorer bar. Changes inside a holder arrive in
' OnSubObjectPropChanged and are raised again under the matching property id. Binary serialization
' writes only holders whose ShouldSerialize check passes, and the deserialization constructor
' rebuilds them by entry name. Initialize later supplies the owning settings and reconnects
' existing holders, and Clone builds a detached copy through InitializeFrom.
Imports Infragistics.Win
Imports Infragistics.Shared
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Runtime.Serialization

Namespace Infragistics.Win.UltraWinExplorerBar


	''' <summary>
	''' Class for holding <see cref="UltraExplorerBarGroup"/> specific appearances.
	''' </summary>
    <Serializable(), TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class UltraExplorerBarGroupAppearances
        Inherits SubObjectBase
        Implements ISerializable

#Region "Serialization Code"
#Region "ISerializable Implementation"

        ''' <summary>
        ''' Writes one entry per appearance whose ShouldSerialize check returns true, then the tag.
        ''' A group with only HeaderAppearance set therefore produces a HeaderAppearance entry plus
        ''' whatever SerializeTag adds. The entry names must match the Case labels in the
        ''' deserialization constructor exactly, because the name is the only link between writing
        ''' and reading; renaming one side silently loses that value on load. The order of writes
        ''' does not matter, since the reader matches by name. Being private and bound to
        ''' ISerializable, it is reached only through the interface.
        ''' </summary>
        Private Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
			Dim doSerialize As Boolean 
			
			' The check returns False when the holder was never created, so a property nobody
			' touched adds nothing to the stream.
			doSerialize = Me.ShouldSerializeActiveAppearance()
			If doSerialize Then
				' The holder, not the AppearanceBase it exposes, is what gets stored, which is why
				' the constructor casts each entry back to AppearanceHolder.
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ActiveAppearance", activeAppearanceHolder)
			End If
            doSerialize = Me.ShouldSerializeActiveHeaderAppearance()
            If doSerialize Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ActiveHeaderAppearance", activeHeaderAppearanceHolder)
            End If
            doSerialize = Me.ShouldSerializeAppearance()
            If doSerialize Then
                ' The main appearance is stored under the plain name "Appearance" although its
                ' field is mainAppearanceHolder; the constructor maps that name back to the same
                ' field.
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Appearance", mainAppearanceHolder)
            End If
            doSerialize = Me.ShouldSerializeEditAppearance()
            If doSerialize Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "EditAppearance", editAppearanceHolder)
            End If
            doSerialize = Me.ShouldSerializeHeaderAppearance()
            If doSerialize Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "HeaderAppearance", headerAppearanceHolder)
            End If
            doSerialize = Me.ShouldSerializeHeaderHotTrackAppearance()
            If doSerialize Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "HeaderHotTrackAppearance", headerHotTrackAppearanceHolder)
            End If
            doSerialize = Me.ShouldSerializeHotTrackAppearance()
            If doSerialize Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "HotTrackAppearance", hotTrackAppearanceHolder)
            End If
            doSerialize = Me.ShouldSerializeNavigationOverflowButtonAppearance()
            If doSerialize Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "NavigationOverflowButtonAppearance", navigationOverflowButtonAppearanceHolder)
            End If
            doSerialize = Me.ShouldSerializeNavigationOverflowButtonSelectedAppearance()
            If doSerialize Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "NavigationOverflowButtonSelectedAppearance", navigationOverflowButtonSelectedAppearanceHolder)
            End If
            doSerialize = Me.ShouldSerializeNavigationOverflowButtonHotTrackAppearance()
            If doSerialize Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "NavigationOverflowButtonHotTrackAppearance", navigationOverflowButtonHotTrackAppearanceHolder)
            End If
            doSerialize = Me.ShouldSerializeNavigationPaneHeaderAppearance()
            If doSerialize Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "NavigationPaneHeaderAppearance", navigationPaneHeaderAppearanceHolder)
            End If
            doSerialize = Me.ShouldSerializeSelectedAppearance()
            If doSerialize Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "SelectedAppearance", selectedAppearanceHolder)
            End If
            doSerialize = Me.ShouldSerializeSelectedHeaderAppearance()
            If doSerialize Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "SelectedHeaderAppearance", selectedHeaderAppearanceHolder)
            End If
            doSerialize = Me.ShouldSerializeScrollButtonAppearance()
            If doSerialize Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ScrollButtonAppearance", scrollButtonAppearanceHolder)
            End If
            doSerialize = Me.ShouldSerializeScrollButtonHotTrackAppearance()
            If doSerialize Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ScrollButtonHotTrackAppearance", scrollButtonHotTrackAppearanceHolder)
            End If
            doSerialize = Me.ShouldSerializeItemAreaAppearance()
            If doSerialize Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ItemAreaAppearance", itemAreaAppearanceHolder)
            End If
			
			' The tag is written last. The constructor recognises it by TagSerializationName and
			' hands it to DeserializeTag.
			Me.SerializeTag(info)

		End Sub 'GetObjectData


		''' <summary>
		''' Rebuilds the object from a stream written by GetObjectData. Restored holders come back
		''' without the SubObjectPropChanged subscription and without a Collection, and
		''' _groupSettings stays Nothing, so ExplorerBar returns Nothing until Initialize is called
		''' with settings. Until then, edits inside a restored appearance do not reach
		''' OnSubObjectPropChanged. Any appearance absent from the stream stays Nothing and is
		''' created on first access.
		''' </summary>
		Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
			Dim entry As SerializationEntry
			Dim enumerator As SerializationInfoEnumerator = info.GetEnumerator

            ' Starts from a known empty state, so any holder the stream does not name remains
            ' Nothing and isInitializing is False.
            Me._groupSettings = Nothing
            Me.activeAppearanceHolder = Nothing
            Me.activeHeaderAppearanceHolder = Nothing
            Me.mainAppearanceHolder = Nothing
            Me.editAppearanceHolder = Nothing
            Me.headerAppearanceHolder = Nothing
            Me.headerHotTrackAppearanceHolder = Nothing
            Me.hotTrackAppearanceHolder = Nothing
            Me.selectedAppearanceHolder = Nothing
            Me.selectedHeaderAppearanceHolder = Nothing
            Me.scrollButtonAppearanceHolder = Nothing
            Me.scrollButtonHotTrackAppearanceHolder = Nothing
            Me.itemAreaAppearanceHolder = Nothing
            Me.isInitializing = False
            Me.navigationPaneHeaderAppearanceHolder = Nothing
            Me.navigationOverflowButtonAppearanceHolder = Nothing
            Me.navigationOverflowButtonHotTrackAppearanceHolder = Nothing
            Me.navigationOverflowButtonSelectedAppearanceHolder = Nothing

			' Walks the entries in whatever order the formatter kept them. Each Case assigns a
			' different field, so order is irrelevant, a repeated name simply overwrites the
			' earlier value, and a name matching no Case label is skipped without error.
			While enumerator.MoveNext
				entry = enumerator.Current

                Select Case entry.Name
                    Case "ActiveAppearance"
                        ' DirectCast throws InvalidCastException if the entry holds something
                        ' other than an AppearanceHolder; a Nothing result is stored as Nothing,
                        ' and the property then behaves as never set.
                        Me.activeAppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "ActiveHeaderAppearance"
                        Me.activeHeaderAppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "Appearance"
                        Me.mainAppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "EditAppearance"
                        Me.editAppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "HeaderAppearance"
                        Me.headerAppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "HeaderHotTrackAppearance"
                        Me.headerHotTrackAppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "HotTrackAppearance"
                        Me.hotTrackAppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "NavigationOverflowButtonAppearance"
                        Me.navigationOverflowButtonAppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "NavigationOverflowButtonHotTrackAppearance"
                        Me.navigationOverflowButtonHotTrackAppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "NavigationOverflowButtonSelectedAppearance"
                        Me.navigationOverflowButtonSelectedAppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "NavigationPaneHeaderAppearance"
                        Me.navigationPaneHeaderAppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "SelectedAppearance"
                        Me.selectedAppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "SelectedHeaderAppearance"
                        Me.selectedHeaderAppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "ScrollButtonAppearance"
                        Me.scrollButtonAppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "ScrollButtonHotTrackAppearance"
                        Me.scrollButtonHotTrackAppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "ItemAreaAppearance"
                        Me.itemAreaAppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    ' The tag's name comes from the shared constant that SerializeTag also writes,
                    ' so the tag pairs up with its writer the same way the appearance names do.
                    Case TagSerializationName
                        DeserializeTag(entry)
                End Select
			End While

		End Sub 'New
#End Region


#End Region 'Serialization Code

        #Region "Member Variables"

        ''' <summary>
        ''' The owning settings, from which ExplorerBar and Group are read. They are set by the
        ''' settings constructor or by Initialize and left Nothing by the parameterless and
        ''' deserialization constructors.
        ''' </summary>
        Private _groupSettings As UltraExplorerBarGroupSettings = Nothing
        ''' <summary>
        ''' Each holder field stays Nothing until its property is first read or written, or until
        ''' deserialization restores it; every Has property treats Nothing as "no appearance".
        ''' </summary>
        Private activeAppearanceHolder As AppearanceHolder = Nothing
        Private activeHeaderAppearanceHolder As AppearanceHolder = Nothing
        ''' <summary>
        ''' Backs the Appearance property and is serialized under the name "Appearance".
        ''' </summary>
        Private mainAppearanceHolder As AppearanceHolder = Nothing
        Private editAppearanceHolder As AppearanceHolder = Nothing
        Private headerAppearanceHolder As AppearanceHolder = Nothing

        Private headerHotTrackAppearanceHolder As AppearanceHolder = Nothing
        Private hotTrackAppearanceHolder As AppearanceHolder = Nothing
        Private selectedAppearanceHolder As AppearanceHolder = Nothing
        Private selectedHeaderAppearanceHolder As AppearanceHolder = Nothing
        Private scrollButtonAppearanceHolder As AppearanceHolder = Nothing

        Private scrollButtonHotTrackAppearanceHolder As AppearanceHolder = Nothing
        Private itemAreaAppearanceHolder As AppearanceHolder = Nothing
        ''' <summary>
        ''' True only while InitializeFrom runs. It stops the property setters from raising
        ''' NotifyPropChange for each copied appearance, and the Finally block there clears it
        ''' again.
        ''' </summary>
        Private isInitializing As Boolean = False
        Private navigationPaneHeaderAppearanceHolder As AppearanceHolder = Nothing

        ''' <summary>
        ''' The three overflow button holders are independent of each other; serialization, reset
        ''' and change routing handle each under its own property id.
        ''' </summary>
        Private navigationOverflowButtonAppearanceHolder As AppearanceHolder = Nothing
        Private navigationOverflowButtonHotTrackAppearanceHolder As AppearanceHolder = Nothing
        Private navigationOverflowButtonSelectedAppearanceHolder As AppearanceHolder = Nothing

		#End Region ' Member Variables

		''' <summary>
		''' Creates an instance with no group settings, as Clone does. ExplorerBar returns Nothing
		''' until Initialize supplies settings, so holders created in the meantime get no
		''' Collection.
		''' </summary>
		Friend Sub New()

			
		End Sub

		#Region "Constructor"
		''' <summary>
		''' Attaches the owning settings right away. No holders exist yet in a fresh instance, so
		''' there is nothing to reconnect, unlike in Initialize.
		''' </summary>
		Friend Sub New(ByVal settings As UltraExplorerBarGroupSettings)
			Me._groupSettings = settings
		End Sub
		#End Region

		#Region "OnSubObjectPropChanged(Override)"
    	''' <summary>
    	''' Turns a change raised by one of the holders into a notification for the matching
    	''' property. Holders are tested in the order written, and a branch matches when the
    	''' holder's RootAppearance is the very object in propChange.Source. Only the first match is
    	''' forwarded, and a change that matches no holder is dropped. Each Has check runs first, so
    	''' the identity test never touches a holder that is Nothing or empty, and the original
    	''' change is passed along with the new id.
    	''' </summary>
    	Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
			' Example: when the header appearance fires, the Appearance and ActiveAppearance tests
			' fail on identity and the HeaderAppearance branch raises
			' PropertyIds.HeaderAppearance. If one appearance object were assigned to two
			' properties, only the earlier branch here would report it.
			If Me.HasAppearance AndAlso Me.mainAppearanceHolder.RootAppearance Is propChange.Source Then
                Me.NotifyPropChange(PropertyIds.Appearance, propChange)
			ElseIf Me.HasActiveAppearance AndAlso Me.activeAppearanceHolder.RootAppearance Is propChange.Source Then 
				Me.NotifyPropChange(PropertyIds.ActiveAppearance, propChange)
			ElseIf Me.HasActiveHeaderAppearance AndAlso Me.activeHeaderAppearanceHolder.RootAppearance Is propChange.Source Then 
                Me.NotifyPropChange(PropertyIds.ActiveHeaderAppearance, propChange)
			ElseIf Me.HasEditAppearance AndAlso Me.editAppearanceHolder.RootAppearance Is propChange.Source Then 
                Me.NotifyPropChange(PropertyIds.EditAppearance, propChange)
			ElseIf Me.HasHeaderAppearance AndAlso Me.headerAppearanceHolder.RootAppearance Is propChange.Source Then 
                Me.NotifyPropChange(PropertyIds.HeaderAppearance, propChange)
			ElseIf Me.HasHeaderHotTrackAppearance AndAlso Me.headerHotTrackAppearanceHolder.RootAppearance Is propChange.Source Then 
                Me.NotifyPropChange(PropertyIds.HeaderHotTrackAppearance, propChange)
			ElseIf Me.HasHotTrackAppearance AndAlso Me.hotTrackAppearanceHolder.RootAppearance Is propChange.Source Then 
                Me.NotifyPropChange(PropertyIds.HotTrackAppearance, propChange)
            ElseIf Me.HasNavigationPaneHeaderAppearance AndAlso Me.navigationPaneHeaderAppearanceHolder.RootAppearance Is propChange.Source Then
                Me.NotifyPropChange(PropertyIds.NavigationPaneHeaderAppearance, propChange)
            ElseIf Me.HasNavigationOverflowButtonAppearance AndAlso Me.navigationOverflowButtonAppearanceHolder.RootAppearance Is propChange.Source Then
                Me.NotifyPropChange(PropertyIds.NavigationOverflowButtonAppearance, propChange)
            ElseIf Me.HasNavigationOverflowButtonHotTrackAppearance AndAlso Me.navigationOverflowButtonHotTrackAppearanceHolder.RootAppearance Is propChange.Source Then
                Me.NotifyPropChange(PropertyIds.NavigationOverflowButtonHotTrackAppearance, propChange)
            ElseIf Me.HasNavigationOverflowButtonSelectedAppearance AndAlso Me.navigationOverflowButtonSelectedAppearanceHolder.RootAppearance Is propChange.Source Then
                Me.NotifyPropChange(PropertyIds.NavigationOverflowButtonSelectedAppearance, propChange)
            ElseIf Me.HasSelectedAppearance AndAlso Me.selectedAppearanceHolder.RootAppearance Is propChange.Source Then 
                Me.NotifyPropChange(PropertyIds.SelectedAppearance, propChange)
			ElseIf Me.HasSelectedHeaderAppearance AndAlso Me.selectedHeaderAppearanceHolder.RootAppearance Is propChange.Source Then 
                Me.NotifyPropChange(PropertyIds.SelectedHeaderAppearance, propChange)
			ElseIf Me.HasScrollButtonAppearance AndAlso Me.scrollButtonAppearanceHolder.RootAppearance Is propChange.Source Then
				Me.NotifyPropChange(PropertyIds.ScrollButtonAppearance, propChange)
			ElseIf Me.HasScrollButtonHotTrackAppearance AndAlso Me.scrollButtonHotTrackAppearanceHolder.RootAppearance Is propChange.Source Then
				Me.NotifyPropChange(PropertyIds.ScrollButtonHotTrackAppearance, propChange)
			ElseIf Me.HasItemAreaAppearance AndAlso Me.itemAreaAppearanceHolder.RootAppearance Is propChange.Source Then
				Me.NotifyPropChange(PropertyIds.ItemAreaAppearance, propChange)
			End If 
		End Sub


		#End Region 'OnSubObjectPropChanged(Override)

		#Region "ToString (Override)"
    	''' <summary>
    	''' Returns an empty string. The ExpandableObjectConverter on this class displays the object
    	''' through ToString, so the collapsed node in a property grid shows a blank value instead
    	''' of the type name.
    	''' </summary>
    	Public Overrides Function ToString() As String
			Return String.Empty
		End Function 
		#End Region 'ToString (Override)

		#Region "Appearance"

		''' <summary>
		''' Returns or sets an <see cref="AppearanceBase"/> object that determines the appearance of the Item in the <see cref="UltraExplorerBarGroup"/>.
		''' </summary>
		<LocalizedDescription("LD_UltraExplorerBarGroupAppearances_P_Appearance"), LocalizedCategory("LC_Appearance")>  _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property [Appearance]() As AppearanceBase
		Get	
			' Reading creates and subscribes a missing holder first, so the getter never
			' dereferences a Nothing holder and callers can use the returned appearance directly.
			If Me.mainAppearanceHolder Is Nothing Then 
				Me.mainAppearanceHolder = New AppearanceHolder()
				AddHandler Me.mainAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If 
			
			' The collection is assigned on every read rather than once. A holder created while no
			' explorer bar was reachable picks up the Appearances collection as soon as one is;
			' while ExplorerBar is Nothing, the holder keeps whatever collection it had.
			If Not Me.ExplorerBar Is Nothing Then 
				Me.mainAppearanceHolder.Collection = Me.ExplorerBar.Appearances
			End If 
			
			Return Me.mainAppearanceHolder.Appearance
		End Get
		Set
			' The assignment is skipped only when a holder exists, already has an appearance, and
			' value is that same instance. Example: setting Appearance to appearance A twice
			' leaves the second call without effect and without a notification. Setting it to B
			' afterwards, or to A while the holder reports no appearance, goes through.
			If Me.mainAppearanceHolder Is Nothing OrElse  Not Me.mainAppearanceHolder.HasAppearance OrElse value IsNot Me.mainAppearanceHolder.Appearance Then
				If Me.mainAppearanceHolder Is Nothing Then 
					Me.mainAppearanceHolder = New AppearanceHolder()
					AddHandler Me.mainAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If 

				' The collection is set before the value is assigned, so the holder already knows
				' the explorer bar's collection when it receives value.
				If Not Me.ExplorerBar Is Nothing Then 
					Me.mainAppearanceHolder.Collection = Me.ExplorerBar.Appearances
				End If 					
				
				Me.mainAppearanceHolder.Appearance = value

				' Skipped while InitializeFrom copies values, so building a clone raises no change
				' notifications.
				If Not Me.isInitializing Then
					Me.NotifyPropChange(PropertyIds.Appearance)
				End If					
			End If
		End Set
		End Property
		
		''' <summary>
		''' Indicates whether this object has a reference to an <see cref="AppearanceBase"/> object.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public ReadOnly Property HasAppearance() As Boolean
		Get
			' False when the holder was never created; otherwise the holder's own HasAppearance
			' decides.
			Return Not Me.mainAppearanceHolder Is Nothing AndAlso Me.mainAppearanceHolder.HasAppearance
		End Get
		End Property

		''' <summary>
		''' Used by GetObjectData and by the overall ShouldSerialize. HasAppearance is checked first
		''' so a Nothing holder is never dereferenced, and the holder's own ShouldSerialize then has
		''' the final say.
		''' </summary>
		Protected Function ShouldSerializeAppearance() As Boolean
			Return Me.HasAppearance AndAlso Me.mainAppearanceHolder.ShouldSerialize
		End Function

		''' <summary>
		''' Resets the <see cref="Appearance"/>
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetAppearance()
			' Does nothing and raises nothing when no appearance is held. Otherwise it clears the
			' holder and reports PropertyIds.Appearance; this path does not look at
			' isInitializing.
			If Me.HasAppearance Then
				Me.mainAppearanceHolder.Reset()
				Me.NotifyPropChange(PropertyIds.Appearance)
			End If
		End Sub 'ResetAppearance

		#End Region 'Appearance

		#Region "ActiveAppearance"

		''' <summary>
		''' Returns or sets an <see cref="AppearanceBase"/> object that determines the appearance of the Item in the <see cref="UltraExplorerBarGroup"/> when the parent group is active.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), LocalizedDescription("LD_UltraExplorerBarGroupAppearances_P_ActiveAppearance"), LocalizedCategory("LC_Appearance")>  _
		Public Property [ActiveAppearance]() As AppearanceBase
		Get
			' Same on-demand creation as Appearance: the active-state holder appears on first
			' access and is subscribed, so edits to its appearance reach OnSubObjectPropChanged
			' and come out as PropertyIds.ActiveAppearance.
			If Me.activeAppearanceHolder Is Nothing Then 
				Me.activeAppearanceHolder = New AppearanceHolder()
				AddHandler Me.activeAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If

			If Not Me.ExplorerBar Is Nothing Then 
				Me.activeAppearanceHolder.Collection = Me.ExplorerBar.Appearances
			End If 			
			
			Return Me.activeAppearanceHolder.Appearance
		End Get
		Set
			' A new instance, or any value while the holder is empty, is stored; assigning the
			' instance already held changes nothing.
			If Me.activeAppearanceHolder Is Nothing OrElse  Not Me.activeAppearanceHolder.HasAppearance OrElse value IsNot Me.activeAppearanceHolder.Appearance Then
				If Me.activeAppearanceHolder Is Nothing Then 
					Me.activeAppearanceHolder = New AppearanceHolder()
					AddHandler Me.activeAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If 

				If Not Me.ExplorerBar Is Nothing Then 
					Me.activeAppearanceHolder.Collection = Me.ExplorerBar.Appearances
				End If 					
				
				Me.activeAppearanceHolder.Appearance = value

				If Not Me.isInitializing Then
					Me.NotifyPropChange(PropertyIds.Appearance)
				End If					
			End If
		End Set
		End Property
		
		''' <summary>
		''' Indicates whether this object has a reference to an <see cref="AppearanceBase"/> object.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>  _
		Public ReadOnly Property HasActiveAppearance() As Boolean
		Get
			' Reports False for a holder that was never created, which keeps GetObjectData and
			' OnSubObjectPropChanged away from a Nothing field.
			Return Not Me.activeAppearanceHolder Is Nothing AndAlso Me.activeAppearanceHolder.HasAppearance
		End Get
		End Property

		''' <summary>
		''' Decides whether GetObjectData writes the "ActiveAppearance" entry.
		''' </summary>
		Protected Function ShouldSerializeActiveAppearance() As Boolean
			Return Me.HasActiveAppearance AndAlso Me.activeAppearanceHolder.ShouldSerialize
		End Function

		''' <summary>
		''' Resets the <see cref="ActiveAppearance"/>
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetActiveAppearance()
			' Clears the active-state appearance and reports PropertyIds.ActiveAppearance; Reset
			' calls this right after ResetAppearance.
			If Me.HasActiveAppearance Then
				Me.activeAppearanceHolder.Reset()
				Me.NotifyPropChange(PropertyIds.ActiveAppearance)
			End If
		End Sub 'ResetActiveAppearance

		#End Region 'ActiveAppearance

		#Region "ActiveHeaderAppearance"

		''' <summary>
		''' Returns or sets an <see cref="AppearanceBase"/> object that determines the appearance of the header in the <see cref="UltraExplorerBarGroup"/> when the parent group is active.
		''' </summary>
		<LocalizedDescription("LD_UltraExplorerBarGroupAppearances_P_ActiveHeaderAppearance"), LocalizedCategory("LC_Appearance")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property [ActiveHeaderAppearance]() As AppearanceBase
		Get
			' The header holder for the active state is created and subscribed here on first read,
			' independently of the item-level ActiveAppearance holder.
			If Me.activeHeaderAppearanceHolder Is Nothing Then 
				Me.activeHeaderAppearanceHolder = New AppearanceHolder()
				AddHandler Me.activeHeaderAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If

			If Not Me.ExplorerBar Is Nothing Then 
				Me.activeHeaderAppearanceHolder.Collection = Me.ExplorerBar.Appearances
			End If 			
			
			Return Me.activeHeaderAppearanceHolder.Appearance
		End Get
		Set
			' Reassigning the instance already in the holder is a no-op, so repeated designer
			' writes of the same object do not raise repeated notifications.
			If Me.activeHeaderAppearanceHolder Is Nothing OrElse  Not Me.activeHeaderAppearanceHolder.HasAppearance OrElse value IsNot Me.activeHeaderAppearanceHolder.Appearance Then
				If Me.activeHeaderAppearanceHolder Is Nothing Then 
					Me.activeHeaderAppearanceHolder = New AppearanceHolder()
					AddHandler Me.activeHeaderAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If 

				If Not Me.ExplorerBar Is Nothing Then 
					Me.activeHeaderAppearanceHolder.Collection = Me.ExplorerBar.Appearances
				End If 					
				
				Me.activeHeaderAppearanceHolder.Appearance = value

				If Not Me.isInitializing Then
					' Reported under its own id so listeners can tell a header change from an
					' item-level active change.
					Me.NotifyPropChange(PropertyIds.ActiveHeaderAppearance)
				End If					
			End If
		End Set
		End Property
		
		''' <summary>
		''' Indicates whether this object has a reference to an <see cref="AppearanceBase"/> object.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>  _
		Public ReadOnly Property HasActiveHeaderAppearance() As Boolean
		Get
			' True only if a holder exists and it reports an appearance.
			Return Not Me.activeHeaderAppearanceHolder Is Nothing AndAlso Me.activeHeaderAppearanceHolder.HasAppearance
		End Get
		End Property

		''' <summary>
		''' Controls the "ActiveHeaderAppearance" entry in GetObjectData and contributes to the
		''' overall ShouldSerialize.
		''' </summary>
		Protected Function ShouldSerializeActiveHeaderAppearance() As Boolean
			Return Me.HasActiveHeaderAppearance AndAlso Me.activeHeaderAppearanceHolder.ShouldSerialize
		End Function

		''' <summary>
		''' Resets the <see cref="ActiveHeaderAppearance"/>
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetActiveHeaderAppearance()
			' Raises PropertyIds.ActiveHeaderAppearance only when there was something to clear, so
			' resetting an untouched property is silent.
			If Me.HasActiveHeaderAppearance Then
				Me.activeHeaderAppearanceHolder.Reset()
				Me.NotifyPropChange(PropertyIds.ActiveHeaderAppearance)
			End If
		End Sub 'ResetActiveHeaderAppearance

		#End Region 'ActiveHeaderAppearance

		#Region "EditAppearance"

		''' <summary>
		''' Returns or sets an <see cref="AppearanceBase"/> object that determines the appearance of the edit text box portion of the <see cref="UltraExplorerBarGroup"/> when the <see cref="Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroupSettings.LabelEdit">LabelEdit</see> property of this item is <b>True</b> and the item is in edit mode.
		''' </summary>
		<LocalizedDescription("LD_UltraExplorerBarGroupAppearances_P_EditAppearance"), LocalizedCategory("LC_Appearance")>  _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property [EditAppearance]() As AppearanceBase
		Get
			' The edit-mode holder is created on demand like the others; until the group is
			' edited, it may never exist at all.
			If Me.editAppearanceHolder Is Nothing Then 
				Me.editAppearanceHolder = New AppearanceHolder()
				AddHandler Me.editAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If 

			If Not Me.ExplorerBar Is Nothing Then 
				Me.editAppearanceHolder.Collection = Me.ExplorerBar.Appearances
			End If 			
			
			Return Me.editAppearanceHolder.Appearance
		End Get
		Set
			' Example: the holder is Nothing, so the first branch of the test is true and the
			' holder is created below before value is stored.
			If Me.editAppearanceHolder Is Nothing OrElse  Not Me.editAppearanceHolder.HasAppearance OrElse value IsNot Me.editAppearanceHolder.Appearance Then
				If Me.editAppearanceHolder Is Nothing Then 
					Me.editAppearanceHolder = New AppearanceHolder()
					AddHandler Me.editAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If 

				If Not Me.ExplorerBar Is Nothing Then 
					Me.editAppearanceHolder.Collection = Me.ExplorerBar.Appearances
				End If 					
				
				' Assigned after the collection step, so the holder sees the explorer bar's
				' collection before the appearance arrives.
				Me.editAppearanceHolder.Appearance = value

				If Not Me.isInitializing Then
					Me.NotifyPropChange(PropertyIds.EditAppearance)
				End If					
			End If
		End Set
		End Property
		
		''' <summary>
		''' Indicates whether this object has a reference to an <see cref="AppearanceBase"/> object.
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasEditAppearance() As Boolean
		Get
			' A Nothing holder means no edit appearance, and the check short-circuits before the
			' holder is touched.
			Return Not Me.editAppearanceHolder Is Nothing AndAlso Me.editAppearanceHolder.HasAppearance
		End Get
		End Property

		''' <summary>
		''' False keeps "EditAppearance" out of the serialized stream.
		''' </summary>
		Protected Function ShouldSerializeEditAppearance() As Boolean
			Return Me.HasEditAppearance AndAlso Me.editAppearanceHolder.ShouldSerialize
		End Function

		''' <summary>
		''' Resets the <see cref="EditAppearance"/>
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetEditAppearance()
			' Clears the edit appearance and raises PropertyIds.EditAppearance when one was
			' present.
			If Me.HasEditAppearance Then
				Me.editAppearanceHolder.Reset()
				Me.NotifyPropChange(PropertyIds.EditAppearance)
			End If
		End Sub 'ResetEditAppearance

		#End Region 'EditAppearance

		#Region "HeaderAppearance"

		''' <summary>
		''' Returns or sets an <see cref="AppearanceBase"/> object that determines the appearance of the header portion of the <see cref="UltraExplorerBarGroup"/> when the item is not selected, active or hot tracked in an Outlook ExplorerBar.
		''' </summary>
		<LocalizedDescription("LD_UltraExplorerBarGroupAppearances_P_HeaderAppearance"), LocalizedCategory("LC_Appearance")>  _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property [HeaderAppearance]() As AppearanceBase
		Get
			' Header appearance holder, created and subscribed on first read and bound to the
			' explorer bar's Appearances when one is reachable.
			If Me.headerAppearanceHolder Is Nothing Then 
				Me.headerAppearanceHolder = New AppearanceHolder()
				AddHandler Me.headerAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If 

			If Not Me.ExplorerBar Is Nothing Then 
				Me.headerAppearanceHolder.Collection = Me.ExplorerBar.Appearances
			End If 			
			
			Return Me.headerAppearanceHolder.Appearance
		End Get
		Set
			' Stores value unless the holder already holds exactly this instance; Nothing is
			' accepted and handed to the holder like any other value.
			If Me.headerAppearanceHolder Is Nothing OrElse  Not Me.headerAppearanceHolder.HasAppearance OrElse value IsNot Me.headerAppearanceHolder.Appearance Then
				If Me.headerAppearanceHolder Is Nothing Then 
					Me.headerAppearanceHolder = New AppearanceHolder()
					AddHandler Me.headerAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If 

				If Not Me.ExplorerBar Is Nothing Then 
					Me.headerAppearanceHolder.Collection = Me.ExplorerBar.Appearances
				End If 					
				
				' From here on, changes made inside the stored appearance are forwarded through
				' OnSubObjectPropChanged as PropertyIds.HeaderAppearance.
				Me.headerAppearanceHolder.Appearance = value

				If Not Me.isInitializing Then
					Me.NotifyPropChange(PropertyIds.HeaderAppearance)
				End If					
			End If
		End Set
		End Property
		
		''' <summary>
		''' Indicates whether this object has a reference to an <see cref="AppearanceBase"/> object.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public ReadOnly Property HasHeaderAppearance() As Boolean
		Get
			' True only if a holder exists and it reports an appearance.
			Return Not Me.headerAppearanceHolder Is Nothing AndAlso Me.headerAppearanceHolder.HasAppearance
		End Get
		End Property

		''' <summary>
		''' Both conditions must hold: an appearance must be present and the holder must want
		''' serialization.
		''' </summary>
		Protected Function ShouldSerializeHeaderAppearance() As Boolean
			Return Me.HasHeaderAppearance AndAlso Me.headerAppearanceHolder.ShouldSerialize
		End Function

		''' <summary>
		''' Resets the <see cref="HeaderAppearance"/>
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetHeaderAppearance()
			' Clears the header appearance and reports it; an untouched header raises nothing.
			If Me.HasHeaderAppearance Then
				Me.headerAppearanceHolder.Reset()
				Me.NotifyPropChange(PropertyIds.HeaderAppearance)
			End If
		End Sub 'ResetHeaderAppearance

		#End Region 'HeaderAppearance

		#Region "HeaderHotTrackAppearance"

		''' <summary>
		''' Returns or sets an <see cref="AppearanceBase"/> object that determines the appearance of the header portion of the <see cref="UltraExplorerBarGroup"/> when <see cref="UltraExplorerBarGroupSettings.AllowHotTracking"/> is <b>True</b> for the group and the the <see cref="UltraExplorerBar"/> and the mouse is over the header.
		''' </summary>
		<LocalizedDescription("LD_UltraExplorerBarGroupAppearances_P_HeaderHotTrackAppearance"), LocalizedCategory("LC_Appearance")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property [HeaderHotTrackAppearance]() As AppearanceBase
		Get
			' The hot-tracked header holder is separate from the plain header holder, so the two
			' are stored, reset and reported independently.
			If Me.headerHotTrackAppearanceHolder Is Nothing Then 
				Me.headerHotTrackAppearanceHolder = New AppearanceHolder()
				AddHandler Me.headerHotTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If 

			If Not Me.ExplorerBar Is Nothing Then 
				Me.headerHotTrackAppearanceHolder.Collection = Me.ExplorerBar.Appearances
			End If 			
			
			Return Me.headerHotTrackAppearanceHolder.Appearance
		End Get
		Set
			' A holder that exists but is empty always accepts the assignment, even when value is
			' the instance the holder reports.
			If Me.headerHotTrackAppearanceHolder Is Nothing OrElse  Not Me.headerHotTrackAppearanceHolder.HasAppearance OrElse value IsNot Me.headerHotTrackAppearanceHolder.Appearance Then
				If Me.headerHotTrackAppearanceHolder Is Nothing Then 
					Me.headerHotTrackAppearanceHolder = New AppearanceHolder()
					AddHandler Me.headerHotTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If 

				If Not Me.ExplorerBar Is Nothing Then 
					Me.headerHotTrackAppearanceHolder.Collection = Me.ExplorerBar.Appearances
				End If 					
				
				Me.headerHotTrackAppearanceHolder.Appearance = value

				If Not Me.isInitializing Then
					' Not raised during InitializeFrom, where several appearances are copied in
					' one pass.
					Me.NotifyPropChange(PropertyIds.HeaderHotTrackAppearance)
				End If					
			End If
		End Set
		End Property
		
		''' <summary>
		''' Indicates whether this object has a reference to an <see cref="AppearanceBase"/> object.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public ReadOnly Property HasHeaderHotTrackAppearance() As Boolean
		Get
			' False for a holder that was never created.
			Return Not Me.headerHotTrackAppearanceHolder Is Nothing AndAlso Me.headerHotTrackAppearanceHolder.HasAppearance
		End Get
		End Property

		''' <summary>
		''' Governs the "HeaderHotTrackAppearance" entry and participates in the combined
		''' ShouldSerialize result.
		''' </summary>
		Protected Function ShouldSerializeHeaderHotTrackAppearance() As Boolean
			Return Me.HasHeaderHotTrackAppearance AndAlso Me.headerHotTrackAppearanceHolder.ShouldSerialize
		End Function

		''' <summary>
		''' Resets the <see cref="HeaderHotTrackAppearance"/>
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetHeaderHotTrackAppearance()
			' Reports PropertyIds.HeaderHotTrackAppearance after clearing, only when an appearance
			' was present.
			If Me.HasHeaderHotTrackAppearance Then
				Me.headerHotTrackAppearanceHolder.Reset()
				Me.NotifyPropChange(PropertyIds.HeaderHotTrackAppearance)
			End If
		End Sub 'ResetHeaderHotTrackAppearance

		#End Region 'HeaderHotTrackAppearance

		#Region "HotTrackAppearance"

		''' <summary>
		''' Returns or sets an <see cref="AppearanceBase"/> object that can be used to determine the appearance of the <see cref="UltraExplorerBarGroup"/> when group can be selected and <see cref="UltraExplorerBarGroupSettings.AllowHotTracking"/> is <b>True</b>, the <see cref="UltraExplorerBarGroupSettings.AppearanceMode"/> is set to <b>HotTrack</b> and the mouse is over the item.
		''' </summary>
		<LocalizedDescription("LD_UltraExplorerBarGroupAppearances_P_HotTrackAppearance"), LocalizedCategory("LC_Appearance")>  _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property [HotTrackAppearance]() As AppearanceBase
		Get
			' Item-level hot-track holder, created on first access and subscribed so its edits are
			' routed as PropertyIds.HotTrackAppearance.
			If Me.hotTrackAppearanceHolder Is Nothing Then 
				Me.hotTrackAppearanceHolder = New AppearanceHolder()
				AddHandler Me.hotTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If 

			If Not Me.ExplorerBar Is Nothing Then 
				Me.hotTrackAppearanceHolder.Collection = Me.ExplorerBar.Appearances
			End If 			
			
			Return Me.hotTrackAppearanceHolder.Appearance
		End Get
		Set
			' Three ways in: no holder yet, an empty holder, or a different instance than the one
			' held.
			If Me.hotTrackAppearanceHolder Is Nothing OrElse  Not Me.hotTrackAppearanceHolder.HasAppearance OrElse value IsNot Me.hotTrackAppearanceHolder.Appearance Then
				If Me.hotTrackAppearanceHolder Is Nothing Then 
					Me.hotTrackAppearanceHolder = New AppearanceHolder()
					AddHandler Me.hotTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If 

				If Not Me.ExplorerBar Is Nothing Then 
					Me.hotTrackAppearanceHolder.Collection = Me.ExplorerBar.Appearances
				End If 					
				
				Me.hotTrackAppearanceHolder.Appearance = value

				If Not Me.isInitializing Then
					' Raised only outside InitializeFrom.
					Me.NotifyPropChange(PropertyIds.HotTrackAppearance)
				End If					
			End If
		End Set
		End Property
		
		''' <summary>
		''' Indicates whether this object has a reference to an <see cref="AppearanceBase"/> object.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public ReadOnly Property HasHotTrackAppearance() As Boolean
		Get
			' Short-circuits on a Nothing holder before asking it anything.
			Return Not Me.hotTrackAppearanceHolder Is Nothing AndAlso Me.hotTrackAppearanceHolder.HasAppearance
		End Get
		End Property

		''' <summary>
		''' Controls the "HotTrackAppearance" entry in GetObjectData.
		''' </summary>
		Protected Function ShouldSerializeHotTrackAppearance() As Boolean
			Return Me.HasHotTrackAppearance AndAlso Me.hotTrackAppearanceHolder.ShouldSerialize
		End Function

		''' <summary>
		''' Resets the <see cref="HotTrackAppearance"/>
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetHotTrackAppearance()
			' Clears and reports the hot-track appearance; without an appearance, this returns
			' silently.
			If Me.HasHotTrackAppearance Then
				Me.hotTrackAppearanceHolder.Reset()
				Me.NotifyPropChange(PropertyIds.HotTrackAppearance)
			End If
		End Sub 'ResetHotTrackAppearance

		#End Region 'HotTrackAppearance

        #Region "NavigationOverflowButtonAppearance"


        ''' <summary>
        ''' Returns or sets an <see cref="AppearanceBase"/> object that determines the appearance of the OverflowButton when a the group is active
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBarGroupAppearances_P_NavigationOverflowButtonAppearance"), LocalizedCategory("LC_Appearance")> _
 <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
 Public Property [NavigationOverflowButtonAppearance]() As AppearanceBase
            Get
                ' The overflow button holder is built on first access; before that,
                ' HasNavigationOverflowButtonAppearance stays False and nothing of it is
                ' serialized.
                If Me.navigationOverflowButtonAppearanceHolder Is Nothing Then
                    Me.navigationOverflowButtonAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.navigationOverflowButtonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If 'End If

                If Not Me.ExplorerBar Is Nothing Then
                    Me.navigationOverflowButtonAppearanceHolder.Collection = Me.ExplorerBar.Appearances
                End If 'End If

                Return Me.navigationOverflowButtonAppearanceHolder.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                ' "Not Value Is" is the same identity test as IsNot in the other setters: only the
                ' exact instance already held counts as unchanged.
                If Me.navigationOverflowButtonAppearanceHolder Is Nothing OrElse Not Me.navigationOverflowButtonAppearanceHolder.HasAppearance OrElse Not Value Is Me.navigationOverflowButtonAppearanceHolder.Appearance Then
                    If Me.navigationOverflowButtonAppearanceHolder Is Nothing Then
                        Me.navigationOverflowButtonAppearanceHolder = New AppearanceHolder()
                        AddHandler Me.navigationOverflowButtonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If 'End If

                    If Not Me.ExplorerBar Is Nothing Then
                        Me.navigationOverflowButtonAppearanceHolder.Collection = Me.ExplorerBar.Appearances
                    End If 'End If

                    Me.navigationOverflowButtonAppearanceHolder.Appearance = Value

                    If Not Me.isInitializing Then
                        ' Uses this property's own id, so listeners can tell it apart from the
                        ' hot-track and selected overflow button appearances.
                        Me.NotifyPropChange(PropertyIds.NavigationOverflowButtonAppearance)
                    End If 'End If
                End If 'End If

            End Set
        End Property

        ''' <summary>
        ''' Indicates whether this object has a reference to an <see cref="AppearanceBase"/> object.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property HasNavigationOverflowButtonAppearance() As Boolean
            Get
                ' True only if a holder exists and it reports an appearance.
                Return (Not Me.navigationOverflowButtonAppearanceHolder Is Nothing) AndAlso Me.navigationOverflowButtonAppearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Decides whether GetObjectData writes "NavigationOverflowButtonAppearance".
        ''' </summary>
        Protected Function ShouldSerializeNavigationOverflowButtonAppearance() As Boolean
            Return Me.HasNavigationOverflowButtonAppearance AndAlso Me.navigationOverflowButtonAppearanceHolder.ShouldSerialize
        End Function 'ShouldSerializeNavigationOverflowButtonAppearance

        ''' <summary>
        ''' Resets the NavigationOverflowButtonAppearance.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetNavigationOverflowButtonAppearance()
            ' Clears the overflow button appearance and reports it when one was held.
            If Me.HasNavigationOverflowButtonAppearance Then
                Me.navigationOverflowButtonAppearanceHolder.Reset()
                Me.NotifyPropChange(PropertyIds.NavigationOverflowButtonAppearance)
            End If
        End Sub 'ResetNavigationOverflowButtonAppearance
#End Region 'NavigationOverflowButtonAppearance

#Region "NavigationOverflowButtonHotTrackAppearance"


        ''' <summary>
        ''' Returns or sets an <see cref="AppearanceBase"/> object that determines the appearance of the OverflowButton when a the group is active and hot tracked.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBarGroupAppearances_P_NavigationOverflowButtonHotTrackAppearance"), LocalizedCategory("LC_Appearance")> _
<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
Public Property [NavigationOverflowButtonHotTrackAppearance]() As AppearanceBase
            Get
                ' Hot-tracked overflow button holder, created and subscribed on first read like
                ' the rest.
                If Me.navigationOverflowButtonHotTrackAppearanceHolder Is Nothing Then
                    Me.navigationOverflowButtonHotTrackAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.navigationOverflowButtonHotTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If 'End If

                If Not Me.ExplorerBar Is Nothing Then
                    Me.navigationOverflowButtonHotTrackAppearanceHolder.Collection = Me.ExplorerBar.Appearances
                End If 'End If

                Return Me.navigationOverflowButtonHotTrackAppearanceHolder.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                ' Skips the assignment only for the identical instance already stored in a
                ' non-empty holder.
                If Me.navigationOverflowButtonHotTrackAppearanceHolder Is Nothing OrElse Not Me.navigationOverflowButtonHotTrackAppearanceHolder.HasAppearance OrElse Not Value Is Me.navigationOverflowButtonHotTrackAppearanceHolder.Appearance Then
                    If Me.navigationOverflowButtonHotTrackAppearanceHolder Is Nothing Then
                        Me.navigationOverflowButtonHotTrackAppearanceHolder = New AppearanceHolder()
                        AddHandler Me.navigationOverflowButtonHotTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If 'End If

                    If Not Me.ExplorerBar Is Nothing Then
                        Me.navigationOverflowButtonHotTrackAppearanceHolder.Collection = Me.ExplorerBar.Appearances
                    End If 'End If

                    Me.navigationOverflowButtonHotTrackAppearanceHolder.Appearance = Value

                    If Not Me.isInitializing Then
                        ' Suppressed while InitializeFrom is copying.
                        Me.NotifyPropChange(PropertyIds.NavigationOverflowButtonHotTrackAppearance)
                    End If 'End If
                End If 'End If

            End Set
        End Property

        ''' <summary>
        ''' Indicates whether this object has a reference to an <see cref="AppearanceBase"/> object.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property HasNavigationOverflowButtonHotTrackAppearance() As Boolean
            Get
                ' False whenever the holder was never created.
                Return (Not Me.navigationOverflowButtonHotTrackAppearanceHolder Is Nothing) AndAlso Me.navigationOverflowButtonHotTrackAppearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Governs the "NavigationOverflowButtonHotTrackAppearance" entry.
        ''' </summary>
        Protected Function ShouldSerializeNavigationOverflowButtonHotTrackAppearance() As Boolean
            Return Me.HasNavigationOverflowButtonHotTrackAppearance AndAlso Me.navigationOverflowButtonHotTrackAppearanceHolder.ShouldSerialize
        End Function 'ShouldSerializeNavigationOverflowButtonHotTrackAppearance

        ''' <summary>
        ''' Resets the NavigationOverflowButtonHotTrackAppearance.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetNavigationOverflowButtonHotTrackAppearance()
            ' Reports PropertyIds.NavigationOverflowButtonHotTrackAppearance after clearing, only
            ' when an appearance was present.
            If Me.HasNavigationOverflowButtonHotTrackAppearance Then
                Me.navigationOverflowButtonHotTrackAppearanceHolder.Reset()
                Me.NotifyPropChange(PropertyIds.NavigationOverflowButtonHotTrackAppearance)
            End If
        End Sub 'ResetNavigationOverflowButtonHotTrackAppearance
#End Region 'NavigationOverflowButtonHotTrackAppearance


#Region "NavigationOverflowButtonSelectedAppearance"


        ''' <summary>
        ''' Returns or sets an <see cref="AppearanceBase"/> object that determines the appearance of the OverflowButton when a the group is active and selected.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraExplorerBarGroupAppearances_P_NavigationOverflowButtonSelectedAppearance")> _
<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
Public Property [NavigationOverflowButtonSelectedAppearance]() As AppearanceBase
            Get
                ' Selected-state overflow button holder, created on demand and wired to the
                ' explorer bar's Appearances when one is reachable.
                If Me.navigationOverflowButtonSelectedAppearanceHolder Is Nothing Then
                    Me.navigationOverflowButtonSelectedAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.navigationOverflowButtonSelectedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If 'End If

                If Not Me.ExplorerBar Is Nothing Then
                    Me.navigationOverflowButtonSelectedAppearanceHolder.Collection = Me.ExplorerBar.Appearances
                End If 'End If

                Return Me.navigationOverflowButtonSelectedAppearanceHolder.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                ' Stores value unless it is the instance a non-empty holder already holds.
                If Me.navigationOverflowButtonSelectedAppearanceHolder Is Nothing OrElse Not Me.navigationOverflowButtonSelectedAppearanceHolder.HasAppearance OrElse Not Value Is Me.navigationOverflowButtonSelectedAppearanceHolder.Appearance Then
                    If Me.navigationOverflowButtonSelectedAppearanceHolder Is Nothing Then
                        Me.navigationOverflowButtonSelectedAppearanceHolder = New AppearanceHolder()
                        AddHandler Me.navigationOverflowButtonSelectedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If 'End If

                    If Not Me.ExplorerBar Is Nothing Then
                        Me.navigationOverflowButtonSelectedAppearanceHolder.Collection = Me.ExplorerBar.Appearances
                    End If 'End If

                    Me.navigationOverflowButtonSelectedAppearanceHolder.Appearance = Value

                    If Not Me.isInitializing Then
                        ' Raised only outside InitializeFrom.
                        Me.NotifyPropChange(PropertyIds.NavigationOverflowButtonSelectedAppearance)
                    End If 'End If
                End If 'End If

            End Set
        End Property

        ''' <summary>
        ''' Indicates whether this object has a reference to an <see cref="AppearanceBase"/> object.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property HasNavigationOverflowButtonSelectedAppearance() As Boolean
            Get
                ' Reports whether a selected overflow button appearance is held; a missing holder
                ' counts as none.
                Return (Not Me.navigationOverflowButtonSelectedAppearanceHolder Is Nothing) AndAlso Me.navigationOverflowButtonSelectedAppearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Controls the "NavigationOverflowButtonSelectedAppearance" entry and feeds the combined
        ''' ShouldSerialize.
        ''' </summary>
        Protected Function ShouldSerializeNavigationOverflowButtonSelectedAppearance() As Boolean
            Return Me.HasNavigationOverflowButtonSelectedAppearance AndAlso Me.navigationOverflowButtonSelectedAppearanceHolder.ShouldSerialize
        End Function 'ShouldSerializeNavigationOverflowButtonSelectedAppearance

        ''' <summary>
        ''' Resets the NavigationOverflowButtonSelectedAppearance.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetNavigationOverflowButtonSelectedAppearance()
            ' Clears and reports the selected overflow button appearance when one was held.
            If Me.HasNavigationOverflowButtonSelectedAppearance Then
                Me.navigationOverflowButtonSelectedAppearanceHolder.Reset()
                Me.NotifyPropChange(PropertyIds.NavigationOverflowButtonSelectedAppearance)
            End If
        End Sub 'ResetNavigationOverflowButtonSelectedAppearance
#End Region 'NavigationOverflowButtonSelectedAppearance

        #Region "NavigationPaneHeaderAppearance"

        ''' <summary>
        ''' Returns or sets the appearance of the <see cref="UltraExplorerBarGroup"/> when the appearance mode is NavigationPane.
        ''' </summary>
        <LocalizedDescription("LD_UltraExplorerBarGroupAppearances_P_NavigationPaneHeaderAppearance")> _
        <LocalizedCategory("LC_Appearance")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property [NavigationPaneHeaderAppearance]() As AppearanceBase
            Get
                ' Navigation pane header holder, created and subscribed on first access.
                If Me.navigationPaneHeaderAppearanceHolder Is Nothing Then
                    Me.navigationPaneHeaderAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.navigationPaneHeaderAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me.ExplorerBar Is Nothing Then
                    Me.navigationPaneHeaderAppearanceHolder.Collection = Me.ExplorerBar.Appearances
                End If

                Return Me.navigationPaneHeaderAppearanceHolder.Appearance
            End Get
            Set
                ' Same identity rule as the other setters: only the instance already held in a
                ' non-empty holder is ignored.
                If Me.navigationPaneHeaderAppearanceHolder Is Nothing OrElse Not Me.navigationPaneHeaderAppearanceHolder.HasAppearance OrElse Not value Is Me.navigationPaneHeaderAppearanceHolder.Appearance Then
                    If Me.navigationPaneHeaderAppearanceHolder Is Nothing Then
                        Me.navigationPaneHeaderAppearanceHolder = New AppearanceHolder()
                        AddHandler Me.navigationPaneHeaderAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    If Not Me.ExplorerBar Is Nothing Then
                        Me.navigationPaneHeaderAppearanceHolder.Collection = Me.ExplorerBar.Appearances
                    End If

                    Me.navigationPaneHeaderAppearanceHolder.Appearance = value

                    If Not Me.isInitializing Then
                        ' Notification for the navigation pane header, suppressed during
                        ' InitializeFrom.
                        Me.NotifyPropChange(PropertyIds.NavigationPaneHeaderAppearance)
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Indicates whether this object has a reference to an <see cref="AppearanceBase"/> object.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Public ReadOnly Property HasNavigationPaneHeaderAppearance() As Boolean
            Get
                ' True only if a holder exists and it reports an appearance.
                Return Not Me.navigationPaneHeaderAppearanceHolder Is Nothing AndAlso Me.navigationPaneHeaderAppearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Decides whether "NavigationPaneHeaderAppearance" is written.
        ''' </summary>
        Protected Function ShouldSerializeNavigationPaneHeaderAppearance() As Boolean
            Return Me.HasNavigationPaneHeaderAppearance AndAlso Me.navigationPaneHeaderAppearanceHolder.ShouldSerialize
        End Function

        ''' <summary>
        ''' Resets the <see cref="NavigationPaneHeaderAppearance"/>.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetNavigationPaneHeaderAppearance()
            ' Clears the navigation pane header appearance; Reset calls this before the three
            ' overflow button resets.
            If Me.HasNavigationPaneHeaderAppearance Then
                Me.navigationPaneHeaderAppearanceHolder.Reset()
                Me.NotifyPropChange(PropertyIds.NavigationPaneHeaderAppearance)
            End If
        End Sub 'ResetNavigationPaneHeaderAppearance

        #End Region 'NavigationPaneHeaderAppearance 

		#Region "SelectedAppearance"

		''' <summary>
		''' Returns or sets an <see cref="AppearanceBase"/> object that can be used to determine the appearance of the <see cref="UltraExplorerBarGroup"/> when <see cref="UltraExplorerBarGroupSettings.AppearanceMode"/> is set to <b>Select</b> and the group is selected.
		''' </summary>
		<LocalizedDescription("LD_UltraExplorerBarGroupAppearances_P_SelectedAppearance"), LocalizedCategory("LC_Appearance")>  _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property [SelectedAppearance]() As AppearanceBase
		Get
			' Selected-state holder for the group, created on demand and subscribed so its edits
			' come out as PropertyIds.SelectedAppearance.
			If Me.selectedAppearanceHolder Is Nothing Then 
				Me.selectedAppearanceHolder = New AppearanceHolder()
				AddHandler Me.selectedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If 

			If Not Me.ExplorerBar Is Nothing Then 
				Me.selectedAppearanceHolder.Collection = Me.ExplorerBar.Appearances
			End If 			
			
			Return Me.selectedAppearanceHolder.Appearance
		End Get
		Set
			' Stores value unless the holder already holds that exact instance.
			If Me.selectedAppearanceHolder Is Nothing OrElse  Not Me.selectedAppearanceHolder.HasAppearance OrElse value IsNot Me.selectedAppearanceHolder.Appearance Then
				If Me.selectedAppearanceHolder Is Nothing Then 
					Me.selectedAppearanceHolder = New AppearanceHolder()
					AddHandler Me.selectedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If 

				If Not Me.ExplorerBar Is Nothing Then 
					Me.selectedAppearanceHolder.Collection = Me.ExplorerBar.Appearances
				End If 					
				
				Me.selectedAppearanceHolder.Appearance = value

				If Not Me.isInitializing Then
					' Raised only outside InitializeFrom.
					Me.NotifyPropChange(PropertyIds.SelectedAppearance)
				End If					
			End If
		End Set
		End Property
		
		''' <summary>
		''' Indicates whether this object has a reference to an <see cref="AppearanceBase"/> object.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)>  _
		Public ReadOnly Property HasSelectedAppearance() As Boolean
		Get
			' A missing holder counts as no selected appearance.
			Return Not Me.selectedAppearanceHolder Is Nothing AndAlso Me.selectedAppearanceHolder.HasAppearance
		End Get
		End Property

		''' <summary>
		''' Controls the "SelectedAppearance" entry in GetObjectData.
		''' </summary>
		Protected Function ShouldSerializeSelectedAppearance() As Boolean
			Return Me.HasSelectedAppearance AndAlso Me.selectedAppearanceHolder.ShouldSerialize
		End Function

		''' <summary>
		''' Resets the <see cref="SelectedAppearance"/>
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetSelectedAppearance()
			' Clears and reports the selected appearance when one is held; otherwise this is a
			' no-op.
			If Me.HasSelectedAppearance Then
				Me.selectedAppearanceHolder.Reset()
				Me.NotifyPropChange(PropertyIds.SelectedAppearance)
			End If
		End Sub 'ResetSelectedAppearance

		#End Region 'SelectedAppearance

		#Region "SelectedHeaderAppearance"

		''' <summary>
		''' Returns or sets an <see cref="AppearanceBase"/> object that can be used to determine the appearance of the header of the <see cref="UltraExplorerBarGroup"/> when <see cref="UltraExplorerBarGroupSettings.AppearanceMode"/> is set to <b>Select</b> and the group is selected.
		''' </summary>
		<LocalizedDescription("LD_UltraExplorerBarGroupAppearances_P_SelectedHeaderAppearance"), LocalizedCategory("LC_Appearance")>  _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property [SelectedHeaderAppearance]() As AppearanceBase
		Get
			' Selected header holder, created on first read and kept separate from the item-level
			' selected holder.
			If Me.selectedHeaderAppearanceHolder Is Nothing Then 
				Me.selectedHeaderAppearanceHolder = New AppearanceHolder()
				AddHandler Me.selectedHeaderAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If 
			
			If Not Me.ExplorerBar Is Nothing Then 
				Me.selectedHeaderAppearanceHolder.Collection = Me.ExplorerBar.Appearances
			End If 				
			
			Return Me.selectedHeaderAppearanceHolder.Appearance
		End Get
		Set
			' Example: after ResetSelectedHeaderAppearance empties the holder, assigning any
			' value, including the instance it reports, passes this test because HasAppearance is
			' False.
			If Me.selectedHeaderAppearanceHolder Is Nothing OrElse  Not Me.selectedHeaderAppearanceHolder.HasAppearance OrElse value IsNot Me.selectedHeaderAppearanceHolder.Appearance Then
				If Me.selectedHeaderAppearanceHolder Is Nothing Then 
					Me.selectedHeaderAppearanceHolder = New AppearanceHolder()
					AddHandler Me.selectedHeaderAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If 
				
				If Not Me.ExplorerBar Is Nothing Then 
					Me.selectedHeaderAppearanceHolder.Collection = Me.ExplorerBar.Appearances
				End If 					
				
				Me.selectedHeaderAppearanceHolder.Appearance = value

				If Not Me.isInitializing Then
					' Raised under the selected header id unless InitializeFrom is running.
					Me.NotifyPropChange(PropertyIds.SelectedHeaderAppearance)
				End If					
			End If
		End Set
		End Property
		
		''' <summary>
		''' Indicates whether this object has a reference to an <see cref="AppearanceBase"/> object.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public ReadOnly Property HasSelectedHeaderAppearance() As Boolean
		Get
			' True only if a holder exists and it reports an appearance.
			Return Not Me.selectedHeaderAppearanceHolder Is Nothing AndAlso Me.selectedHeaderAppearanceHolder.HasAppearance
		End Get
		End Property

		''' <summary>
		''' Governs the "SelectedHeaderAppearance" entry.
		''' </summary>
		Protected Function ShouldSerializeSelectedHeaderAppearance() As Boolean
			Return Me.HasSelectedHeaderAppearance AndAlso Me.selectedHeaderAppearanceHolder.ShouldSerialize
		End Function

		''' <summary>
		''' Resets the <see cref="SelectedHeaderAppearance"/>
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetSelectedHeaderAppearance()
			' Clears and reports the selected header appearance when one was held.
			If Me.HasSelectedHeaderAppearance Then
				Me.selectedHeaderAppearanceHolder.Reset()
				Me.NotifyPropChange(PropertyIds.SelectedHeaderAppearance)
			End If
		End Sub 'ResetSelectedHeaderAppearance


		#End Region 'SelectedHeaderAppearance

		#Region "ScrollButtonAppearance"

		''' <summary>
		''' Returns or sets an <see cref="AppearanceBase"/> object that determines the appearance of the scroll buttons when the scroll buttons are displayed.
		''' </summary>
		<LocalizedDescription("LD_UltraExplorerBarGroupAppearances_P_ScrollButtonAppearance"), LocalizedCategory("LC_Appearance")>  _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property [ScrollButtonAppearance]() As AppearanceBase
		Get
			' Scroll button holder, created and subscribed on first access and bound to the
			' explorer bar's collection when one is reachable.
			If Me.scrollButtonAppearanceHolder Is Nothing Then 
				Me.scrollButtonAppearanceHolder = New AppearanceHolder()
				AddHandler Me.scrollButtonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If 
			
			If Not Me.ExplorerBar Is Nothing Then 
				Me.scrollButtonAppearanceHolder.Collection = Me.ExplorerBar.Appearances
			End If 				
			
			Return Me.scrollButtonAppearanceHolder.Appearance
		End Get
		Set
			' Accepts value unless it is the instance a non-empty holder already holds.
			If Me.scrollButtonAppearanceHolder Is Nothing OrElse  Not Me.scrollButtonAppearanceHolder.HasAppearance OrElse value IsNot Me.scrollButtonAppearanceHolder.Appearance Then
				If Me.scrollButtonAppearanceHolder Is Nothing Then 
					Me.scrollButtonAppearanceHolder = New AppearanceHolder()
					AddHandler Me.scrollButtonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If 
				
				If Not Me.ExplorerBar Is Nothing Then 
					Me.scrollButtonAppearanceHolder.Collection = Me.ExplorerBar.Appearances
				End If 				
				
				
				Me.scrollButtonAppearanceHolder.Appearance = value

				If Not Me.isInitializing Then
					' Raised only outside InitializeFrom.
					Me.NotifyPropChange(PropertyIds.ScrollButtonAppearance)
				End If					
			End If
		End Set
		End Property
		
		''' <summary>
		''' Indicates whether this object has a reference to an <see cref="AppearanceBase"/> object.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public ReadOnly Property HasScrollButtonAppearance() As Boolean
		Get
			' False when no holder exists.
			Return Not Me.scrollButtonAppearanceHolder Is Nothing AndAlso Me.scrollButtonAppearanceHolder.HasAppearance
		End Get
		End Property

		''' <summary>
		''' Decides whether "ScrollButtonAppearance" is written.
		''' </summary>
		Protected Function ShouldSerializeScrollButtonAppearance() As Boolean
			Return Me.HasScrollButtonAppearance AndAlso Me.scrollButtonAppearanceHolder.ShouldSerialize
		End Function

		''' <summary>
		''' Resets the <see cref="ScrollButtonAppearance"/>
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetScrollButtonAppearance()
			' Clears the scroll button appearance and reports it only when there was one.
			If Me.HasScrollButtonAppearance Then
				Me.scrollButtonAppearanceHolder.Reset()
                Me.NotifyPropChange(PropertyIds.ScrollButtonAppearance)
			End If
		End Sub 'ResetScrollButtonAppearance

		#End Region 'ScrollButtonAppearance

		#Region "ScrollButtonHotTrackAppearance"

		''' <summary>
		''' Returns or sets an <see cref="AppearanceBase"/> object that determines the appearance of the scroll buttons when the scroll buttons are displayed and the mouse is over them.
		''' </summary>
		<LocalizedDescription("LD_UltraExplorerBarGroupAppearances_P_ScrollButtonHotTrackAppearance"), LocalizedCategory("LC_Appearance")>  _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property [ScrollButtonHotTrackAppearance]() As AppearanceBase
        Get
            ' Hot-tracked scroll button holder, built on first read, kept apart from the plain
            ' scroll button holder and routed under its own id.
            If Me.scrollButtonHotTrackAppearanceHolder Is Nothing Then
                Me.scrollButtonHotTrackAppearanceHolder = New AppearanceHolder()
                AddHandler Me.scrollButtonHotTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Not Me.ExplorerBar Is Nothing Then
                Me.scrollButtonHotTrackAppearanceHolder.Collection = Me.ExplorerBar.Appearances
            End If

            Return Me.scrollButtonHotTrackAppearanceHolder.Appearance
        End Get
        Set(ByVal Value As AppearanceBase)
            ' Skips only the identical instance already held in a non-empty holder.
            If Me.scrollButtonHotTrackAppearanceHolder Is Nothing OrElse Not Me.scrollButtonHotTrackAppearanceHolder.HasAppearance OrElse Not Value Is Me.scrollButtonHotTrackAppearanceHolder.Appearance Then
                If Me.scrollButtonHotTrackAppearanceHolder Is Nothing Then
                    Me.scrollButtonHotTrackAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.scrollButtonHotTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me.ExplorerBar Is Nothing Then
                    Me.scrollButtonHotTrackAppearanceHolder.Collection = Me.ExplorerBar.Appearances
                End If

                Me.scrollButtonHotTrackAppearanceHolder.Appearance = Value

                If Not Me.isInitializing Then
                    ' Suppressed during InitializeFrom.
                    Me.NotifyPropChange(PropertyIds.ScrollButtonHotTrackAppearance)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Indicates whether this object has a reference to an <see cref="AppearanceBase"/> object.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property HasScrollButtonHotTrackAppearance() As Boolean
        Get
            ' The parentheses change nothing: it still short-circuits on a Nothing holder before
            ' calling HasAppearance.
            Return Not (Me.scrollButtonHotTrackAppearanceHolder Is Nothing) AndAlso Me.scrollButtonHotTrackAppearanceHolder.HasAppearance
        End Get
    End Property

    ''' <summary>
    ''' Governs the "ScrollButtonHotTrackAppearance" entry.
    ''' </summary>
    Protected Function ShouldSerializeScrollButtonHotTrackAppearance() As Boolean
        Return Me.HasScrollButtonHotTrackAppearance AndAlso Me.scrollButtonHotTrackAppearanceHolder.ShouldSerialize
    End Function

    ''' <summary>
    ''' Resets the <see cref="ScrollButtonHotTrackAppearance"/>
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetScrollButtonHotTrackAppearance()
        ' Clears and reports the hot-tracked scroll button appearance when one was held.
        If Me.HasScrollButtonHotTrackAppearance Then
            Me.scrollButtonHotTrackAppearanceHolder.Reset()
            Me.NotifyPropChange(PropertyIds.ScrollButtonHotTrackAppearance)
        End If
    End Sub 'ResetScrollButtonHotTrackAppearance

#End Region 'ScrollButtonHotTrackAppearance

#Region "ItemAreaAppearance"

    ''' <summary>
    ''' Returns or sets an <see cref="AppearanceBase"/> object that determines the appearance of item area for the <see cref="UltraExplorerBarGroup"/>
    ''' </summary>
    <LocalizedDescription("LD_UltraExplorerBarGroupAppearances_P_ItemAreaAppearance"), LocalizedCategory("LC_Appearance")> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property [ItemAreaAppearance]() As AppearanceBase
        Get
            ' Item area holder, created on demand and subscribed so its edits are routed as
            ' PropertyIds.ItemAreaAppearance.
            If Me.itemAreaAppearanceHolder Is Nothing Then
                Me.itemAreaAppearanceHolder = New AppearanceHolder()
                AddHandler Me.itemAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If 'End If

            If Not Me.ExplorerBar Is Nothing Then
                Me.itemAreaAppearanceHolder.Collection = Me.ExplorerBar.Appearances
            End If 'End If

            Return Me.itemAreaAppearanceHolder.Appearance
        End Get
        Set(ByVal Value As AppearanceBase)
            ' Stores value unless the holder already holds that exact instance.
            If Me.itemAreaAppearanceHolder Is Nothing OrElse Not Me.itemAreaAppearanceHolder.HasAppearance OrElse Not Value Is Me.itemAreaAppearanceHolder.Appearance Then
                If Me.itemAreaAppearanceHolder Is Nothing Then
                    Me.itemAreaAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.itemAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If 'End If

                If Not Me.ExplorerBar Is Nothing Then
                    Me.itemAreaAppearanceHolder.Collection = Me.ExplorerBar.Appearances
                End If 'End If

                Me.itemAreaAppearanceHolder.Appearance = Value

                If Not Me.isInitializing Then
                    ' Raised only outside InitializeFrom.
                    Me.NotifyPropChange(PropertyIds.ItemAreaAppearance)
                End If 'End If
            End If 'End If

        End Set
    End Property

    ''' <summary>
    ''' Indicates whether this object has a reference to an <see cref="AppearanceBase"/> object.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public ReadOnly Property HasItemAreaAppearance() As Boolean
        Get
            ' True only if a holder exists and it reports an appearance.
            Return (Not Me.itemAreaAppearanceHolder Is Nothing) AndAlso Me.itemAreaAppearanceHolder.HasAppearance
        End Get
    End Property

    ''' <summary>
    ''' Decides whether "ItemAreaAppearance" is written; it is also the last appearance tested in
    ''' the combined ShouldSerialize.
    ''' </summary>
    Protected Function ShouldSerializeItemAreaAppearance() As Boolean
        Return Me.HasItemAreaAppearance AndAlso Me.itemAreaAppearanceHolder.ShouldSerialize
    End Function 'ShouldSerializeItemAreaAppearance

    ''' <summary>
    ''' Resets the ItemAreaAppearance.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetItemAreaAppearance()
        ' Clears and reports the item area appearance; Reset calls this last among the
        ' appearances, just before ResetTag.
        If Me.HasItemAreaAppearance Then
            Me.itemAreaAppearanceHolder.Reset()
            Me.NotifyPropChange(PropertyIds.ItemAreaAppearance)
        End If
    End Sub 'ResetItemAreaAppearance
#End Region 'ItemAreaAppearance

#Region "Non-Browsable"

		#Region "GroupSettings"

		''' <summary>
		''' Exposes the owning settings as stored, which is Nothing on instances from the
		''' parameterless or deserialization constructors until Initialize runs.
		''' </summary>
		Friend ReadOnly Property GroupSettings() As UltraExplorerBarGroupSettings
		Get
			Return Me._groupSettings
		End Get
		End Property
		#End Region 'GroupSettings

		#Region "Group"

		''' <summary>
		''' Reads through GroupSettings without a null check, so it needs settings from the settings
		''' constructor or from Initialize; on a clone or a freshly deserialized instance it would
		''' throw NullReferenceException.
		''' </summary>
		Friend ReadOnly Property Group() As UltraExplorerBarGroup
		Get
			Return Me.GroupSettings.Group
		End Get
		End Property
		#End Region 'Group

		#Region "ExplorerBar"

		''' <summary>
		''' Returns Nothing instead of throwing when no settings are attached. Every property getter
		''' and setter, and Initialize, test this before touching Appearances.
		''' </summary>
		Friend ReadOnly Property ExplorerBar() As UltraExplorerBar
		Get
			If Me._groupSettings Is Nothing Then
				Return Nothing
			Else
				Return Me._groupSettings.ExplorerBar
			End If
		End Get
		End Property
		#End Region 'ExplorerBar

#End Region 'Non-Browsable

		#Region "Reset"
    	''' <summary>
    	''' Clears all sixteen appearances, then the tag. Each Reset call raises its own
    	''' notification only if that appearance was set, so resetting an object that holds two
    	''' appearances reports exactly two appearance changes. Holders themselves are kept, just
    	''' emptied.
    	''' </summary>
    	Public Overridable Sub Reset()
			Me.ResetAppearance()
			Me.ResetActiveAppearance()
			Me.ResetActiveHeaderAppearance()
			Me.ResetEditAppearance()
			Me.ResetHeaderAppearance()
			Me.ResetHeaderHotTrackAppearance()
			Me.ResetHotTrackAppearance()
            Me.ResetNavigationPaneHeaderAppearance()
            Me.ResetNavigationOverflowButtonAppearance()
            Me.ResetNavigationOverflowButtonHotTrackAppearance()
            Me.ResetNavigationOverflowButtonSelectedAppearance()
			Me.ResetSelectedAppearance()
			Me.ResetSelectedHeaderAppearance()
			Me.ResetScrollButtonAppearance()
			Me.ResetScrollButtonHotTrackAppearance()

			Me.ResetItemAreaAppearance()
			
			' The tag is cleared after the appearances, so an empty result from ShouldSerialize
			' afterwards requires both to be gone.
			Me.ResetTag()
		End Sub 'Reset
#End Region 'Reset

	#Region "ShouldSerialize"
    	''' <summary>
    	''' True when at least one appearance or the tag has something to write. OrElse stops at the
    	''' first true, so later holders are not asked. It combines the same per-property checks
    	''' that GetObjectData uses, so False means GetObjectData would store no appearance entry.
    	''' </summary>
    	Protected Friend Overridable Function ShouldSerialize() As Boolean
		Return Me.ShouldSerializeAppearance() OrElse Me.ShouldSerializeActiveAppearance() OrElse Me.ShouldSerializeActiveHeaderAppearance() OrElse Me.ShouldSerializeEditAppearance() OrElse Me.ShouldSerializeHeaderAppearance() OrElse Me.ShouldSerializeHeaderHotTrackAppearance() OrElse Me.ShouldSerializeHotTrackAppearance() OrElse Me.ShouldSerializeNavigationPaneHeaderAppearance() OrElse Me.ShouldSerializeNavigationOverflowButtonAppearance() OrElse Me.ShouldSerializeNavigationOverflowButtonHotTrackAppearance() OrElse Me.ShouldSerializeNavigationOverflowButtonSelectedAppearance() OrElse Me.ShouldSerializeSelectedAppearance() OrElse Me.ShouldSerializeSelectedHeaderAppearance() OrElse Me.ShouldSerializeScrollButtonAppearance() OrElse Me.ShouldSerializeScrollButtonHotTrackAppearance() OrElse Me.ShouldSerializeItemAreaAppearance() OrElse Me.ShouldSerializeTag() 
	End Function
#End Region 'ShouldSerialize

	#Region "Clone"
    	''' <summary>
    	''' Produces a copy with no owning settings. The parameterless constructor leaves
    	''' _groupSettings Nothing, so the copy's ExplorerBar is Nothing and its holders get no
    	''' collection until Initialize is called on it.
    	''' </summary>
    	Friend Function Clone() As UltraExplorerBarGroupAppearances
			Dim newObj As UltraExplorerBarGroupAppearances = New UltraExplorerBarGroupAppearances()
			' Copying runs under the isInitializing flag, so the new object raises no
			' notifications while it is filled.
			newObj.InitializeFrom(Me)
			Return newObj
		End Function 
#End Region 'Clone 

		#Region "Initialize"
    	''' <summary>
    	''' Attaches the owning settings and reconnects holders that already exist. This is the step
    	''' that subscribes holders restored by the deserialization constructor, which left them
    	''' unsubscribed and without a collection.
    	''' </summary>
    	Friend Sub Initialize(ByVal settings As UltraExplorerBarGroupSettings) 
			' Stored before the ExplorerBar check because ExplorerBar is derived from these
			' settings.
			Me._groupSettings = settings

			' With settings that lead to no explorer bar, only the owner is recorded. Existing
			' holders stay unsubscribed; a later getter run with an explorer bar available sets
			' their collection but does not subscribe a holder that already exists.
			If Not Me.ExplorerBar Is Nothing Then 
				If Not Me.mainAppearanceHolder Is Nothing Then 
					' The collection is set before subscribing, the same order the property
					' accessors use when they create a holder.
					Me.mainAppearanceHolder.Collection = Me.ExplorerBar.Appearances
					AddHandler Me.mainAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If 

				If Not Me.activeAppearanceHolder Is Nothing Then 
					Me.activeAppearanceHolder.Collection = Me.ExplorerBar.Appearances
					AddHandler Me.activeAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If 
				If Not Me.activeHeaderAppearanceHolder Is Nothing Then 
					Me.activeHeaderAppearanceHolder.Collection = Me.ExplorerBar.Appearances
					AddHandler Me.activeHeaderAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If 
				If Not Me.editAppearanceHolder Is Nothing Then 
					Me.editAppearanceHolder.Collection = Me.ExplorerBar.Appearances
					AddHandler Me.editAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If 
				If Not Me.headerAppearanceHolder Is Nothing Then 
					Me.headerAppearanceHolder.Collection = Me.ExplorerBar.Appearances
					AddHandler Me.headerAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If 
				If Not Me.headerHotTrackAppearanceHolder Is Nothing Then 
					Me.headerHotTrackAppearanceHolder.Collection = Me.ExplorerBar.Appearances
					AddHandler Me.headerHotTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If 
				If Not Me.hotTrackAppearanceHolder Is Nothing Then 
					Me.hotTrackAppearanceHolder.Collection = Me.ExplorerBar.Appearances
					AddHandler Me.hotTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If 

                ' The navigation holders are reconnected the same way: collection first, then the
                ' change handler.
                If Not Me.navigationOverflowButtonAppearanceHolder Is Nothing Then
                    Me.navigationOverflowButtonAppearanceHolder.Collection = Me.ExplorerBar.Appearances
                    AddHandler Me.navigationOverflowButtonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                If Not Me.navigationOverflowButtonHotTrackAppearanceHolder Is Nothing Then
                    Me.navigationOverflowButtonHotTrackAppearanceHolder.Collection = Me.ExplorerBar.Appearances
                    AddHandler Me.navigationOverflowButtonHotTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                If Not Me.navigationOverflowButtonSelectedAppearanceHolder Is Nothing Then
                    Me.navigationOverflowButtonSelectedAppearanceHolder.Collection = Me.ExplorerBar.Appearances
                    AddHandler Me.navigationOverflowButtonSelectedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me.navigationPaneHeaderAppearanceHolder Is Nothing Then
                    Me.navigationPaneHeaderAppearanceHolder.Collection = Me.ExplorerBar.Appearances
                    AddHandler Me.navigationPaneHeaderAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

				If Not Me.selectedAppearanceHolder Is Nothing Then 
					Me.selectedAppearanceHolder.Collection = Me.ExplorerBar.Appearances
					AddHandler Me.selectedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If 
				If Not Me.selectedHeaderAppearanceHolder Is Nothing Then 
					Me.selectedHeaderAppearanceHolder.Collection = Me.ExplorerBar.Appearances
					AddHandler Me.selectedHeaderAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If 				
				
			End If 

		End Sub
#End Region 'Initialize

		#Region "InitializeFrom"
    	''' <summary>
    	''' Copies every appearance the source holds into this object by assigning the result of its
    	''' Clone through the public setters, so each copy gets its own holder and subscription
    	''' here, plus a collection if an explorer bar is reachable. Appearances the source lacks
    	''' are not touched. If this object already has values, they survive wherever the source is
    	''' empty.
    	''' </summary>
    	Friend Sub InitializeFrom(ByVal source As UltraExplorerBarGroupAppearances) 
			' Set before any setter runs so none of the sixteen assignments below raises
			' NotifyPropChange.
			Me.isInitializing = True

			' Wrapped in Try so the flag is cleared however the copying ends.
			Try

				If (source.HasAppearance) Then
					' The setter receives whatever the source appearance's Clone returns, not the
					' source instance; CType narrows that result back to AppearanceBase.
					Me.Appearance = CType(source.Appearance.Clone(), AppearanceBase)
				End If
				If (source.HasActiveAppearance) Then
					Me.ActiveAppearance = CType(source.ActiveAppearance.Clone(), AppearanceBase)
				End If
				If (source.HasActiveHeaderAppearance) Then
					Me.ActiveHeaderAppearance = CType(source.ActiveHeaderAppearance.Clone(), AppearanceBase)
				End If
				If (source.HasEditAppearance) Then
					Me.EditAppearance = CType(source.EditAppearance.Clone(), AppearanceBase)

				End If
				If (source.HasHeaderAppearance) Then
					Me.HeaderAppearance = CType(source.HeaderAppearance.Clone(), AppearanceBase)

				End If
				If (source.HasHeaderHotTrackAppearance) Then
					Me.HeaderHotTrackAppearance = CType(source.HeaderHotTrackAppearance.Clone(), AppearanceBase)

				End If
				If (source.HasHotTrackAppearance) Then
					Me.HotTrackAppearance = CType(source.HotTrackAppearance.Clone(), AppearanceBase)

				End If
				If (source.HasItemAreaAppearance) Then
					Me.ItemAreaAppearance = CType(source.ItemAreaAppearance.Clone(), AppearanceBase)

				End If
				If (source.HasNavigationOverflowButtonAppearance) Then
					Me.NavigationOverflowButtonAppearance = CType(source.NavigationOverflowButtonAppearance.Clone(), AppearanceBase)

				End If
				If (source.HasNavigationOverflowButtonHotTrackAppearance) Then
					Me.NavigationOverflowButtonHotTrackAppearance = CType(source.NavigationOverflowButtonHotTrackAppearance.Clone(), AppearanceBase)

				End If
				If (source.HasNavigationOverflowButtonSelectedAppearance) Then
					Me.NavigationOverflowButtonSelectedAppearance = CType(source.NavigationOverflowButtonSelectedAppearance.Clone(), AppearanceBase)

				End If
				If (source.HasNavigationPaneHeaderAppearance) Then
					Me.NavigationPaneHeaderAppearance = CType(source.NavigationPaneHeaderAppearance.Clone(), AppearanceBase)

				End If
				If (source.HasScrollButtonAppearance) Then
					Me.ScrollButtonAppearance = CType(source.ScrollButtonAppearance.Clone(), AppearanceBase)

				End If
				If (source.HasScrollButtonHotTrackAppearance) Then
					Me.ScrollButtonHotTrackAppearance = CType(source.ScrollButtonHotTrackAppearance.Clone(), AppearanceBase)

				End If
				If (source.HasSelectedAppearance) Then
					Me.SelectedAppearance = CType(source.SelectedAppearance.Clone(), AppearanceBase)

				End If
				If (source.HasSelectedHeaderAppearance) Then
					Me.SelectedHeaderAppearance = CType(source.SelectedHeaderAppearance.Clone(), AppearanceBase)

				End If
				
			Finally
				' Clearing the flag here guarantees it drops back to False even if a Clone call
				' throws; otherwise every later setter on this object would stay silent.
				Me.isInitializing = False
			End Try

			Return 
		End Sub
		#End Region 'InitializeFrom 

	End Class 

End Namespace
