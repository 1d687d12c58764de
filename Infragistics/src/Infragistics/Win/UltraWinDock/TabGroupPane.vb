#Region "Imports statements"
Option Strict On

Imports System
Imports Infragistics.Win
Imports System.Drawing
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports System.Drawing.Design
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Security.Permissions
Imports System.Windows.Forms

Imports System.Drawing.Printing
Imports System.Runtime.Serialization


#End Region ' Imports statements

Namespace Infragistics.Win.UltraWinDock
#Region "DockableControlPane"

	''' <summary>
	''' Represents a <see cref="DockablePaneBase"/> that provides a <see cref="DockableWindow"/> in 
	''' which to display a user interface component.
	''' </summary>
    <Serializable()> _
    Public Class DockableControlPane
        Inherits DockablePaneBase
        Implements ISerializable


		#Region "Member Variables"

		Private _container As DockableWindow			   = Nothing
		Private _control As Control					   = Nothing
		Private _flyoutSize As Size					   = FlyoutSizeDefault
		Private _originalControlBounds As Rectangle	   = Rectangle.Empty
		Private _pinned As Boolean					   = PinnedDefault
		Private _controlName As String				   = Nothing

		' IDataErrorInfo support
		'
		Private _containerEnterHandler		As EventHandler = Nothing
		Private _containerLeaveHandler		As EventHandler = Nothing
		Private _controlFocusChangeHandler	As EventHandler = Nothing
		Private _enteredContainer			As Boolean		= False
		
		' Keep track of the previous container for the control held
		' in case we need to restore it.
		' 
		Private previousContainer			As Control		= Nothing

		' IsMdiChild
		' 
		Private _isMdiChild					As Boolean		= IsMdiChildDefault
		Private _mdiChildIcon				As Icon			= Nothing

		' We should deserialize ctrl panes using the serialized 
		' index so that when merging our ctrl panes are sorted
		' correctly.
		'
		Private serializedCtrlPaneIndex As Integer = -1

		#End Region ' Member Variables

		#Region "Constants"

		Private Const PinnedDefault As Boolean = True
		Private Const IsMdiChildDefault As Boolean = False
		Private Shared ReadOnly FlyoutSizeDefault As Size = New Size(200, 200)

		#End Region ' Constants

		#Region "Constructors"

		''' <summary>
		''' Initializes a new <see cref="DockableControlPane"/> instance.
		''' </summary>
		''' <param name="internalId">The internal identifier of the pane.</param>
		''' <param name="floatingParentId">The identifier of the parent pane when floating.</param>
		''' <param name="floatingIndex">The index of the pane within its floating parent.</param>
		''' <param name="dockedParentId">The identifier of the parent pane when docked.</param>
		''' <param name="dockedIndex">The index of the pane within its docked parent.</param>
		Public Sub New(ByVal internalId As Guid, ByVal floatingParentId As Guid, ByVal floatingIndex As Integer, ByVal dockedParentId As Guid, ByVal dockedIndex As Integer)
			MyBase.New(internalId, floatingParentId, floatingIndex, dockedParentId, dockedIndex)
		End Sub

		''' <summary>
		''' Initializes a new <see cref="DockableControlPane"/> instance.
		''' </summary>
		Public Sub New()
		End Sub

		''' <summary>
		''' Initializes a new <see cref="DockableControlPane"/> instance.
		''' </summary>
		''' <param name="key">A string representing the key in the containing collection which uniquely identifies this instance.</param>
		Public Sub New(ByVal key As String)
			MyBase.New(key)
		End Sub

		''' <summary>
		''' Initializes a new <see cref="DockableControlPane"/> instance.
		''' </summary>
		''' <param name="control">A <see cref="Control"/> derived instance.</param>
		Public Sub New(ByVal control As Control)
			Me.New(String.Empty, control)
		End Sub

		''' <summary>
		''' Initializes a new <see cref="DockableControlPane"/> instance.
		''' </summary>
		''' <param name="key">A string representing the key in the containing collection which uniquely identifies this instance.</param>
		''' <param name="control">A <see cref="Control"/> derived instance.</param>
		Public Sub New(ByVal key As String, ByVal control As Control)
			Me.New(key, String.Empty, control)
		End Sub

		''' <summary>
		''' Initializes a new <see cref="DockableControlPane"/> instance.
		''' </summary>
		''' <param name="key">A string representing the key in the containing collection which uniquely identifies this instance.</param>
		''' <param name="text">The text to be associated with this instance.</param>
		Public Sub New(ByVal key As String, ByVal text As String)
			MyBase.New(key, text)
		End Sub

		''' <summary>
		''' Initializes a new <see cref="DockableControlPane"/> instance.
		''' </summary>
		''' <param name="key">A string representing the key in the containing collection which uniquely identifies this instance.</param>
		''' <param name="text">The text to be associated with this instance.</param>
		''' <param name="control">A <see cref="Control"/> derived instance.</param>
		Public Sub New(ByVal key As String, ByVal text As String, ByVal control As Control)
			MyBase.New(key, text)

			Me._control = control

			' Name and bounds are captured only when a control is passed; otherwise both stay
			' unset.
			If Not control Is Nothing Then
				Me._controlName = control.Name
				Me._originalControlBounds = control.Bounds
			End If
		End Sub
        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)


            ' Unknown entry names are ignored. Each field passes its current value as the fallback
            ' to DeserializeProperty.
            For Each entry As SerializationEntry In info

                Select Case entry.Name

                    Case "ControlName"
                        Me._controlName = DirectCast(Utils.DeserializeProperty(entry, GetType(String), Me._controlName), String)
                        Exit Select
                    Case "FlyoutSize"
                        Me._flyoutSize = DirectCast(Utils.DeserializeProperty(entry, GetType(Size), Me._flyoutSize), Size)
                        Exit Select
                    Case "OriginalControlBounds"
                        Me._originalControlBounds = DirectCast(Utils.DeserializeProperty(entry, GetType(Rectangle), Me._originalControlBounds), Rectangle)
                        Exit Select
                    Case "Pinned"
                        Me._pinned = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me._pinned), Boolean)
                        Exit Select
                    Case "IsMdiChild"
                        Me._isMdiChild = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me._isMdiChild), Boolean)
                        Exit Select
                    Case "MdiChildIcon"
                        Me._mdiChildIcon = DirectCast(Utils.DeserializeProperty(entry, GetType(Icon), Me._mdiChildIcon), Icon)
                        Exit Select
                    ' This stays -1 when the pane was saved without a manager, and
                    ' SortSerializedControlPanes then places it before indexed panes.
                    Case "ControlPaneIndex"
                        Me.serializedCtrlPaneIndex = DirectCast(Utils.DeserializeProperty(entry, GetType(Integer), Me.serializedCtrlPaneIndex), Integer)
                        Exit Select
                End Select

            Next


        End Sub


		#End Region ' Constructors

        #Region "Public Properties"

        ''' <summary>
        ''' Returns or sets the <see cref="Control"/> instance acting as the user interface of this pane.
        ''' </summary>
        <DefaultValue(CStr(Nothing))> _
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_DockableControlPane_P_Control")> _
        <TypeConverter(GetType(Infragistics.Win.UltraWinDock.Design.ControlPaneControlConverter))> _
        <MergableProperty(False)> _
        Public Property Control() As Control
            Get
                ' After deserialization or InitializeFrom only the control's name is known. The
                ' control is looked up through the manager on first access and then hooked into
                ' the container. Without a manager the getter keeps returning Nothing.
                If Me._control Is Nothing AndAlso Me._controlName IsNot Nothing _
                    AndAlso Me.Manager IsNot Nothing Then
                    Me._control = Me.Manager.GetControlFromName(Me._controlName, False)

                    If Me._control IsNot Nothing Then
                        Me._controlName = Me._control.Name
                        Me.HookContainedControl()
                    End If
                End If

                Return Me._control
            End Get

            Set(ByVal value As Control)
                If Me._control Is value Then
                    Return
				End If

                ' Only the outermost assignment sets and later clears IsBeingRepositioned, so a
                ' nested assignment made during repositioning does not switch the flag off early.
                ' Assigning Nothing never touches the flag.
                Dim reposition As Boolean = ((Not value Is Nothing) And Not Me.IsBeingRepositioned)

                If reposition Then
                    Me.IsBeingRepositioned = True
				End If

                ' IDataErrorInfo support
                ' Unhook 
                Me.UnhookContainedControl()

                ' By this point the old control has been unhooked and given back to its earlier
                ' parent. HookContainedControl below reparents the new one only when both a
                ' manager and a container exist.
                Me._control = value

                If Not value Is Nothing Then
                    Me._controlName = value.Name
                    Me._originalControlBounds = value.Bounds

				Else
					' Also reset the controlName and originalControlBounds when
					' control is set to null.
					'
                    Me._controlName = Nothing
                    ' Clearing the name matters as well. The Control getter looks a control up
                    ' again by _controlName whenever _control is Nothing, so a stale name would
                    ' bring the old control straight back.
                    Me._originalControlBounds = Rectangle.Empty
				End If

                ' IDataErrorInfo support
                ' Hook the control reference...
                '
                Me.HookContainedControl()

                If reposition Then
                    Me.IsBeingRepositioned = False
                End If


				Me.PropertyChanged(PropertyIds.Control)
			End Set
        End Property

#End Region ' Public Properties

		#Region "Base Overrides"

		''' <summary>
		''' Gets a value indicating whether this instance is active.
		''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Public Overrides ReadOnly Property IsActive() As Boolean
            Get
                ' A control that is being disposed makes the pane inactive, even if the manager
                ' still tracks the pane.
                If Me.Control Is Nothing OrElse Me.Control.Disposing OrElse Me.Manager Is Nothing Then
                    Return False
                End If

                Return Me.Manager.IsActivePane(Me)
            End Get
        End Property

        Protected Friend Overrides ReadOnly Property IsUnpinned() As Boolean
			Get
				Return Not Me.Pinned
			End Get

		End Property

		''' <summary>
		''' Gets a value indicating whether this instance is currently visible.
		''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Public Overrides ReadOnly Property IsVisible() As Boolean
            Get
                If Me.Manager Is Nothing OrElse Me.Closed OrElse Me.IsAncestorClosed OrElse Me.DockAreaPane Is Nothing Then
                    Return False

                End If

                If Me.Parent Is Nothing Then
                    Return False
                End If

                ' Docked panes that are unpinned, or shown as MDI children, report False here.
                If Me.DockedState = Infragistics.Win.UltraWinDock.DockedState.Docked AndAlso Me.IsUnpinned Then
                    Return False
                End If

                ' Support for IsMdiChild property
                If Me.DockedState = Infragistics.Win.UltraWinDock.DockedState.Docked AndAlso Me.IsMdiChild Then
                    Return False
                End If

                Return True
            End Get
        End Property


		''' <summary>
        ''' Returns/sets the suggestedSize for the host <see cref="DockableWindow"/> instance when in a 
        ''' flyout state.
		''' </summary>
		''' <value>A <see cref="Size"/> value.</value>
		''' <remarks>
		''' <b>FlyoutSize</b> returns a <see cref="Size"/> having both the <b>Width</b> and <b>Height</b> 
		''' set to 200.
		''' </remarks>
		<LocalizedCategory("LC_Appearance")> _
		<LocalizedDescription("LD_DockableControlPane_P_FlyoutSize")> _
		Public Property FlyoutSize() As Size
			Get
				Return Me._flyoutSize
			End Get

			Set(ByVal value As Size)
				If value = Me._flyoutSize Then
					Return
				End If

				' The field is updated before OnFlyoutSizeChanged so the manager reads the new
				' size.
				Me.InternalSetFlyoutSize(value)
            
				If Not Me.Manager Is Nothing Then
					Me.Manager.OnFlyoutSizeChanged(Me)
				End If
            
				Me.NotifyPropChange(PropertyIds.FlyoutSize)
			End Set
		End Property

		Protected Function ShouldSerializeFlyoutSize() As Boolean
			' FlyoutSize is serialized only when it differs from 200 by 200.
			Return (Not Me._flyoutSize = DockableControlPane.FlyoutSizeDefault)
		End Function

		''' <summary>
		''' Resets the <see cref="FlyoutSize"/> to its default value
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetFlyoutSize()
			Me.FlyoutSize = DockableControlPane.FlyoutSizeDefault
		End Sub

		''' <summary>
		''' Returns/sets the original bounds of the Control when it was assigned.
		''' </summary>
		<Browsable(False)> _
		Public Property OriginalControlBounds() As Rectangle
			Get
				Return Me._originalControlBounds
			End Get

			Set(ByVal Value As Rectangle)
				Me._originalControlBounds = Value
			End Set
		End Property

		''' <summary>
		''' This is True whenever a control is bound or its name is known, even if the bounds are
		''' Rectangle.Empty.
		''' </summary>
		Protected Function ShouldSerializeOriginalControlBounds() As Boolean
			' This is used at runtime so we don't want to check the designer 
			' in this method.
			Return (Not Me._control Is Nothing OrElse Not Me._controlName Is Nothing)
		End Function

		''' <summary>
		''' Returns true if the <b>DockableControlPane</b> is currently displayed in a <see cref="DockableWindow"/> in a flyout state.
		''' </summary>
		<Browsable(False)> _
		Public ReadOnly Property IsFlyoutPaneDisplayed() As Boolean
			Get
				If Me.Manager Is Nothing Then
					Return False
				End If

				Return Me.Manager.IsFlyoutPane(Me)
			End Get
		End Property

		''' <summary>
		''' Returns/Sets whether the instance should be pinned to the docked environment in a visible state.
		''' </summary>
		''' <remarks>
		''' When <b>Pinned</b> is false, the underlying <see cref="Control"/> assigned to the <see cref="DockControlPane.Control"/> 
		''' property will only be visible when the mouse is over the <see cref="DockableWindow"/>'s tab button.
		''' </remarks>
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_DockableControlPane_P_Pinned")> _
        <DefaultValue(True)> _
        Public Property Pinned() As Boolean
            Get
                If Not Me.Manager Is Nothing Then
                    Dim dockArea As DockAreaPane = Me.DockAreaPane
                End If

                Return Me._pinned
            End Get

            Set(ByVal value As Boolean)
                If Me._pinned = value Then
                    Return
                End If

                ' An unbound pane records the flag without raising a change notification. With a
                ' manager, Pin or Unpin store the flag and notify.
                If Me.Manager Is Nothing Then
                    ' For unbound controlpanes just set the internal flag
                    Me._pinned = value
                    Return
				End If

                If value Then
                    Me.Pin()
                Else
                    Me.Unpin()
                End If

            End Set
        End Property


        ''' <summary>
        ''' Returns or sets a value indicating if the owning <see cref="DockableWindow"/> instance
        ''' is to be displayed as a MdiChild.
        ''' </summary>
        ''' <remarks>
        ''' <p class="note">
        ''' <b>Note:</b> In order for a <b>DockableControlPane</b> instance to be able to display as 
        ''' a MdiChild, both the UltraDockManger and <see cref="DockControlPane.Control"/> instances 
        ''' must both have an ancestor that is a Form whose <see cref="System.Windows.Forms.Form.IsMdiContainer"/> 
        ''' property is true.
        ''' </p>
        ''' </remarks>
        <LocalizedDescription("LD_DockableControlPane_P_IsMdiChild")> _
        <LocalizedCategory("LC_Appearance")> _
        <DefaultValue(IsMdiChildDefault)> _
        Public Property IsMdiChild() As Boolean
            Get
                ' When the manager cannot create MDI child forms, the pane reports False even if
                ' _isMdiChild is set. Unbound panes report the stored flag.
                If Not Me.Manager Is Nothing Then
                    If Not Me.Manager.CanCreateMdiChildForms Then
                        Return False
                    End If
                End If

                Return Me._isMdiChild
            End Get

            Set(ByVal value As Boolean)
                ' The comparison uses the effective value, which is False whenever the manager
                ' cannot create MDI child forms.
                If value = Me.IsMdiChild Then
                    Return
                End If

                If Me.Manager Is Nothing Then
                    ' For unbound controlpanes just set the internal flag
                    Me._isMdiChild = value
                Else
                    If Me.Manager.CanCreateMdiChildForms = False Then
                        Throw New NotSupportedException("The owning 'UltraDockManager' must be associated with a Form whose 'IsMdiContainer' is set to true")
                    End If

                    ' The stored flag is whatever the manager reports after toggling, which may
                    ' differ from the requested value.
                    Me._isMdiChild = Me.Manager.ToggleMdiChildState(Me, value)
                End If

                Me.NotifyPropChange(PropertyIds.IsMdiChild)
            End Set
        End Property

        ''' <summary>
        ''' Returns/sets the Icon instance to be used in a mdi environment should the pane be displayed as a mdi child.
        ''' </summary>
        ''' <remarks>
        ''' <p class="note">If this is null, the system will attempt to use the user defined icon assigned to the <see cref="DockControlPane.Control"/>'s ancestor form associated with this instance.</p>
        ''' <p class="note">
        ''' <b>Note:</b> In order for a <b>DockableControlPane</b> instance to be able to display as 
        ''' a MdiChild, both the UltraDockManger and <see cref="DockControlPane.Control"/> instances 
        ''' must both have an ancestor that is a Form whose <see cref="System.Windows.Forms.Form.IsMdiContainer"/> 
        ''' property is true.
        ''' </p>
        ''' </remarks>
        <DefaultValue(CStr(Nothing))> _
        <LocalizedDescription("LD_DockableControlPane_P_MdiChildIcon")> _
        <LocalizedCategory("LC_Appearance")> _
        Public Property MdiChildIcon() As Icon
            Get
                Return Me._mdiChildIcon
            End Get

            Set(ByVal value As Icon)
                If Me._mdiChildIcon Is value Then
                    Return
                End If

                Me._mdiChildIcon = value
                Me.NotifyPropChange(PropertyIds.MdiChildIcon)
            End Set
        End Property

        ''' <summary>
		''' Returns the <see cref="DockableWindow"/> instance hosting the <see cref="DockControlPane.Control"/> assigned to this panes Control property.
		''' </summary>
		Friend Property Container() As DockableWindow
			Get
				Return Me._container
			End Get

			Set(ByVal value As DockableWindow)
				If Me._container Is value Then
					Return
				End If

				' The old container gives up the control and its ControlPane reference before the
				' new one is hooked. HookContainedControl then reparents the control into the new
				' container.
				Me.UnhookContainer()

				Me._container = value

				Me.HookContainer()
                Me.HookContainedControl()
			End Set
		End Property

		Friend ReadOnly Property ControlName() As String
			Get
				' A live control's current name wins over the stored one, so renaming the control
				' after assignment is reflected when the pane is serialized.
				If Not Me.Control Is Nothing Then
					Return Me.Control.Name
				End If

				Return Me._controlName
			End Get
		End Property

		''' <summary>
		''' Returns the control derived from <b>DockControlBase</b> containing the current instance.
		''' </summary>
		''' <value>A <see cref="DockableWindow"/> instance.</value>
		Protected Friend Overrides ReadOnly Property ContainingControl() As DockControlBase
			Get
				Return Me.Container
			End Get
		End Property

		''' <summary>
		''' Returns the index of the DockableControlPane prior to it being serialized.
		''' </summary>
		Friend ReadOnly Property SerializedControlPaneIndex() As Integer
			Get
				Return Me.serializedCtrlPaneIndex
			End Get
		End Property
		
		#End Region ' Base Overrides

		#Region "Private Properties"

        Private ReadOnly Property ContainerEnterHandler() As EventHandler
            Get
                ' Each delegate is created once and cached, so RemoveHandler receives the same
                ' instance that AddHandler registered.
                If Me._containerEnterHandler Is Nothing Then
                    Me._containerEnterHandler = New EventHandler(AddressOf Me.OnContainerEnter)
                End If

                Return Me._containerEnterHandler
            End Get
        End Property

		Private ReadOnly Property ContainerLeaveHandler() As EventHandler
            Get
                If Me._containerLeaveHandler Is Nothing Then
                    Me._containerLeaveHandler = New EventHandler(AddressOf Me.OnContainerLeave)
                End If

                Return Me._containerLeaveHandler
            End Get
        End Property

		Private ReadOnly Property ControlFocusChangeHandler() As EventHandler
            Get
                If Me._controlFocusChangeHandler Is Nothing Then
                    Me._controlFocusChangeHandler = New EventHandler(AddressOf Me.OnControlFocusChanged)
                End If

                Return Me._controlFocusChangeHandler
            End Get
        End Property

		#End Region ' Private Properties

		#Region "Base Overrides"

		''' <summary>
		''' Activates the target pane and causes the owning <see cref="DockAreaPane.TabGroupPane"/> to be the active <b>Tab</b>.
		''' </summary>
		''' <returns>A <b>Boolean</b> indicating whether the instance was activated successfully.</returns>
		Public Overrides Function Activate() As Boolean
			If Me.Manager Is Nothing Then
				Return False
			End If
			Return Me.Manager.ActivatePane(Me, True)
		End Function

		''' <summary>
		''' Expands the target pane from within the flyout area of the owner <see cref="UltraDockManager"/> associated with this instance.
		''' </summary>
		''' <remarks>This is the same as invoking <see cref="Flyout(Boolean)"/>.</remarks>
		Public Sub Flyout()
			Me.Flyout(True, True)
		End Sub

		''' <summary>
		''' Expands the target pane from within the flyout area of the owner <see cref="UltraDockManager"/> associated with this instance.
		''' </summary>
		''' <param name="slide">A <b>Boolean</b> value indicating whether the owner <see cref="UltraDockManager"/> should animate the how the flyout pane is shown.</param>
		Public Sub Flyout(ByVal slide As Boolean)
			Me.Flyout(slide, True)
		End Sub


		''' <summary>
		''' Expands the target pane from within the flyout area of the owner <see cref="UltraDockManager"/> associated with this instance.
		''' </summary>
		''' <param name="slide">A <b>Boolean</b> value indicating whether the owner <see cref="UltraDockManager"/> should animate the how the flyout pane is shown.</param>
		''' <param name="activate">A <b>Boolean</b> value indicating whether the <see cref="DockableWindow"/> should be activated immediately after being flown out.</param>
		Public Overridable Sub Flyout(ByVal slide As Boolean, ByVal activate As Boolean)
			' PinnedDefault is True, so only unpinned panes can fly out, and a pane without a
			' manager cannot fly out either.
			If Me.Pinned = DockableControlPane.PinnedDefault Then
				Throw New NotSupportedException(SR.GetString("LE_V2_Exception_1"))
			End If

			If Me.Manager Is Nothing Then
				Throw New NotSupportedException(SR.GetString("LE_V2_Exception_2"))
			End If

			Me.Manager.ShowFlyoutPane(Me, activate, slide)
		End Sub

		''' <summary>
		''' Loads the objects serializable data into the <see cref="SerializationInfo"/>.
		''' </summary>
		''' <param name="info"> The Information to Serialize.</param>
		''' <param name="context"> The <see cref="StreamingContext"/> use as the target for this serialization.</param>
        Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)

            ' Only non-default values are written. The deserialization constructor keeps field
            ' defaults for missing entries, so the names used here and there must stay in step.
            If Not Me.ControlName Is Nothing Then
                Utils.SerializeProperty(info, "ControlName", Me.ControlName)
            End If

            If Me.ShouldSerializeFlyoutSize Then
                Utils.SerializeProperty(info, "FlyoutSize", Me._flyoutSize)
            End If

            If Me.ShouldSerializeOriginalControlBounds Then
                Utils.SerializeProperty(info, "OriginalControlBounds", Me._originalControlBounds)
            End If

            ' Pinned is written only when False and IsMdiChild only when True, which matches their
            ' defaults.
            If Not Me._pinned Then
                Utils.SerializeProperty(info, "Pinned", Me._pinned)
            End If

            If Me._isMdiChild Then
                Utils.SerializeProperty(info, "IsMdiChild", Me._isMdiChild)
            End If

            If Not Me._mdiChildIcon Is Nothing Then
                Utils.SerializeProperty(info, "MdiChildIcon", Me._mdiChildIcon)
            End If

            If Me.Manager IsNot Nothing Then
                ' This is the pane's position in the manager's ControlPanes.
                ' SortSerializedControlPanes uses it to restore the order when panes are merged.
                Utils.SerializeProperty(info, "ControlPaneIndex", Me.Manager.ControlPanes.IndexOf(Me))
            End If
        End Sub

		''' <summary>
		''' Resets the instance to its default state.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Overrides Sub Reset()
			MyBase.Reset()

			' The control is released first, so it returns to its earlier parent before the other
			' properties are reset.
			Me.Control = Nothing
			Me.Pinned = DockableControlPane.PinnedDefault
			Me.FlyoutSize = DockableControlPane.FlyoutSizeDefault
            Me.IsMdiChild = False
            Me.MdiChildIcon = Nothing
		End Sub

		''' <summary>
		''' Pins the target pane so that it fully resides in the docking area of the owner <see cref="UltraDockManager"/>.
		''' </summary>
		Public Overrides Sub Pin()
			' This is read before any pinning work, so the pane is reactivated afterwards only if
			' it was active beforehand.
			Dim wasActive As Boolean = Me.IsActive

			MyBase.Pin()

            If Not Me.Manager Is Nothing Then
                Me.Manager.PinPane(Me)
            End If

			' The flag is stored only after the manager's PinPane has run, so during that call
			' Pinned still holds its previous value.
			Me._pinned = True


			If Not Me.Parent Is Nothing Then
				' The tab is re-added only when it is missing, so pinning twice does not create a
				' duplicate tab.
				If Not Me.Parent.TabInfo.Tabs.Contains(Me.Tab) Then
					Me.Parent.TabInfo.Tabs.Add(Me.Tab)
				End If
			End If

			' A closed pane stays hidden after being pinned.
			If Me.Closed = False Then
				Me.Show()
			End If

			If wasActive Then
				Me.Activate()
			End If

			Me.NotifyPropChange(PropertyIds.Pinned)

		End Sub
		
		''' <summary>
		''' Unpins the target pane so that it is no longer anchored to the owner <see cref="UltraDockManager"/>.
		''' </summary>
		Public Overrides Sub Unpin()
			MyBase.Unpin()

            ' A pane whose IsMdiChild is true cannot be unpinned. The throw comes before
            ' UnpinPane, so the manager is not asked to unpin it and _pinned keeps its value.
            If Me.IsMdiChild Then Throw New NotSupportedException("A pane whose 'IsMdiChild' is true cannot be unpinned.")

            If Not Me.Manager Is Nothing Then
                Me.Manager.UnpinPane(Me)
            End If

            Me._pinned = False

            Me.NotifyPropChange(PropertyIds.Pinned)
        End Sub

		''' <summary>
		''' Returns a <b>String</b> representation of this instance.
		''' </summary>
		''' <returns>A <b>String</b> representation.</returns>
		Public Overrides Function ToString() As String
			Dim unpinned As Boolean		  = Not Me.Pinned
			Dim hasKey As Boolean		  = Me.Key IsNot Nothing AndAlso Me.Key.Length > 0
			Dim hasControl As Boolean	  = Me.Control IsNot Nothing
			Dim unpnnedDesc As String	  = String.Empty

			If unpinned Then
				unpnnedDesc = SR.GetString("DockableControlPaneUnpinnedState")
			End If

			If hasControl AndAlso unpinned AndAlso hasKey Then
				' With control name ctl, key k and the unpinned state, the result is
				' "DockableControlPane (ctl) - k [unpinned text]". Each missing part drops its
				' piece of the format.
				Return String.Format("DockableControlPane ({0}) - {1} [{2}]", Me.Control.Name, Me.Key, unpnnedDesc)
			ElseIf hasControl AndAlso hasKey Then
				Return String.Format("DockableControlPane ({0}) - {1}", Me.Control.Name, Me.Key)
			ElseIf hasControl AndAlso unpinned Then
				Return String.Format("DockableControlPane ({0}) [{1}]", Me.Control.Name, unpnnedDesc)
			ElseIf hasKey AndAlso unpinned Then
				Return String.Format("DockableControlPane - {0} [{1}]", Me.Key, unpnnedDesc)
			ElseIf hasControl Then
				Return String.Format("DockableControlPane ({0})", Me.Control.Name)
			End If

			If unpinned Then
				Return String.Format("DockableControlPane [{0}]", unpnnedDesc)
			End If
			
			Return "DockableControlPane"
		End Function


        Protected Friend Overrides Sub InitControl(ByVal manager As UltraDockManager)
            ' Re-initialising with the same manager does nothing, which also keeps the contained
            ' control from being hooked a second time.
            If manager Is Me.Manager Then
                Return
            End If

            If manager Is Nothing Then
                Me.UnhookContainedControl()
            End If

            MyBase.InitControl(manager)

            ' A pane docked in a dock area is forced back to pinned and out of the MDI state when
            ' it joins a new manager.
            If (Not Me.DockAreaPane Is Nothing) AndAlso Me.DockedState = Infragistics.Win.UltraWinDock.DockedState.Docked Then
                Me.Pinned = True
                Me._isMdiChild = False
            End If

            ' IDataErrorInfo support
            ' Hook the control reference...
            '
            If Not Me.Manager Is Nothing Then
                Me.HookContainedControl()
            Else
                Me.UnhookContainedControl()
            End If

			' IsActive is True only when a manager exists, so Me.Manager is not Nothing here.
			If Me.IsActive Then
                Me.Manager.NotifyPossibleActivePaneChange()
            End If
        End Sub

		Protected Friend Overrides Function CanParent(ByVal pane As DockablePaneBase) As Boolean
			Return False
		End Function

		Protected Friend Overrides Sub DirtyUIElement()
			MyBase.DirtyUIElement()

			Dim container As IUltraControlElement = Me.Container

			If Not container Is Nothing AndAlso Not container.MainUIElement Is Nothing Then
				container.MainUIElement.DirtyChildElements(True)
			End If
		End Sub

		Protected Friend Overrides Sub InvalidateUIElement()
			MyBase.InvalidateUIElement()

			Dim container As IUltraControlElement = Me.Container

			If Not container Is Nothing AndAlso Not container.MainUIElement Is Nothing Then
				container.MainUIElement.Invalidate()
			End If
		End Sub

		Protected Friend Overrides Sub HideControls()
			' Pinned panes are moved far off-screen, to Left = -10000, rather than being hidden.
			' Containers of unpinned panes are left where they are.
			If Not Me.Container Is Nothing AndAlso Me.Pinned Then
				Me.Container.Left = -10000
			End If
		End Sub

		Protected Friend Overrides Function CreateNewPane() As DockablePaneBase
			Return New DockableControlPane()
		End Function

		''' <summary>
		''' Initializes the current <see cref="DockablePaneBase"/> across multiple <see cref="PropertyCategories"/>
		''' </summary>
		''' <param name="source">The <see cref="DockablePaneBase"/> instance to be used as the data source.</param>
		''' <param name="categories">A <see cref="PropertyCategories"/> enumerated mask.</param>
		Protected Friend Overrides Sub InitializeFrom(ByVal source As DockablePaneBase, ByVal categories As PropertyCategories)
			' Nothing for an enum equals zero, so an empty category mask copies nothing, not even
			' the base properties.
			If categories = Nothing Then
				Return
			End If

			MyBase.InitializeFrom(source, categories)

			Dim pane As DockableControlPane = TryCast(source, DockableControlPane)

			If pane Is Nothing Then
				Return
			End If

			' Only the General category copies pane-specific state. The control itself is not
			' copied, only its name, which the Control getter resolves later. _pinned is written
			' directly so that Pin and Unpin do not run.
			If (categories And PropertyCategories.General) <> 0 Then
				Me._controlName = pane.ControlName
				Me._flyoutSize = pane.FlyoutSize
				Me._originalControlBounds = pane._originalControlBounds
				Me._pinned = pane.Pinned
			End If
		End Sub

		#End Region ' Base Overrides

		#Region "Internal Methods"

		Friend Sub InitializePinnedState(ByVal pinnedState As Boolean)
			Me._pinned = pinnedState
		End Sub
		
		Friend Sub InternalSetFlyoutSize(ByVal newFlyoutSize As Size)
			Me._flyoutSize = newFlyoutSize
		End Sub

		Private Sub OnControlFocusChanged(ByVal sender As Object, ByVal e As EventArgs)
			If Not Me.Manager Is Nothing Then
				Me.Manager.NotifyPossibleActivePaneChange()
			End If
		End Sub

		Private Sub OnContainerEnter(ByVal sender As Object, ByVal e As EventArgs)
			Me._enteredContainer = True
			
			If Not Me.Manager Is Nothing Then
				Me.Manager.NotifyPossibleActivePaneChange()
			End If
		End Sub

		Private Sub OnContainerLeave(ByVal sender As Object, ByVal e As EventArgs)
			Me._enteredContainer = False

			If Not Me.Manager Is Nothing Then
				Me.Manager.NotifyPossibleActivePaneChange()
			End If
		End Sub

		Private Sub HookContainer()
			If Me._container Is Nothing Then
				Return
			End If

			' The Enter/Leave events are only hooked outside of design mode.
			'
            If Me.Manager Is Nothing OrElse Not Me.Manager.IsDesignMode Then
                AddHandler Me._container.Enter, Me.ContainerEnterHandler
                AddHandler Me._container.Leave, Me.ContainerLeaveHandler
            End If

            ' Initialize the container's reference back to this pane
            Me._container.ControlPane = Me
        End Sub

        Private Sub UnhookContainer()
            If Me._container Is Nothing Then
                Return
            End If

            ' This is the same design-mode test HookContainer uses, so both calls must see the
            ' same IsDesignMode.
            If Me.Manager Is Nothing OrElse Not Me.Manager.IsDesignMode Then
                RemoveHandler Me._container.Enter, Me.ContainerEnterHandler
                RemoveHandler Me._container.Leave, Me.ContainerLeaveHandler
            End If

            ' The control is moved out before the container's back-reference to this pane is
            ' cleared.
            Me.UnhookContainedControl()


            ' Also set the container's reference to the pane to nothing
            If Not Me._container Is Nothing Then
                Me._container.ControlPane = Nothing
            End If
        End Sub

        Protected Overrides Sub PropertyChanged(ByVal propId As PropertyIds)
            Select Case propId
                Case PropertyIds.Closed
					Dim container As Control = Me.Container

                    ' When mdi children are closed leave their
                    ' visible state alone.
                    If Not container Is Nothing AndAlso Not Me.IsMdiChild Then
                        container.Visible = Me.IsVisible
                    End If

                    ' Closing always re-pins the pane. That change comes back here with Pinned
                    ' True, so it does not reopen the pane.
                    Me.Pinned = True

                ' A pane is never left both unpinned and closed: unpinning a closed pane reopens
                ' it.
                Case PropertyIds.Pinned
                    ' When a mdi child window is closed the pane is
                    ' temporarily converted to an unpinned dockable
                    ' pane for internal purposes but we must not
                    ' mark it as closed
                    If Not Me.Pinned AndAlso Me.Closed Then
                        Me.Closed = False
                    End If
            End Select

            MyBase.PropertyChanged(propId)
        End Sub

        Private Sub HookContainedControl()
            If (Me.Control Is Nothing) OrElse (Me.Manager Is Nothing) OrElse (Me.Container Is Nothing) Then
                Return
            End If

            ' The parent is recorded only when it is not a dock control. Moving an already hosted
            ' control between dock windows therefore keeps the first non-dock parent for
            ' UnhookContainedControl to restore.
            If Not (TypeOf Me.Manager.GetParent(Me.Control) Is DockControlBase) Then
                Me.previousContainer = Me.Manager.GetParent(Me.Control)
            End If

            Me.Manager.ReparentControl(Me.Control, Me.Container)

            If Me.IsActive Then
                Me.Manager.NotifyPossibleActivePaneChange()
            End If

            ' In DesignMode, we want to always leave the control
            ' in a correctly functioning state.
            '
            If Me.Manager.IsDesignMode = False Then
                ' These handlers are added only outside design mode, and UnhookContainedControl
                ' removes them under the same test. IsDesignMode must not change between the two
                ' calls, or the handlers stay attached.
                AddHandler Me.Control.GotFocus, Me.ControlFocusChangeHandler
                AddHandler Me.Control.LostFocus, Me.ControlFocusChangeHandler

                AddHandler Me.Control.Disposed, AddressOf Me.OnControlDisposed
            End If
        End Sub

        Private Sub UnhookContainedControl()
            If Not (Me.Control Is Nothing) AndAlso Not (Me.Manager Is Nothing) Then
                If Me.Manager.IsDesignMode = False Then
                    RemoveHandler Me.Control.GotFocus, Me.ControlFocusChangeHandler
                    RemoveHandler Me.Control.LostFocus, Me.ControlFocusChangeHandler

                    RemoveHandler Me.Control.Disposed, AddressOf Me.OnControlDisposed
                End If

                ' A control that is disposed or being disposed is neither reparented nor resized.
                If Not Me.Control.IsDisposed AndAlso Not Me.Control.Disposing Then
                    ' Since we change the control's container when we connect 
                    ' the pane to the host, we should restore the control's original 
                    ' container to the previous container. Otherwise we can preclude 
                    ' access to the control since our hosts do not expose a parent 
                    ' which is part of its public interface.
                    '
                    If Me.previousContainer IsNot Nothing Then
                        ' When no earlier non-dock parent was recorded, the control goes to the
                        ' manager's HostControl instead.
                        Me.Manager.ReparentControl(Me.Control, Me.previousContainer)
                    Else
                        Me.Manager.ReparentControl(Me.Control, Me.Manager.HostControl)
                    End If

                    ' Rectangle.Empty means no bounds were captured, for example when the pane was
                    ' built without a control. In that case the control keeps its current bounds.
                    If Not Me._originalControlBounds.IsEmpty Then
                        Me.Control.Bounds = Me._originalControlBounds
                    End If
                End If
            End If
        End Sub

        Private Sub OnControlDisposed(ByVal sender As Object, ByVal e As EventArgs)
            ' Prevent recursion.
            '
            If Me.Manager IsNot Nothing AndAlso Not Me.Manager.IsDisposing Then
                Me.Manager.ControlPanes.Remove(Me)
            End If
        End Sub

		Friend ReadOnly Property EnteredContainer() As Boolean
			Get
				Return Me._enteredContainer
			End Get
		End Property

		Friend ReadOnly Property ContainsFocus() As Boolean
			Get
				Return Not Me._container Is Nothing AndAlso Me._container.ContainsFocus
			End Get
		End Property

        #End Region ' Internal Methods

		#Region "ISerializable implementation"

        ''' <summary>
        ''' The explicit ISerializable entry forwards to the overridable GetObjectData, so overrides
        ''' in derived classes are used.
        ''' </summary>
        Private Sub ISerializable_GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements ISerializable.GetObjectData
            Me.GetObjectData(info, context)
        End Sub

        #End Region ' ISerializable implementation

    End Class


#End Region ' DockableControlPane

#Region "DockableControlPanesCollection"

	''' <summary>
	''' A collection of <see cref="DockableControlPane"/> instances.
	''' </summary>
	<Serializable(), _
	Editor(GetType(DockablePanesCollectionEditor), GetType(UITypeEditor)), _
	TypeConverter(GetType(PanesCollectionConverter))> _
	Partial Public Class DockableControlPanesCollection
		Inherits KeyedSubObjectsCollectionBase
		Implements ISerializable, IEnumerable, IDeserializationCallback


		#Region "Member Variables"

		''' <summary>
		''' The manager is not serialized; it is set again through InitControl.
		''' </summary>
		<NonSerialized()> _
		Private _manager As UltraDockManager			  = Nothing
		''' <summary>
		''' Capacity starts at 5. Deserialization raises it to the saved Count when larger and never
		''' lowers it: a Count of 12 gives 12, a Count of 3 gives 5.
		''' </summary>
		Private _initialCapacity As Integer			  = 5

		#End Region ' Member Variables

		#Region "Constructor"

		''' <summary>
		''' Initializes a new <see cref="DockableControlPanesCollection"/> instance.
		''' </summary>
		Friend Sub New()
		End Sub

		#End Region ' Constructor

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New()

            For Each entry As SerializationEntry In info
                ' Panes are recognised by value type, not by entry name, so gaps in the numbered
                ' names written by GetObjectData do not matter.
                If TypeOf entry.Value Is DockableControlPane Then
                    Dim pane As DockableControlPane = DirectCast(Utils.DeserializeProperty(entry, _
                        GetType(DockableControlPane), Nothing), DockableControlPane)

                    If pane IsNot Nothing Then
                        ' Property-change handlers for these panes are attached in
                        ' OnDeserialization, not here.
                        Me.InternalAdd(pane)
                    End If
                Else
                    Select Case entry.Name
                        Case "Count"
                            Me._initialCapacity = Math.Max(Me._initialCapacity, CInt(Utils.DeserializeProperty(entry, _
                                GetType(Integer), Me._initialCapacity)))
                        Case TagSerializationName
                            Me.DeserializeTag(entry)
                    End Select
                End If
            Next
        End Sub


		#Region "Base Class Overrides"

		Public Overrides ReadOnly Property IsReadOnly() As Boolean
			Get
				Return False
			End Get
		End Property

		#End Region ' Base Class Overrides

		#Region "Public Properties"

		''' <summary>
		''' Returns the <see cref="DockableControlPane"/> at the specified location within the collection.
		''' </summary>
		Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As DockableControlPane
			Get
				Return TryCast(Me.GetItem(index), DockableControlPane)
			End Get
		End Property

		''' <summary>
		''' Returns the <see cref="DockableControlPane"/> having the specified key in the collection.
		''' </summary>
		Default Public Overloads ReadOnly Property Item(ByVal key As String) As DockableControlPane
			Get
				Return TryCast(Me.GetItem(key), DockableControlPane)
			End Get
		End Property

		''' <summary>
		''' Returns the <see cref="DockableControlPane"/> having the specified Control in the collection.
		''' </summary>
		Default Public Overloads ReadOnly Property Item(ByVal control As Control) As DockableControlPane
			Get
                ' Use an explicit type to avoid boxing.
                '
				For Each pane As DockableControlPane In Me
					' This is a linear search by reference: the first match wins and Nothing is
					' returned when none matches. Each pane's Control getter may resolve its
					' control by name during the scan.
					If pane.Control Is control Then
						Return pane
					End If
				Next

				Return Nothing
			End Get
        End Property

#End Region 'Public Properties

        #Region "Internal Properties"

        Friend ReadOnly Property Manager() As UltraDockManager
            Get
                Return Me._manager
            End Get
        End Property

        Protected Overrides ReadOnly Property InitialCapacity() As Integer
            Get
                Return Me._initialCapacity
            End Get
        End Property

#End Region ' Internal Properties

#Region "Public Methods"

        ''' <summary>
        ''' Returns true if a <see cref="DockControlPane"/> with the specified <see cref="Control"/> is found in this collection.
        ''' </summary>
        ''' <param name="control">The <b>Control</b> instance to be found (if it exists).</param>
        Public Overloads Function Contains(ByVal control As Control) As Boolean
            ' Use an explicit type to avoid boxing.
            '
            For Each pane As DockableControlPane In Me
                If pane.Control Is control Then
                    Return True
                End If
            Next

            Return False
        End Function

		''' <summary>
		''' Adds a group of unique <see cref="DockableControlPane"/> instances to the end of the collection.
		''' </summary>
		''' <param name="panes">An array of <see cref="DockableControlPane"/> instances to add to the collection.</param>
		Public Sub AddRange(ByVal panes As DockableControlPane())
			For Each pane As DockableControlPane In panes
                InternalInsertPane(pane, Me.Count)
			Next

			' A single notification covers the whole batch. Panes already present are skipped
			' without error, but a Nothing element throws.
			Me.NotifyPropChange(PropertyIds.ControlPaneAdded)
		End Sub

        ''' <summary>
        ''' Adds a unique <see cref="DockableControlPane"/> to the end of the collection.
        ''' </summary>
        ''' <param name="pane">The <see cref="DockableControlPane"/> instance to add to the collection.</param>
        Public Overloads Function Add(ByVal pane As DockableControlPane) As Integer
            Dim newIndex As Integer = InternalInsertPane(pane, Me.Count)
            ' This is raised even when the pane was already present and nothing was inserted.
            Me.NotifyPropChange(PropertyIds.ControlPaneAdded)

            Return newIndex
        End Function

        ''' <summary>
        ''' Creates and  <see cref="DockableControlPane"/> and adds it to the end of the collection.
        ''' </summary>
        Public Overloads Function Add() As DockableControlPane
            Return Me.Add(Nothing, Nothing)
        End Function

        ''' <summary>
        ''' Adds the <see cref="DockableControlPane"/> back to the collection
        ''' </summary>
        ''' <param name="key">The key to be used to uniquely identify this instance.</param>
        Public Overloads Function Add(ByVal key As String) As DockableControlPane
            Return Me.Add(key, Nothing)
        End Function

        ''' <summary>
        ''' Instantiates a new <see cref="DockableControlPane"/> instance and adds the instance to the collection.
        ''' </summary>
        Public Overloads Function Add(ByVal control As Control) As DockableControlPane
            Return Me.Add(Nothing, control)
        End Function

        ''' <summary>
        ''' Instantiates a new <see cref="DockableControlPane"/> instance and adds the instance to the collection.
        ''' </summary>
        ''' <param name="key">The key to be used to uniquely identify the instances to the collection.</param>
        ''' <param name="control">A <see cref="Control"/> to be associated with the new instance.</param>
        Public Overloads Function Add(ByVal key As String, ByVal control As Control) As DockableControlPane
            Return Me.Add(key, String.Empty, control)
        End Function

        ''' <summary>
        ''' Instantiates a new <see cref="DockableControlPane"/> instance and adds the instance to the collection.
        ''' </summary>
        ''' <param name="key">The key to be used to uniquely identify the instances to the collection.</param>
        ''' <param name="text">The text to be used by the instance.</param>
        ''' <param name="control">A <see cref="Control"/> to be associated with the new instance.</param>
        Public Overloads Function Add(ByVal key As String, ByVal text As String, ByVal control As Control) As DockableControlPane
            Dim pane As DockableControlPane = New DockableControlPane(key, text, control)

            Me.Add(pane)

            Return pane
        End Function

		''' <summary>
		''' Removes the <b>Infragistics.Win.UltraWinDock.DockControlPane</b>  instances and resets the <see cref="DockControlPane.Control"/> property to null (if currently set).
		''' </summary>
		Public Shadows Sub Clear()
			Me.OnBeforeClear(EventArgs.Empty)

			' Each pane is detached and reported to the manager, if any, before the list is
			' emptied, while the panes can still be enumerated.
			For Each pane As DockableControlPane In Me
				RemoveHandler pane.SubObjectPropChanged, Me.SubObjectPropChangeHandler

				If Not Me._manager Is Nothing Then
					Me._manager.ControlPaneRemoved(pane)
				End If
			Next

			Me.InternalClear()

			Me.NotifyPropChange(PropertyIds.ControlPaneClear)
			Me.OnAfterClear(EventArgs.Empty)
		End Sub

		''' <summary>
		''' Inserts a <see cref="DockControlPane"/> instance into the collection at the designated index.
		''' </summary>
		''' <param name="pane">The instance to be inserted.</param>
		''' <param name="index">The index location for the inserted instance.</param>
		Public Sub Insert(ByVal pane As DockableControlPane, ByVal index As Integer)
            InternalInsertPane(pane, index)

			Me.NotifyPropChange(PropertyIds.ControlPaneInsert)
		End Sub

		''' <summary>
		''' Removes the <see cref="DockControlPane"/> instance from the collection.
		''' </summary>
		''' <param name="pane">The instance to be removed.</param>
		Public Overloads Sub Remove(ByVal pane As DockableControlPane)
			' The handler is removed and the manager told before the pane leaves the list.
			RemoveHandler pane.SubObjectPropChanged, Me.SubObjectPropChangeHandler

			If Not (Me._manager Is Nothing) Then
				Me._manager.ControlPaneRemoved(pane)
			End If

			Me.InternalRemove(pane)
			Me.NotifyPropChange(PropertyIds.ControlPaneRemoved)
		End Sub

		''' <summary>
		''' Removes the first <see cref="DockControlPane"/> in the collection having the designated <see cref="DockControlPane.Control"/> reference.
		''' </summary>
		''' <param name="control">The <b>Control</b> instance to remove (if found).</param>
		Public Overloads Sub Remove(ByVal control As Control)
            Dim dockableControlPane As DockableControlPane = Nothing

            ' Use an explicit type to avoid boxing.
            '
            For Each pane As DockableControlPane In Me
                    ' Only the first pane hosting the control is removed, and nothing happens if
                    ' no pane hosts it.
                    If pane.Control Is control Then
                        dockableControlPane = pane
                        Exit For
                    End If
            Next

            If Not dockableControlPane Is Nothing Then
                Me.Remove(dockableControlPane)
            End If
        End Sub

		''' <summary>
		''' Removes the <see cref="DockControlPane"/> referenced by the specified key from the collection.
		''' </summary>
		''' <param name="key">The key of the <see cref="DockControlPane"/> instance to remove (if found).</param>
		Public Overloads Sub Remove(ByVal key As String)
			Me.Remove(Me(key))
		End Sub

		''' <summary>
		''' Removes the <see cref="DockControlPane"/> instance at the designated location within the collection.
		''' </summary>
		Public Sub RemoveAt(ByVal index As Integer)
			Me.Remove(Me(index))
		End Sub

		Public Shadows Function GetEnumerator() As DockableControlPaneEnumerator
			Return New DockableControlPaneEnumerator(Me)
		End Function

		Private Function System_Collections_IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
			' In design mode, non-generic enumeration uses
			' SerializableDockableControlPaneEnumerator. The typed GetEnumerator always returns
			' DockableControlPaneEnumerator.
			If Not Me._manager Is Nothing AndAlso Me._manager.IsDesignMode Then
				Return New SerializableDockableControlPaneEnumerator(Me)
			End If

			Return Me.GetEnumerator()
		End Function

		#End Region ' Public Methods

		#Region "Internal Methods"

		Friend Sub InitControl(ByVal manager As UltraDockManager)
			' Re-initialising with the same manager does nothing, so panes are not initialised
			' twice.
			If manager Is Me._manager Then
				Return
			End If

			Me._manager = manager


            For Each pane As DockableControlPane In Me
                pane.InitControl(manager)
            Next


		End Sub

		''' <summary>
		''' Sorts the contained collection based on the serialized control pane index.
		''' </summary>
		Friend Sub SortSerializedControlPanes()
			' This restores the order recorded in ControlPaneIndex. Panes saved without one carry
			' -1 and sort first.
			Me.List.Sort(New SerializedControlPaneComparer())
		End Sub

        Protected Overrides Function CreateArray() As Object()
            ' VB array bounds are inclusive: Count 4 gives indexes 0 to 3, and an empty collection
            ' gives a zero-length array.
            Return New DockableControlPane(Me.Count - 1) {}
        End Function

        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
            ' Check to see if the sub object is 
            ' for us to handle
            If TypeOf propChange.Source Is DockableControlPane Then
                ' Pane changes are re-raised as PropertyIds.DockableControlPane, carrying the
                ' original change, before the base handling runs.
                Me.NotifyPropChange(PropertyIds.DockableControlPane, propChange)
            End If

            ' Call the base class now
            '
            MyBase.OnSubObjectPropChanged(propChange)
        End Sub

        Private Function InternalInsertPane(ByVal pane As DockableControlPane, ByVal index As Integer) As Integer
            If pane Is Nothing Then
                Throw New System.ArgumentNullException(SR.GetString("LE_V2_Exception_4"))
            End If

            ' A pane already in the collection is not moved or re-added. Its current index is
            ' returned and no second handler is attached.
            If MyBase.Contains(pane) Then
                Return Me.IndexOf(pane)
            End If

            ' Panes owned by a different manager are rejected. Panes with no manager are accepted,
            ' as is any pane while this collection has no manager.
            If Not pane.Manager Is Nothing AndAlso Not Me._manager Is Nothing AndAlso Not pane.Manager Is Me._manager Then
                Throw New NotSupportedException(SR.GetString("LE_V2_Exception_5"))
            End If

            ' Out-of-range indexes are clamped: with Count 3, index 7 becomes 3 and -2 becomes 0.
            ' The clamped index is returned.
            If index > Me.Count Then
                index = Me.Count
            ElseIf index < 0 Then
                index = 0
            End If

            MyBase.InternalInsert(index, pane)

            AddHandler pane.SubObjectPropChanged, Me.SubObjectPropChangeHandler

            If Not Me._manager Is Nothing Then
                ' The pane is brought under this collection's manager. This step is skipped while
                ' the collection has none.
                pane.InitControl(Me._manager)
            End If
            Return index
        End Function

		#End Region ' Internal Methods

		#Region "Events"

		#Region "ClearEvent"

        Friend Event BeforeClear As EventHandler
        Friend Event AfterClear As EventHandler

        Friend Sub OnBeforeClear(ByVal e As EventArgs)
			RaiseEvent BeforeClear(Me, e)
		End Sub

		Friend Sub OnAfterClear(ByVal e As EventArgs)
			RaiseEvent AfterClear(Me, e)
		End Sub

		#End Region ' ClearEvent

		#End Region ' Events

        #Region "ISerializable implementation"

        Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            ' Count is the full collection size, but only panes without a parent are written,
            ' named by their position. With 3 panes where the second has a parent, Count is 3 and
            ' entries "0" and "2" are written.
            Utils.SerializeProperty(info, "Count", Me.Count)

            For i As Integer = 0 To Me.Count - 1
                Dim pane As DockableControlPane = Me(i)

                If Not pane.HasParent Then
                    Utils.SerializeProperty(info, i.ToString(), pane)
                End If
            Next

            Me.SerializeTag(info)
        End Sub

        Private Sub OnDeserialization(ByVal sender As Object) Implements IDeserializationCallback.OnDeserialization

            ' Handlers are attached here because the deserialization constructor only adds the
            ' panes.
            For Each pane As DockableControlPane In Me
                AddHandler pane.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Next

        End Sub

        #End Region ' ISerializable implementation

        Private Class SerializedControlPaneComparer
            Implements IComparer

            Private Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
                Dim paneX As DockableControlPane = TryCast(x, DockableControlPane)
                Dim paneY As DockableControlPane = TryCast(y, DockableControlPane)

                ' Nothing sorts ahead of any pane, and two Nothing entries compare equal.
                If paneX Is Nothing AndAlso paneY Is Nothing Then
                    Return 0
                ElseIf paneX Is Nothing Then
                    Return -1
                ElseIf paneY Is Nothing Then
                    Return 1
                End If

                Return paneX.SerializedControlPaneIndex.CompareTo(paneY.SerializedControlPaneIndex)
            End Function
        End Class

	End Class

	#End Region ' DockableControlPanesCollection

	#Region "DockableControlPaneEnumerator"


	''' <summary>
	''' Used to enumerate the contents of a <see cref="DockableControlPanesCollection"/>.
	''' </summary>
	Public Class DockableControlPaneEnumerator
		Inherits DisposableObjectEnumeratorBase

		#Region "Constructor"
		''' <summary>
		''' Instantiates a new instance of the DockableControlPaneEnumerator class.
		''' </summary>
		''' <param name="collection">The collection to enumerate.</param>
		Public Sub New(ByVal collection As DockableControlPanesCollection)

			MyBase.New(collection)

		End Sub

		#End Region ' Constructor

		#Region "Current"

		''' <summary>
		''' Gets the current element in the collection.
		''' </summary>
		Public ReadOnly Shadows Property Current() As DockableControlPane
			Get
				' An element that is not a DockableControlPane throws InvalidCastException here.
				Return DirectCast(DirectCast(Me, IEnumerator).Current, DockableControlPane)
			End Get
		End Property

		#End Region ' Current
	End Class

	#End Region ' DockableControlPaneEnumerator

End Namespace
