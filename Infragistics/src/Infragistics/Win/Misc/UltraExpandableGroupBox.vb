Imports System.IO

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Shared
Imports Infragistics.Win.Misc
Imports System.Drawing.Design

Namespace Infragistics.Win.Misc

	''' <summary>
	''' <p>Represents a <see cref="UltraGroupBox"/> which can be expanded and collapsed.</p>
	''' </summary>
	''' <remarks>
	''' <p class="body">The <b>UltraExpandableGroupBox</b> is an ultra-lightweight control derived
	''' from the <see cref="UltraGroupBox"/> with the capability to expand and collapse in order to save space on a form.
	''' The <b>UltraExpandableGroupBox</b> is encapsulated in the <b>Infragistics.Win.Misc</b> namespace.
	''' </p>
	''' <p class="body">It is important to understand the behavior of the <b>UltraExpandableGroupBox</b>. By default, the <see cref="UltraGroupBox.HeaderPosition"/> is set to 
	''' <see cref="GroupBoxHeaderPosition.Top"/> and <see cref="UltraGroupBox.HeaderAlignment"/> is set to <see cref="GroupBoxHeaderAlignment.Near"/>. In which case, when the user clicks on the 
	''' <see cref="ExpansionIndicator"/> (the default of which displays as a small plus sign in the upper left hand corner of the control when it is collapsed)
	''' this will toggle the value of the <see cref="Expanded"/> to the opposite value. Similarly if you set the value of <see cref="Expanded"/> in code, it will update the value of 
	''' the associated <see cref="ExpansionIndicator"/> (e.g. if you set the <see cref="Expanded"/> to <b>false</b> in code, the associated <see cref="ExpansionIndicator"/>
	''' would change from a</p>
	''' 	<table style='BACKGROUND-COLOR: #e9e9de'>
	'''			<tr>
	'''				<td>
	''' <p/><img src="?PathPrefix?/images/UltraExpandableGroupBox.PlusSign.gif"><1>plas sign<2></img>
	'''				</td>
	'''			</tr>
	'''			<tr>
	'''				<td>
	'''				<div class="code">
	''' ------------------------------------------------------------------------------------
	''' Me.Expandablegroupbox1.Expanded = False
	''' ------------------------------------------------------------------------------------
	'''				</div>
	'''				</td>
	'''			</tr>
	'''		</table>
	'''	<p/>&nbsp;
	''' <p class="body">
	''' <p class="body">If you only wish to toggle the display of the expansion indicator, use the <see langword="Visible"/> property of the
	''' <see langword="UltraExpandableGroupBox"/>. For example, if you only wish to toggle the display of the expansion indicator on the <b>Expandablegroupbox1</b> 
	''' include the following line of code.
	'''	<table style='BACKGROUND-COLOR: #e9e9de'>
	'''			<tr>
	'''				<td>
	'''				<div class="code">
	''' ------------------------------------------------------------------------------------
	''' Me.Expandablegroupbox1.ExpansionIndicator = GroupBoxExpansionIndicator.None
	''' ------------------------------------------------------------------------------------
	'''				</div>
	'''				</td>
	'''			</tr>
	'''		</table>
	'''	<p/>&nbsp;
	''' <p class="body"></p>
	''' </p>
	''' </remarks>
	<Designer(GetType(Infragistics.Win.Misc.Design.UltraExpandableGroupBoxDesigner))> _
	<ToolboxBitmapAttribute(GetType(UltraExpandableGroupBox), "GroupBox.UltraExpandableGroupBox.bmp")> _
	<DefaultEvent("ExpandedStateChanging")> _
	Public Class UltraExpandableGroupBox : Inherits UltraGroupBox
		Implements IUltraLicensedComponent

#Region "Private Members"
		''' <summary>
		''' The box starts expanded. ExpandedSize stays Size.Empty until the first collapse records
		''' a size or a caller sets one.
		''' </summary>
		Private _expanded As Boolean = True
		Private _expandedSize As Size = Size.Empty
		Private _expansionIndicator As GroupBoxExpansionIndicator = GroupBoxExpansionIndicator.Near
		Private expansionIndicatorCollapsedCustom As Image = Nothing
		Private expansionIndicatorCollapsedDefault As Image = Nothing
		Private expansionIndicatorExpandedCustom As Image = Nothing
		Private expansionIndicatorExpandedDefault As Image = Nothing
		Private _headerClickAction As GroupBoxHeaderClickAction = GroupBoxHeaderClickAction.Default
		Private headerCollapsedAppearanceHolder As AppearanceHolder = Nothing
		Private headerExpandedAppearanceHolder As AppearanceHolder = Nothing
		Private headerHotTrackingAppearanceHolder As AppearanceHolder = Nothing
		Private _hotTracking As Boolean = False
		Private _panel As UltraExpandableGroupBoxPanel = Nothing
		Private _showFocus As Boolean = True
		''' <summary>
		''' Holds an Expanded value set while initializing. A zero value means nothing is pending.
		''' SetExpandedStateOnceControlIsCreatedAndInitialized applies it and clears it.
		''' </summary>
		Private isExpandedWhileInitializing As DefaultableBoolean = DefaultableBoolean.Default

#End Region

#Region "Constructor"

		''' <summary>
		''' Creates an instance of an UltraExpandableGroupBox.
		''' </summary>
		Public Sub New()
			MyBase.New()

			' We want a tab stop for Keyboard Input
			Me.TabStop = True

			' The control must be selectable to receive the focus.
			Me.SetStyle(ControlStyles.Selectable, True)
		End Sub

#End Region 'Constructor

#Region "Events"

		''' <summary>
		''' Occurs after the <see cref="Expanded"/> property has been changed.
		''' </summary>
		<LocalizedDescription("LD_UltraExpandableGroupBox_E_ExpandedStateChanged")> _
		<LocalizedCategory("LC_Action")> _
		Public Event ExpandedStateChanged As EventHandler

#Region "ExpandedStateChanging"
		''' <summary>
		''' Occurs before the the <see cref="Expanded"/> property is changed.
		''' </summary>
		''' <remarks>
		''' <p class="body">The following example shows how the <b>ExpandedStateChanging</b> event could be used to prompt the user before allowing him to collapse
		''' the UltraExpandableGroupBox. Placing the code in the <see cref="System.Windows.Forms.Form.Load"/> event, create an empty UltraExpandableGroupBox on the 
		''' form and name it <i>expandableGroupBox</i>.
		'''  <table style='BACKGROUND-COLOR: #e9e9de'>
		'''			<tr>
		'''				<td>
		''' <p/><img src="?PathPrefix?/images/ugbExpandableGroupBox_ExpandedStateChangingEvent.gif"<1>Image showing Expanded State Changing event<2></img>
		'''				</td>
		'''			</tr>
		'''			<tr>
		'''				<td>
		'''				<div class="code">
		''' ------------------------------------------------------------------------------------------------------------------------------------------
		''' <span class="keyword">Private</span> <span class="keyword">Sub</span> Form1_Load(<span class="keyword">ByVal</span> sender <span class="keyword">As</span> <span class="className">System.Object</span>, <span class="keyword">ByVal</span> e <span class="keyword">As</span> <span class="className">System.EventArgs</span>) <span class="keyword">Handles</span> <span class="keyword">MyBase</span>.Load
		'''			
		'''         Dim exGB As UltraExpandableGroupBox = New UltraExpandableGroupBox
		'''         exGB.Name = "expandableGroupBox"
		'''         Me.Controls.Add(exGB)
		'''         exGB.HeaderClickAction = GroupBoxHeaderClickAction.ToggleExpansion
		'''         exGB.ExpansionIndicator = GroupBoxExpansionIndicator.Near
		'''         exGB.BorderStyle = GroupBoxBorderStyle.Default
		'''         exGB.Location = New System.Drawing.Point(50, 50)
		'''         exGB.Size = New System.Drawing.Size(200, 200)
		'''         exGB.Text = "Select Expanded or Collapsed from the Context menu"
		'''         exGB.HeaderPosition = GroupBoxHeaderPosition.Top
		'''         
		''' <span class="keyword">End</span> <span class="keyword">Sub</span>
		''' 
		''' <span class="keyword">Private</span> <span class="keyword">Sub</span> Form1_ExpandedStateChanging(<span class="keyword">ByVal</span> sender <span class="keyword">As</span> <span class="className">Object</span>, _
		'''     <span class="keyword">ByVal</span> e <span class="keyword">As</span> <span class="className">System.ComponentModel.CancelEventArgs</span>) <span class="keyword">Handles</span> expandableGroupBox.ExpandedStateChanging
		'''    	<span class="keyword">If</span> expandableGroupBox.Expanded = <span class="keyword">True</span> <span class="keyword">Then</span>
		''' 		<span class="keyword">Dim</span> result <span class="keyword">As</span> Integer = MessageBox.Show("Are you sure you want to collapse the UltraExpandableGroupBox?", "", _
		'''     		MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
		''' 		<span class="keyword">If</span> (result = DialogResult.No) <span class="keyword">Then</span>
		''' 			' cancel the close
		''' 			e.Cancel = <span class="keyword">True</span>
		''' 		<span class="keyword">End</span> <span class="keyword">If</span>
		''' 	<span class="keyword">End</span> <span class="keyword">If</span>
		''' <span class="keyword">End</span> <span class="keyword">Sub</span>
		'''				</div>
		'''				</td>
		'''			</tr>
		'''		</table> 
		''' <p/>&nbsp;
		''' </p>
		''' </remarks>
		<LocalizedCategory("LC_Action")> _
		<LocalizedDescription("LD_UltraExpandableGroupBox_E_ExpandedStateChanging")> _
		Public Event ExpandedStateChanging As CancelEventHandler
#End Region

#End Region 'Events

#Region "Properties"

		''' <summary>
		''' Only a collapsed box changes the base style. Expanded boxes and header-only styles pass
		''' through unchanged.
		''' </summary>
		Public Overrides ReadOnly Property BorderStyleResolved() As GroupBoxBorderStyle
			Get
				' Get the Resolved Border style from the base class
				Dim resolved As GroupBoxBorderStyle = MyBase.BorderStyleResolved

				' If the control is currently in an expanded state, return the Resolved
				' border style from the base class
				If Me.Expanded = True Then
					Return resolved
				End If

				' When the client expands an instance of the UltraExpandableGroupBox,
				' we store the size and when we collapse the control we setting the height and
				' width, and when the height and width of the control is equal to either the
				' Header or Client area, then the window region is modified to bean empty
				' Rectangle. Therefore the BorderStyle becomes a Nonerectangular.
				' In cases where the BorderStyle is nonrectangular even though the IsExpandedGroup
				' property is set the IsExpandedGroup property is returning false therefore in order
				' to solve the issue we would need to check the rectangular property and if this
				' returns true with one of the following
				' BorderStyle then make sure that one of the following styles is returned because
				' if we check the Rectangular property nonrectangular BoderStyles like Rounded 3DRaised
				' 3DSunken will fail to return a value which in essence is the BorderStyle we want
				' to return 
				If resolved = GroupBoxBorderStyle.Header3D OrElse resolved = GroupBoxBorderStyle.HeaderDoubleSolid OrElse _
					resolved = GroupBoxBorderStyle.HeaderSolid OrElse resolved = GroupBoxBorderStyle.None Then
					Return resolved
				End If

				' The control is collapsed (not expanded).  As a result, we have to modify the region
				' of the control to reflect the collapsed state.  That's why we must distinguish
				' between a 3D Group Box (as Header3D), and a rectangular 3D groupbox
				' (as Rectangular3D).  A rectangular 3D control has a region, but the header
				' is within the rectangular region (in a grid, for example).  A 3D GroupBox
				' has a Header3D region.  By converting this Header3D region to an empty
				' rectangle, the designer can snap it back along with all the child controls.
				Dim adjustedBorderStyle As GroupBoxBorderStyle

				If resolved = GroupBoxBorderStyle.Parallel3D OrElse _
					resolved = GroupBoxBorderStyle.Rectangular3D Then
					If Me.HeaderIsInsideBorder Then
						adjustedBorderStyle = GroupBoxBorderStyle.Rectangular3D
					Else
						adjustedBorderStyle = GroupBoxBorderStyle.Header3D
					End If

				ElseIf resolved = GroupBoxBorderStyle.ParallelDoubleSolid OrElse _
						resolved = GroupBoxBorderStyle.RectangularDoubleSolid Then
					If Me.HeaderIsInsideBorder Then
						adjustedBorderStyle = GroupBoxBorderStyle.RectangularDoubleSolid
					Else
						adjustedBorderStyle = GroupBoxBorderStyle.HeaderDoubleSolid
					End If

				ElseIf resolved = GroupBoxBorderStyle.ParallelSolid OrElse _
						resolved = GroupBoxBorderStyle.RectangularSolid Then
					If Me.HeaderIsInsideBorder Then
						adjustedBorderStyle = GroupBoxBorderStyle.RectangularSolid
					Else
						adjustedBorderStyle = GroupBoxBorderStyle.HeaderSolid
					End If

				ElseIf resolved = GroupBoxBorderStyle.Rounded Then
					If Me.HeaderIsInsideBorder Then

						' Rounded survives a collapse only for the Office2000 and Default view
						' styles. Other view styles fall back to RectangularSolid.
						If Me.ViewStyle = Infragistics.Win.Misc.GroupBoxViewStyle.Office2000 OrElse Me.ViewStyle = Infragistics.Win.Misc.GroupBoxViewStyle.Default Then
							adjustedBorderStyle = GroupBoxBorderStyle.Rounded
						Else
							adjustedBorderStyle = GroupBoxBorderStyle.RectangularSolid
						End If
					Else
						adjustedBorderStyle = GroupBoxBorderStyle.HeaderSolid

					End If
				Else
					' Any other resolved style collapses to the Header3D look.
					adjustedBorderStyle = GroupBoxBorderStyle.Header3D
				End If

				Return adjustedBorderStyle

			End Get
		End Property

#Region "Controls"
		''' <summary>
		''' Returns the base collection, which CreateControlsInstance makes an
		''' ExpandableGroupBoxControlCollection.
		''' </summary>
		Public Shadows ReadOnly Property Controls() As Control.ControlCollection
			Get
				Return MyBase.Controls
			End Get
		End Property
#End Region 'Controls

#Region "Expanded"
		''' <summary>
		''' Indicates whether or not the contents of the UltraExpandableGroupBox (the <b>Panel</b>) are expanded.
		''' </summary>
		''' <remarks>
		''' <p class="body"><b>Expanded</b> is a Boolean Property which determines whether or not the control is expanded or collapsed.  Its value is 
		''' <b>True</b> if the <b>UltraExpandableGroupBox</b> is expanded and <b>False</b> if it is collapsed.  The default value is		<b>True</b>.
		''' The <see cref="ExpansionIndicator"/> is automatically set to either minimize (-) or maximize (+) by setting <b>Expanded</b> to <b>True</b> or 
		''' <b>False</b> respectively.
		''' </p>
		''' <p class="body">The <see cref="UltraExpandableGroupBox"/> only exposes a small subset of the properties and methods from the <see cref="UltraGroupBox"/>.  It does not expose 
		''' properties (such as <see cref="UltraGroupBox.HeaderPosition"/>) that would conflict with the 
		''' <see cref="Expanded"/> property.  Often the <see cref="UltraExpandableGroupBox"/> is used on a tabbed form to preserve space.  It is important to understand the behavior of the
		'''  UltraExpandableGroupBox.
		''' Depending on the settings of <see cref="UltraGroupBox.HeaderPosition"/> and <see cref="UltraGroupBox.HeaderAlignment"/> properties, 
		''' the <see cref="UltraExpandableGroupBox"/> itself can either shrink to the size of the <see cref="ExpansionIndicator"/> (shown below as the small plus sign in the 
		''' upper left hand corner) and optionally the <see cref="UltraGroupBox.Header"/>.
		''' 	<table style='BACKGROUND-COLOR: #e9e9de'>
		'''			<tr>
		'''				<td>
		''' <p/><img src="?PathPrefix?/images/UltraExpandableGroupBox.PlusSign.gif"><1>plas sign<2></img>
		'''				</td>
		'''			</tr>
		'''			<tr>
		'''				<td>
		'''				<div class="code">
		''' ------------------------------------------------------------------------------------
		''' Me.Expandablegroupbox1.Expanded = False
		''' ------------------------------------------------------------------------------------
		'''				</div>
		'''				</td>
		'''			</tr>
		'''		</table>
		''' <p/>&nbsp;
		''' </remarks>
		<LocalizedDescription("LD_UltraExpandableGroupBox_P_Expanded")> _
		<RefreshProperties(RefreshProperties.Repaint)> _
		<LocalizedCategory("LC_Behavior")> _
		<DefaultValue(True)> _
		Public Property Expanded() As Boolean
			Get
				Return _expanded
			End Get

			Set(ByVal value As Boolean)

				' During initialization the value is only recorded. Nothing is resized and no
				' events fire until the control is both created and initialized.
				If Me.IsInitializing Then
					Me.isExpandedWhileInitializing = If(value, DefaultableBoolean.True, DefaultableBoolean.False)
				Else

					' Setting the current value is a no-op, so no events are raised.
					If value <> _expanded Then
						' SuppressExpansionEvents skips both events and PerformLayout.
						' NotifyPropChange still runs.
						If Not SuppressExpansionEvents Then
							Dim e As New System.ComponentModel.CancelEventArgs()
							Me.FireEvent(GroupBoxEventId.ExpandedStateChanging, e)
							' A cancel returns before any state, size or panel change.
							If e.Cancel Then
								Return
							End If
						End If

						' Records the size only when collapsing with no buffered value pending.
						' While a buffered value is being applied, ExpandedSize is left as it was.
						If Not value AndAlso Me.isExpandedWhileInitializing = 0 Then
							Me.ExpandedSize = Me.Size
						End If

						' Must be set before ModifyControlSize, which reads Expanded to choose
						' between ExpandedSize and the collapsed size.
						_expanded = value

						Me.SetPanelVisibility(value)
						Me.ModifyControlSize()

						' Rebuilds the element tree so the header shows the indicator image and
						' appearance for the new state.
						Me.ControlUIElement.DirtyChildElements(True)
						Me.ControlUIElement.VerifyChildElements(True)

						If Not SuppressExpansionEvents Then
							Me.PerformLayout()
						End If
						Me.NotifyPropChange(GroupBoxPropertyIds.Expanded)
						If Not SuppressExpansionEvents Then
							' ExpandedStateChanged is raised last, after the resize, layout and
							' property notification have run.
							Me.FireEvent(GroupBoxEventId.ExpandedStateChanged, EventArgs.Empty)
						End If
					End If
				End If
			End Set
		End Property

#End Region 'Expanded

#Region "ExpandedSize"
		''' <summary>
		''' Returns or sets the last size before the UltraExpandableGroupBox was last collapsed.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced), _
		Browsable(False)> _
		Public Property ExpandedSize() As Size
			Get
				' This is the size restored on expand. It is Size.Empty if no collapse has
				' recorded a size and nothing else has set it.
				Return Me._expandedSize
			End Get
			Set(ByVal value As Size)
				Me._expandedSize = value
			End Set
		End Property

#End Region 'ExpandedSize

#Region "ExpansionIndicator"
		''' <summary>
		''' Returns or sets the location of where the <see cref="UltraExpandableGroupBox"/> 
		''' should display the <b>ExpansionIndicator</b>
		''' <p class="body">If the <b>ExpansionIndicator</b> is not set in code the default value
		''' of <see cref="GroupBoxExpansionIndicator.Near"/> will be displayed.</p>
		''' </summary>
		<RefreshProperties(RefreshProperties.Repaint)> _
		<LocalizedCategory("LC_Appearance")> _
		<LocalizedDescription("LD_UltraExpandableGroupBox_P_ExpansionIndicator")> _
		<DefaultValue(GroupBoxExpansionIndicator.Near)> _
		Public Property ExpansionIndicator() As GroupBoxExpansionIndicator
			Get
				Return Me._expansionIndicator
			End Get
			Set(ByVal value As GroupBoxExpansionIndicator)
				' Validation and repaint run only when the value changes. During initialization
				' only the field and notification change.
				If value <> Me.ExpansionIndicator Then
					GroupBoxUtil.ValidateEnumValue(GetType(GroupBoxExpansionIndicator), value)

					Me._expansionIndicator = value

					If Not Me.IsInitializing Then
						Me.ControlUIElement.DirtyChildElements(True)
					End If

					Me.NotifyPropChange(GroupBoxPropertyIds.ExpansionIndicator)

				End If
			End Set
		End Property


#End Region 'ExpansionIndicator

#Region "ExpansionIndicatorCollapsed"

		''' <summary>
		''' Returns or sets the image used for displaying the <see cref="ExpansionIndicatorCollapsed"/> when the <see cref="UltraExpandableGroupBox"/>
		''' is collapsed.
		''' </summary>
		<RefreshProperties(RefreshProperties.Repaint)> _
		<LocalizedCategory("LC_Appearance")> _
		<LocalizedDescription("LD_UltraExpandableGroupBox_P_ExpansionIndicatorCollapsed")> _
		Public Property ExpansionIndicatorCollapsed() As Image
			Get
				Return Me.expansionIndicatorCollapsedCustom
			End Get
			Set(ByVal value As Image)
				' Assigning the same Image instance is a no-op; the check is by reference. Custom
				' images are not disposed by this control, so the caller keeps ownership.
				If value Is Me.ExpansionIndicatorCollapsed Then
					Return
				End If

				Me.expansionIndicatorCollapsedCustom = value

				If Not Me.IsInitializing Then
					Me.ControlUIElement.DirtyChildElements(True)
				End If

				Me.NotifyPropChange(GroupBoxPropertyIds.ExpansionIndicatorCollapsed)
			End Set
		End Property

		''' <summary>
		''' Returns a value that indicates whether a custom image is assigned to the <see cref="ExpansionIndicatorCollapsed"/> property.
		''' </summary>
		''' <seealso cref="ExpansionIndicatorCollapsed"/>
		<Browsable(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasExpansionIndicatorCollapsed() As Boolean
			Get
				Return Me.expansionIndicatorCollapsedCustom IsNot Nothing
			End Get
		End Property

		Protected Function ShouldSerializeExpansionIndicatorCollapsed() As Boolean
			Return Me.HasExpansionIndicatorCollapsed
		End Function

		''' <summary>
		''' Restores the value of <see cref="ExpansionIndicatorCollapsed"/> to the default value provided by the control
		''' (i.e. null)
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetExpansionIndicatorCollapsed()
			If Me.HasExpansionIndicatorCollapsed Then
				Me.expansionIndicatorCollapsedCustom = Nothing

				' The repaint is guarded on UIElement here, while the setter dirties
				' ControlUIElement directly.
				If Me.UIElement IsNot Nothing Then
					Me.UIElement.DirtyChildElements(True)
				End If

				Me.NotifyPropChange(GroupBoxPropertyIds.ExpansionIndicatorCollapsed)

			End If
		End Sub

#End Region 'ExpansionIndicatorCollapsed

#Region "ExpansionIndicatorExpanded"

		''' <summary>
		''' Returns or sets the image used for displaying the <see cref="ExpansionIndicatorExpanded"/> when the <see cref="UltraExpandableGroupBox"/>
		''' is expanded.
		''' </summary>
		<RefreshProperties(RefreshProperties.Repaint)> _
		<LocalizedCategory("LC_Appearance")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		<LocalizedDescription("LD_UltraExpandableGroupBox_P_ExpansionIndicatorExpanded")> _
		Public Property ExpansionIndicatorExpanded() As Image
			Get
				Return Me.expansionIndicatorExpandedCustom
			End Get
			Set(ByVal value As Image)
				' Assigning the same Image instance is a no-op; the check is by reference. Custom
				' images are not disposed here.
				If value Is Me.ExpansionIndicatorExpanded Then
					Return
				End If

				Me.expansionIndicatorExpandedCustom = value

				If Not Me.IsInitializing Then
					Me.ControlUIElement.DirtyChildElements(True)
				End If

				Me.NotifyPropChange(GroupBoxPropertyIds.ExpansionIndicatorExpanded)

			End Set
		End Property

		''' <summary>
		''' Returns a value that indicates whether a custom image is assigned to the <see cref="ExpansionIndicatorExpanded"/> property.
		''' </summary>
		''' <seealso cref="ExpansionIndicatorExpanded"/>
		<Browsable(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasExpansionIndicatorExpanded() As Boolean
			Get
				Return Me.expansionIndicatorExpandedCustom IsNot Nothing
			End Get
		End Property

		Protected Function ShouldSerializeExpansionIndicatorExpanded() As Boolean
			Return Me.HasExpansionIndicatorExpanded
		End Function

		''' <summary>
		''' Restores the value of <see cref="ExpansionIndicatorExpanded"/> to the default value provided by the control
		''' (i.e. null)
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetExpansionIndicatorExpanded()
			If Me.HasExpansionIndicatorExpanded Then
				Me.expansionIndicatorExpandedCustom = Nothing

				If Me.UIElement IsNot Nothing Then
					Me.UIElement.DirtyChildElements(True)
				End If

				Me.NotifyPropChange(GroupBoxPropertyIds.ExpansionIndicatorExpanded)
			End If
		End Sub

#End Region 'ExpansionIndicatorExpanded

#Region "HeaderClickAction"

		''' <summary>
		''' Returns or sets an enumerated value that determines what occurs when the user clicks on the <see cref="UltraGroupBox.Header"/>.
		''' </summary>
		''' <seealso cref="HeaderClickActionResolved"/>
		<RefreshProperties(RefreshProperties.Repaint)> _
		<DefaultValue(GroupBoxHeaderClickAction.Default)> _
		<LocalizedDescription("LD_UltraExpandableGroupBox_P_HeaderClickAction")> _
		<LocalizedCategory("LC_Behavior")> _
		Public Property HeaderClickAction() As GroupBoxHeaderClickAction
			Get
				Return Me._headerClickAction
			End Get
			Set(ByVal value As GroupBoxHeaderClickAction)
				' Validated on every set. Assigning the current value still raises the property
				' notification.
				GroupBoxUtil.ValidateEnumValue(GetType(GroupBoxHeaderClickAction), value)

				Me._headerClickAction = value

				Me.NotifyPropChange(GroupBoxPropertyIds.HeaderClickAction)
			End Set
		End Property

		''' <summary>
		''' Returns a <see cref="GroupBoxHeaderClickAction"/> that resolves <see cref="HeaderClickAction"/> to one of the explicit values (not <b>Default</b>).
		''' </summary>
		''' <seealso cref="HeaderClickAction"/>
		<Browsable(False)> _
		Public ReadOnly Property HeaderClickActionResolved() As GroupBoxHeaderClickAction
			Get
				' Default resolves to ToggleExpansion only when no indicator is shown. With Near,
				' Far or any other indicator value it resolves to None.
				If Me.HeaderClickAction <> GroupBoxHeaderClickAction.Default Then
					Return Me.HeaderClickAction
				Else
					If Me.ExpansionIndicator = GroupBoxExpansionIndicator.None Then
						Return GroupBoxHeaderClickAction.ToggleExpansion
					ElseIf Me.ExpansionIndicator = GroupBoxExpansionIndicator.Far OrElse Me.ExpansionIndicator = GroupBoxExpansionIndicator.Near Then
						Return GroupBoxHeaderClickAction.None
					Else
						Return GroupBoxHeaderClickAction.None
					End If
				End If
			End Get
		End Property

#End Region 'HeaderClickAction

#Region "HeaderCollapsedAppearance"

		''' <summary>
		''' Returns or sets the appearance for the <see cref="UltraGroupBox.Header"/> for an <see cref="UltraExpandableGroupBox"/> when it is collapsed.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		<LocalizedDescription("LD_UltraExpandableGroupBox_P_HeaderCollapsedAppearance")> _
		<LocalizedCategory("LC_Appearance")> _
		Public Property HeaderCollapsedAppearance() As AppearanceBase
			Get
				' The holder is created lazily on first read. Reading the property therefore
				' creates a holder, which is why HasHeaderCollapsedAppearance also checks
				' HasAppearance.
				If Me.headerCollapsedAppearanceHolder Is Nothing Then
					Me.headerCollapsedAppearanceHolder = GroupBoxUtil.CreateAppearanceHolder(Me.SubObjectPropChangeHandler)
				End If

				Return Me.headerCollapsedAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				If GroupBoxUtil.ShouldUseNewAppearance(Me.headerCollapsedAppearanceHolder, value) Then
					If Me.headerCollapsedAppearanceHolder Is Nothing Then
						Me.headerCollapsedAppearanceHolder = GroupBoxUtil.CreateAppearanceHolder(Me.SubObjectPropChangeHandler)
					End If

					Me.headerCollapsedAppearanceHolder.Appearance = value

					Me.NotifyPropChange(GroupBoxPropertyIds.HeaderCollapsedAppearance)

				End If
			End Set
		End Property

		''' <summary>
		''' Returns a value that indicates whether a custom appearance is assigned to the <see cref="HeaderCollapsedAppearance"/> property.
		''' </summary>
		''' <seealso cref="HeaderCollapsedAppearance"/>
		<Browsable(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasHeaderCollapsedAppearance() As Boolean
			Get
				Return Me.headerCollapsedAppearanceHolder IsNot Nothing AndAlso Me.headerCollapsedAppearanceHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeHeaderCollapsedAppearance() As Boolean
			' Serialized only when a custom appearance exists and the holder itself reports
			' something to write.
			Return Me.HasHeaderCollapsedAppearance AndAlso Me.headerCollapsedAppearanceHolder.ShouldSerialize()
		End Function

		''' <summary>
		''' Removes the custom appearance defined for the <see cref="HeaderCollapsedAppearance"/> property.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetHeaderCollapsedAppearance()
			If Me.HasHeaderCollapsedAppearance Then
				Me.headerCollapsedAppearanceHolder.Reset()

                If Me.UIElement IsNot Nothing Then
                    Me.UIElement.DirtyChildElements(True)
                End If

                Me.NotifyPropChange(GroupBoxPropertyIds.HeaderCollapsedAppearance)

            End If
		End Sub


#End Region 'HeaderCollapsedAppearance

#Region "HeaderExpandedAppearance"

		''' <summary>
		''' Returns or sets the appearance for the <see cref="UltraGroupBox.Header"/> for a <see cref="UltraExpandableGroupBox"/> when it is expanded.
		''' </summary>
		<LocalizedDescription("LD_UltraExpandableGroupBox_P_HeaderExpandedAppearance")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		<LocalizedCategory("LC_Appearance")> _
		Public Property HeaderExpandedAppearance() As AppearanceBase
			Get
				' The holder is created lazily on first read, so the Has... check cannot rely on
				' the holder existing.
				If Me.headerExpandedAppearanceHolder Is Nothing Then
					Me.headerExpandedAppearanceHolder = GroupBoxUtil.CreateAppearanceHolder(Me.SubObjectPropChangeHandler)
				End If

				Return Me.headerExpandedAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				If GroupBoxUtil.ShouldUseNewAppearance(Me.headerExpandedAppearanceHolder, value) Then
					If Me.headerExpandedAppearanceHolder Is Nothing Then
						Me.headerExpandedAppearanceHolder = GroupBoxUtil.CreateAppearanceHolder(Me.SubObjectPropChangeHandler)
					End If

					Me.headerExpandedAppearanceHolder.Appearance = value

					Me.NotifyPropChange(GroupBoxPropertyIds.HeaderExpandedAppearance)

				End If
			End Set
		End Property

		''' <summary>
		''' Returns a value that indicates whether a custom appearance is assigned to the <see cref="HeaderExpandedAppearance"/> property.
		''' </summary>
		''' <seealso cref="HeaderExpandedAppearance"/>
		<Browsable(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasHeaderExpandedAppearance() As Boolean
			Get
				Return Me.headerExpandedAppearanceHolder IsNot Nothing AndAlso Me.headerExpandedAppearanceHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeHeaderExpandedAppearance() As Boolean
			Return Me.HasHeaderExpandedAppearance AndAlso Me.headerExpandedAppearanceHolder.ShouldSerialize()
		End Function

		''' <summary>
		''' Removes the custom appearance defined for the <see cref="HeaderExpandedAppearance"/> property.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetHeaderExpandedAppearance()
			If Me.HasHeaderExpandedAppearance Then
				Me.headerExpandedAppearanceHolder.Reset()

				If Not Me.UIElement Is Nothing Then
					Me.UIElement.DirtyChildElements(True)
				End If

				Me.NotifyPropChange(GroupBoxPropertyIds.HeaderExpandedAppearance)
			End If
		End Sub

#End Region 'HeaderExpandedAppearance

#Region "HeaderHotTrackingAppearance"

		''' <summary>
		''' Returns or sets the hot tracking appearance for the <see cref="UltraGroupBox.Header"/> for a <see cref="UltraExpandableGroupBox"/>.
		''' </summary>
		<LocalizedCategory("LC_Appearance")> _
		<LocalizedDescription("LD_UltraExpandableGroupBox_P_HeaderHotTrackingAppearance")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property HeaderHotTrackingAppearance() As AppearanceBase
			Get
				' The holder is created lazily on first read, so the Has... check cannot rely on
				' the holder existing.
				If Me.headerHotTrackingAppearanceHolder Is Nothing Then
					Me.headerHotTrackingAppearanceHolder = GroupBoxUtil.CreateAppearanceHolder(Me.SubObjectPropChangeHandler)
				End If

				Return Me.headerHotTrackingAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				If GroupBoxUtil.ShouldUseNewAppearance(Me.headerHotTrackingAppearanceHolder, value) Then
					If Me.headerHotTrackingAppearanceHolder Is Nothing Then
						Me.headerHotTrackingAppearanceHolder = GroupBoxUtil.CreateAppearanceHolder(Me.SubObjectPropChangeHandler)
					End If

					Me.headerHotTrackingAppearanceHolder.Appearance = value

					Me.NotifyPropChange(GroupBoxPropertyIds.HeaderHotTrackingAppearance)
				End If
			End Set
		End Property

		''' <summary>
		''' Returns a value that indicates whether a custom appearance is assigned to the <see cref="HeaderHotTrackingAppearance"/> property.
		''' </summary>
		''' <seealso cref="HeaderHotTrackingAppearance"/>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		<Browsable(False)> _
		Public ReadOnly Property HasHeaderHotTrackingAppearance() As Boolean
			Get
				Return Me.headerHotTrackingAppearanceHolder IsNot Nothing AndAlso Me.headerHotTrackingAppearanceHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeHeaderHotTrackingAppearance() As Boolean
			Return Me.HasHeaderHotTrackingAppearance AndAlso Me.headerHotTrackingAppearanceHolder.ShouldSerialize()
		End Function

		''' <summary>
		''' Removes the custom appearance defined for the <see cref="HeaderHotTrackingAppearance"/> property.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetHeaderHotTrackingAppearance()
			If Me.HasHeaderHotTrackingAppearance Then
				Me.headerHotTrackingAppearanceHolder.Reset()

				If Not Me.UIElement Is Nothing Then
					Me.UIElement.DirtyChildElements(True)
				End If

				Me.NotifyPropChange(GroupBoxPropertyIds.HeaderHotTrackingAppearance)
			End If
		End Sub

#End Region 'HeaderHotTrackingAppearance

#Region "HeaderPositionResolved"

		''' <summary>
		''' Overrides <see cref="UltraGroupBox.HeaderPositionResolved"/> property.  Use <see cref="UltraGroupBox.HeaderPosition"/>
		''' instead.
		''' </summary>
		<Browsable(False)> _
		Public Overrides ReadOnly Property HeaderPositionResolved() As GroupBoxHeaderPosition
			Get
				' Same value as the base; overridden so it can be hidden from the property
				' browser.
				Return MyBase.HeaderPositionResolved
			End Get
		End Property

#End Region 'HeaderPositionResolved

#Region "HotTracking"

		''' <summary>
		''' Returns or sets a boolean value that determines if the HotTrackingAppearance is shown when the mouse cursor passes over the header.
		''' </summary>
		<DefaultValue(False)> _
		<RefreshProperties(RefreshProperties.Repaint)> _
		<LocalizedDescription("LD_UltraExpandableGroupBox_P_HotTracking")> _
		<LocalizedCategory("LC_Appearance")> _
		Public Property HotTracking() As Boolean
			Get
				Return Me._hotTracking
			End Get
			Set(ByVal value As Boolean)
				' Only changes repaint. The hot-tracking appearance is merged only while the mouse
				' is over the header; see ShouldMergeHotTrackingAppearanceSettings.
				If value <> Me._hotTracking Then
					Me._hotTracking = value

					If Not Me.IsInitializing Then
						Me.ControlUIElement.DirtyChildElements(True)
					End If

					Me.NotifyPropChange(GroupBoxPropertyIds.HotTracking)
				End If
			End Set
		End Property

#End Region 'HotTracking

#Region "Panel"

		''' <summary>
		''' Returns a <see cref="UltraExpandableGroupBoxPanel"/> useful when handling items in code.
		''' </summary>
		<Browsable(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property Panel() As UltraExpandableGroupBoxPanel
			Get
				Return Me._panel
			End Get
		End Property


#End Region 'Panel

#Region "ShowFocus"

		''' <summary>
		''' Returns or sets whether the control displays a focus rectangle when it has focus.
		''' </summary>
		<LocalizedCategory("LC_Appearance")> _
		<LocalizedDescription("LD_UltraExpandableGroupBox_P_ShowFocus")> _
		<DefaultValue(True)> _
		<RefreshProperties(RefreshProperties.Repaint)> _
		Public Property ShowFocus() As Boolean
			Get
				Return Me._showFocus
			End Get
			Set(ByVal value As Boolean)
				If (value <> Me._showFocus) Then
					Me._showFocus = value

					If Not Me.IsInitializing Then
						' Verifies as well as dirties, so the focus rectangle is added or removed
						' right away.
						Me.ControlUIElement.DirtyChildElements(True)
						Me.ControlUIElement.VerifyChildElements(True)
					End If

					Me.NotifyPropChange(GroupBoxPropertyIds.ShowFocus)
				End If
			End Set
		End Property

#End Region 'ShowFocus

#Region "TabStop"
		''' <summary>
		''' Re-exposed as browsable with a True default to match the constructor, so a True value is
		''' not serialized.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Always), _
		Browsable(True), _
		DefaultValue(True)> _
		Public Overloads Property TabStop() As Boolean
			Get
				Return MyBase.TabStop
			End Get
			Set(ByVal value As Boolean)
				MyBase.TabStop = value
			End Set
		End Property
#End Region 'TabStop

#Region "ViewStyle"
		Public Overrides Property ViewStyle() As GroupBoxViewStyle
			Get
				Return MyBase.ViewStyle
			End Get
			Set(ByVal value As GroupBoxViewStyle)
				' The default indicator images depend on ViewStyle (chevron or plus/minus). The
				' cached ones are disposed even if the value does not change, and they reload
				' lazily on the next resolve.
				If Not Me.expansionIndicatorCollapsedDefault Is Nothing Then
					Me.expansionIndicatorCollapsedDefault.Dispose()
					Me.expansionIndicatorCollapsedDefault = Nothing
				End If

				If Not Me.expansionIndicatorExpandedDefault Is Nothing Then
					Me.expansionIndicatorExpandedDefault.Dispose()
					Me.expansionIndicatorExpandedDefault = Nothing
				End If

				MyBase.ViewStyle = value
			End Set
		End Property
#End Region

#End Region 'Properties

#Region "Base Class Overrides"

#Region "CreateControlsInstance"
		Protected Overrides Function CreateControlsInstance() As System.Windows.Forms.Control.ControlCollection
			' Every child added to this box goes through the custom collection, including the
			' panel from CreateContainerControl.
			Return New ExpandableGroupBoxControlCollection(Me)
		End Function
#End Region ' CreateControlsInstance

#Region "Dispose"
		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing = True Then
				' Only the lazily loaded default images are disposed. Custom indicator images stay
				' owned by whoever assigned them.
				If Not Me.expansionIndicatorCollapsedDefault Is Nothing Then
					Me.expansionIndicatorCollapsedDefault.Dispose()
					Me.expansionIndicatorCollapsedDefault = Nothing
				End If

				If Not Me.expansionIndicatorExpandedDefault Is Nothing Then
					Me.expansionIndicatorExpandedDefault.Dispose()
					Me.expansionIndicatorExpandedDefault = Nothing
				End If
			End If

			' Call the base class method
			MyBase.Dispose(disposing)
		End Sub
#End Region 'Dispose

#Region "IsPointDesignTimeActive"
        ''' <summary>
        ''' Only points on or inside an expansion indicator element count as design-time active.
        ''' Everything else, including the header text, returns False.
        ''' </summary>
        Protected Overrides Function IsPointDesignTimeActive(ByVal pt As Point) As Boolean

            If Me.UIElement IsNot Nothing Then
                Dim element As Infragistics.Win.UIElement = Me.UIElement.ElementFromPoint(pt)
                If element IsNot Nothing AndAlso element.GetAncestor(GetType(GroupBoxExpansionIndicatorUIElement)) IsNot Nothing Then
                    Return True
                End If
            End If

            Return False

        End Function
#End Region ' IsPointDesignTimeActive

#Region "OnCreateControl"
        Protected Overrides Sub OnCreateControl()
            ' We need to create the container before the control is created, so that the expanded state is set properly, 
            ' and so we can have run-time access to the expandable group box when running.
            If Not Me.IsInitializing Then
                Me.CreateContainerControl()
            End If

            MyBase.OnCreateControl()

            ' Applies a buffered Expanded value only once the control is both created and not
            ' initializing. OnEndInit makes the same call, so whichever of the two comes last
            ' applies it.
            Me.SetExpandedStateOnceControlIsCreatedAndInitialized()
        End Sub
#End Region 'OnCreateControl

#Region "OnEndInit"
        Protected Overrides Sub OnEndInit()
            ' The panel must exist before the buffered Expanded value is applied, because
            ' SetPanelVisibility does nothing without a panel.
            Me.CreateContainerControl()
            Me.SetExpandedStateOnceControlIsCreatedAndInitialized()
            ' The base EndInit runs after the panel exists and the state is applied.
            MyBase.OnEndInit()
        End Sub
#End Region 'OnEndInit

#Region "OnExpandedStateChanged"
		''' <summary>
		''' Raises the <see cref="ExpandedStateChanged"/> event.
		''' </summary>
		''' <param name="e">An EventArgs representing the event parameters.</param>
		Protected Overridable Sub OnExpandedStateChanged(ByVal e As EventArgs)
            RaiseEvent ExpandedStateChanged(Me, e)
		End Sub
#End Region 'OnExpandedStateChanged

#Region "OnExpandedStateChanging"
		''' <summary>
		''' Raises the <see cref="ExpandedStateChanging"/> event.
		''' </summary>
		''' <param name="e">A CancelEventArgs representing the event parameters.</param>
		Protected Overridable Sub OnExpandedStateChanging(ByVal e As EventArgs)
            ' Callers must pass a CancelEventArgs. Any other EventArgs reaches handlers as
            ' Nothing. FireEvent from the Expanded setter always passes a CancelEventArgs.
            RaiseEvent ExpandedStateChanging(Me, TryCast(e, CancelEventArgs))
		End Sub
#End Region 'OnExpandedStateChanging

#Region "OnGotFocus"

		Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
			' The header is rebuilt only when a focus cue can show, which needs ShowFocus on and
			' an indicator present.
			If Me.ShowFocus AndAlso Me.ExpansionIndicator <> GroupBoxExpansionIndicator.None _
				AndAlso Not Me.UIElement Is Nothing AndAlso Not Me.UIElement.Header Is Nothing Then

				Me.UIElement.Header.DirtyChildElements(True)
			End If

			MyBase.OnGotFocus(e)
		End Sub

#End Region ' OnGotFocus

#Region "OnKeyDown"
        Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

            ' The base runs first so KeyDown handlers can set Handled and stop the toggle.
            MyBase.OnKeyDown(e)

			If e.Handled = False Then
				' Space and Enter both toggle. The toggle goes through Expanded, so
				' ExpandedStateChanging can cancel it.
				If e.KeyCode = Keys.Space OrElse e.KeyCode = Keys.Enter Then
					Me.Expanded = Not Me.Expanded
				End If
			End If
		End Sub
#End Region 'OnKeyDown

#Region "OnLostFocus"

		Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
			' Mirrors OnGotFocus so the focus cue is removed under the same conditions it was
			' added.
			If Me.ShowFocus AndAlso Me.ExpansionIndicator <> GroupBoxExpansionIndicator.None _
				AndAlso Not Me.UIElement Is Nothing AndAlso Not Me.UIElement.Header Is Nothing Then

				Me.UIElement.Header.DirtyChildElements(True)
			End If

			MyBase.OnLostFocus(e)
		End Sub

#End Region ' OnLostFocus

#Region "OnResize"
		Protected Overrides Sub OnResize(ByVal e As EventArgs)
			MyBase.OnResize(e)

			' While collapsed, any resize snaps back to the collapsed size. That assigns the same
			' size again, so the nested OnResize does not recurse further.
			If Not Me.Expanded Then
				Me.ModifyControlSize()

				' Only the dimension along the header is carried into ExpandedSize: width for a
				' horizontal header, height otherwise. For example, widening a collapsed
				' top-header box from 200 to 300 makes a later expand come back 300 wide with the
				' old height.
				If Me.HeaderIsHorizontal Then
					Me.ExpandedSize = New Size(Me.Size.Width, Me.ExpandedSize.Height)
				Else
					Me.ExpandedSize = New Size(Me.ExpandedSize.Width, Me.Size.Height)
				End If
			End If
		End Sub
#End Region 'OnResize

#Region "ProcessMnemonic"

		Protected Overrides Function ProcessMnemonic(ByVal charCode As Char) As Boolean
			' A disabled or hidden control, or one with UseMnemonic off, never consumes the key.
			If Not Me.UseMnemonic OrElse Not Me.Enabled OrElse Not Me.Visible Then
				Return False
			End If

			If IsMnemonic(charCode, Me.Text) Then


				' NOTE: It seems that in this case there is no way to determine
				'       whether the mnemonic was indeed processed, as IsMnemonic
				'       returns true as long as there's a mnemonic character found
				'       regardless if it's actually processed.
				If Me.GiveFocus() Then
					' The toggle happens only when focus actually lands here. The mnemonic is
					' reported as handled either way.
					Me.Expanded = Not Me.Expanded
				End If

				Return True
			End If

			Return False
		End Function

#End Region 'ProcessMnemonic

#Region "RefreshPanel"
		Protected Overrides Sub RefreshPanel()
			' A panel that is disposing is not invalidated.
			If Me.Panel IsNot Nothing AndAlso Not Me.Panel.Disposing Then
				Me.Panel.Invalidate()
			End If
		End Sub
#End Region 'RefreshPanel

#End Region 'Base Class Overrides

#Region "Properties"

#Region "DefaultSize"
		Protected Overrides ReadOnly Property DefaultSize() As System.Drawing.Size
			Get
				' 200 by 185 is the size of a new box before any collapse.
				Return New Size(200, 185)
			End Get
		End Property
#End Region ' DefaultSize

#End Region 'Properties

#Region "Internal Methods/Properties"

#Region "HasExpansionIndicator"
		''' <summary>
		''' For Internal Use Only.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Never)> _
		Protected Friend Overrides ReadOnly Property HasExpansionIndicator() As Boolean
			Get
				' Any value other than None counts as having an indicator, whatever its position.
				Return Me.ExpansionIndicator <> GroupBoxExpansionIndicator.None
			End Get
		End Property
#End Region 'HasExpansionIndicator

#Region "FireEvent"
		''' <summary>
		''' For Internal Use Only.
		''' </summary>
		Friend Sub FireEvent(ByVal eventId As GroupBoxEventId, ByVal args As EventArgs)
			' Event ids other than the two expansion events are ignored.
			Select Case eventId
				Case GroupBoxEventId.ExpandedStateChanged
					Me.OnExpandedStateChanged(args)

				Case GroupBoxEventId.ExpandedStateChanging
					Me.OnExpandedStateChanging(args)

			End Select

		End Sub
#End Region 'FireEvent

#Region "GiveFocus"
		''' <summary>
		''' For Internal Use Only.  When a user clicks on the <see cref="ExpansionIndicator"/> 
		''' and if the ExpanableGroupBox does not have focus, call the GiveFocus()
		''' ' method to verify that the control can have focus, the control is set
		''' ' to a tab stop and has not specifically been marked as NoFocus.
		''' </summary>
		Friend Function GiveFocus() As Boolean

			' Returns Focused rather than assuming Focus succeeded, so False also covers focus
			' being refused or moved elsewhere.
			If Me.CanFocus Then
				Me.Focus()
				Return Me.Focused
			End If

			Return False
		End Function
#End Region 'GiveFocus

#Region "ResolveHeaderAppearance"

		''' <summary>
		''' For Internal Use Only.
		''' </summary>
		Friend Overrides Sub ResolveHeaderAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

			' When the mouse is hovering over the control and HotTracking is True,
			' the HotTrackingAppearance must be the first appearance to be checked
			' for a property value.  If a property is not set then the expanded 
			' or collapsed header appearance should be checked.
			If Me.ShouldMergeHotTrackingAppearanceSettings Then
				Me.HeaderHotTrackingAppearance.MergeData(appearance, requestedProps)

				' If the hot-tracking appearance leaves ForeColor unset, SystemColors.HotTrack is
				' used. The ForeColor flag is then cleared so the expanded, collapsed and base
				' appearances cannot override it.
				If (requestedProps And AppearancePropFlags.ForeColor) <> 0 Then
					If Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
						appearance.ForeColor = SystemColors.HotTrack
						requestedProps = requestedProps And (Not AppearancePropFlags.ForeColor)
					End If
				End If

			End If

			' The state appearance merges after hot tracking, so it only fills properties still
			' requested.
			If Me.Expanded Then
				Me.HeaderExpandedAppearance.MergeData(appearance, requestedProps)
			Else
				Me.HeaderCollapsedAppearance.MergeData(appearance, requestedProps)
			End If

            ' The base header appearance has the lowest precedence.
            MyBase.ResolveHeaderAppearance(appearance, requestedProps)

        End Sub
#End Region 'ResolveHeaderAppearance

#Region "ExpansionIndicatorCollapsedResolved"
		Friend ReadOnly Property ExpansionIndicatorCollapsedResolved() As Image
			Get
				' A custom image always wins over the default image.
				If Me.ExpansionIndicatorCollapsed IsNot Nothing Then
					Return Me.ExpansionIndicatorCollapsed
				End If

				' A view style with no default image, or a missing resource, leaves the default as
				' Nothing. In that case the load is retried on every read.
				If Me.expansionIndicatorCollapsedDefault Is Nothing Then
					Me.LoadDefaultCollapsedExpansionIndicatorImage()
				End If

				Return Me.expansionIndicatorCollapsedDefault
			End Get
		End Property
#End Region 'ExpansionIndicatorCollapsedResolved

#Region "ExpansionIndicatorExpandedResolved"
		Friend ReadOnly Property ExpansionIndicatorExpandedResolved() As Image
			Get
				If Me.ExpansionIndicatorExpanded IsNot Nothing Then
					Return Me.ExpansionIndicatorExpanded
				End If

				If Me.expansionIndicatorExpandedDefault Is Nothing Then
					Me.LoadDefaultExpandedExpansionIndicatorImage()
				End If

				Return Me.expansionIndicatorExpandedDefault
			End Get
		End Property
#End Region 'ExpansionIndicatorExpandedResolved

#Region "ExpansionIndicatorImage"
		Friend ReadOnly Property ExpansionIndicatorImage() As Image
			Get
				Dim isExpanded As Boolean

				' While a buffered Expanded value is pending, the image follows that value instead
				' of the current state.
				If Me.isExpandedWhileInitializing <> 0 Then
					isExpanded = Me.isExpandedWhileInitializing = DefaultableBoolean.True
				Else
					isExpanded = Me.Expanded
				End If

				If Not isExpanded Then
					Return Me.ExpansionIndicatorCollapsedResolved
				Else
					Return Me.ExpansionIndicatorExpandedResolved
				End If
			End Get
		End Property
#End Region 'ExpansionIndicatorImage

#Region "ExpansionIndicatorImageIsCustom"
		Friend ReadOnly Property ExpansionIndicatorImageIsCustom() As Boolean
			Get
				If Me.Expanded Then
					Return Me.ExpansionIndicatorExpanded IsNot Nothing
				Else
					Return Me.ExpansionIndicatorCollapsed IsNot Nothing
				End If
			End Get
		End Property
#End Region ' ExpansionIndicatorImageIsCustom

#Region "ExpansionIndicatorUsesEmbeddedChevronBitmap"
		Friend ReadOnly Property ExpansionIndicatorUsesEmbeddedChevronBitmap() As Boolean
			Get
				' The chevron is used for VisualStudio2005, and for Office2003 only when no XP
				' theme is active. It is never used when the current state has a custom image.
				Return Not Me.ExpansionIndicatorImageIsCustom AndAlso _
					(Me.ViewStyle = GroupBoxViewStyle.VisualStudio2005 OrElse _
					(Me.ViewStyle = Infragistics.Win.Misc.GroupBoxViewStyle.Office2003 AndAlso Not XPThemes.IsThemeActive))
			End Get
		End Property
#End Region ' ExpansionIndicatorUsesEmbeddedChevronBitmap

#End Region 'Internal Methods/Properties

#Region "Private Methods/Properties"

#Region "CreateControlContainer"
		Private Sub CreateContainerControl()
			' Reuses an existing panel, for example one already added during initialization, so a
			' second one is not added. The first match wins.
			For Each ctrl As Control In Me.Controls
				If TypeOf ctrl Is UltraExpandableGroupBoxPanel Then
					Me._panel = TryCast(ctrl, UltraExpandableGroupBoxPanel)
					Exit Sub
				End If
			Next

			' In the designer the panel is created through the host so it is a sited component.
			' Outside the designer it is a plain instance.
			Dim designer As IDesignerHost = TryCast(Me.GetService(GetType(IDesignerHost)), IDesignerHost)
			If designer IsNot Nothing Then
				Me._panel = TryCast(designer.CreateComponent(GetType(UltraExpandableGroupBoxPanel)), UltraExpandableGroupBoxPanel)
			Else
				Me._panel = New UltraExpandableGroupBoxPanel()
			End If

			' If the host returns something other than a panel, _panel is Nothing and no panel is
			' added.
			If Me._panel IsNot Nothing Then
				Me.Controls.Add(Me._panel)
				' Docked to Fill after being added, so it covers the client area while expanded.
				Me._panel.Dock = DockStyle.Fill
			End If
		End Sub
#End Region 'CreateControlContainer

#Region "LoadDefaultCollapsedExpansionIndicatorImage"
		Private Sub LoadDefaultCollapsedExpansionIndicatorImage()
			Dim imageName As String = Nothing

			' Plus/minus images exist only for Office2000 and Default. Other non-chevron view
			' styles get no default image.
			If Me.ExpansionIndicatorUsesEmbeddedChevronBitmap Then
				imageName = "GroupBox.ExpansionIndicator_Chevron.bmp"
            ElseIf Me.ViewStyle = Infragistics.Win.Misc.GroupBoxViewStyle.Office2000 _
                OrElse Me.ViewStyle = Infragistics.Win.Misc.GroupBoxViewStyle.Default Then
                imageName = "GroupBox.ExpansionIndicator_Plus.bmp"
            End If

            If imageName IsNot Nothing Then
                ' The stream is not closed, because Image.FromStream needs its stream for the life
                ' of the image.
                Dim s As Stream = GetType(UltraExpandableGroupBox).Module.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "GroupBox." & imageName)

                Dim indicatorImage As Image = Nothing
                If s IsNot Nothing Then
                    indicatorImage = Image.FromStream(s)
                End If

                Me.expansionIndicatorCollapsedDefault = indicatorImage
            End If
        End Sub
#End Region 'LoadDefaultCollapsedExpansionIndicatorImage

#Region "LoadDefaultExpandedExpansionIndicatorImage"
		Private Sub LoadDefaultExpandedExpansionIndicatorImage()
			Dim imageName As String = Nothing

			' Minus/plus choice follows the same view-style rules as the collapsed image.
			If Me.ExpansionIndicatorUsesEmbeddedChevronBitmap Then
				imageName = "GroupBox.ExpansionIndicator_Chevron.bmp"
            ElseIf Me.ViewStyle = Infragistics.Win.Misc.GroupBoxViewStyle.Office2000 _
                OrElse Me.ViewStyle = Infragistics.Win.Misc.GroupBoxViewStyle.Default Then
                imageName = "GroupBox.ExpansionIndicator_Minus.bmp"
            End If

            If imageName IsNot Nothing Then
                ' The stream is not closed, because Image.FromStream needs its stream for the life
                ' of the image.
                Dim s As Stream = GetType(UltraExpandableGroupBox).Module.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "GroupBox." & imageName)

                Dim indicatorImage As Image = Nothing
                If s IsNot Nothing Then
                    indicatorImage = Image.FromStream(s)
                End If

                ' The expanded chevron is the collapsed chevron turned 180 degrees. Plus/minus
                ' images are used as loaded.
                Dim rotate As Boolean = indicatorImage IsNot Nothing AndAlso Me.ExpansionIndicatorUsesEmbeddedChevronBitmap

                If rotate Then

                    Using bmp As New Bitmap(indicatorImage)
                        bmp.RotateFlip(RotateFlipType.Rotate180FlipNone)

                        ' A clone is taken so the rotated image outlives the Using block that
                        ' disposes bmp.
                        indicatorImage = TryCast(bmp.Clone, Image)
                    End Using
                End If

                Me.expansionIndicatorExpandedDefault = indicatorImage
            End If
        End Sub
#End Region ' LoadDefaultExpandedExpansionIndicatorImage

#Region "ModifyControlSize"
		Private Sub ModifyControlSize()
			Dim newSize As Size = Size.Empty

			If Me.Expanded Then
				' Expanding restores ExpandedSize exactly, including Size.Empty if nothing was
				' ever recorded.
				newSize = Me.ExpandedSize
			Else
				' We need to verify the UIElement tree to get the minimum size property
				' of both the Header and ClientArea Elements.
				Me.ControlUIElement.DirtyChildElements(False)
				Me.ControlUIElement.VerifyChildElements(True)

				Dim newHeight As Integer = Me.Size.Height
				Dim newWidth As Integer = Me.Size.Width

				' Only the dimension across the header shrinks. The other dimension keeps the
				' current size.
				If Me.HeaderIsHorizontal Then
					' Set the new height, the the element rect will dictate which is
					' larger - header or client area
					newHeight = Me.UIElement.Header.Rect.Height

					' Example: a header 20 high, a border width of 2 and an offset of 3 give 20 +
					' 2*2 + 3*2 = 30 inside the border. Outside the border the same values give 20
					' + 2 + 3 = 25, and with neither they give 20 + 4 = 24.
					If Me.HeaderIsInsideBorder Then
						newHeight += Me.BorderWidth * 2 + Me.HeaderInsideBorderOffset * 2

					ElseIf Me.HeaderIsOutsideBorder Then
						newHeight += Me.BorderWidth + Me.HeaderOutsideBorderOffset
					Else
						newHeight += Me.BorderWidth * 2
					End If
				Else
					' Set the new width, the the element rect will dictate which is
					' larger - header or client area
					newWidth = Me.UIElement.Header.Rect.Width

					' Same sums as the horizontal case, applied to the header width.
					If Me.HeaderIsInsideBorder Then
						newWidth += Me.BorderWidth * 2 + Me.HeaderInsideBorderOffset * 2

					ElseIf Me.HeaderIsOutsideBorder Then
						newWidth += Me.BorderWidth + Me.HeaderOutsideBorderOffset
					Else
						newWidth += Me.BorderWidth * 2
					End If
				End If

				newSize = New Size(newWidth, newHeight)

			End If

			' Set through the property descriptor rather than Me.Size, so a sited component's
			' change service records the new size.
			TypeDescriptor.GetProperties(Me)("Size").SetValue(Me, newSize)
		End Sub
#End Region 'ModifyControlSize

#Region "SetExpandedStateOnceControlIsCreatedAndInitialized"
		Private Sub SetExpandedStateOnceControlIsCreatedAndInitialized()
			If Me.Created AndAlso Not Me.IsInitializing AndAlso Me.isExpandedWhileInitializing <> 0 Then
				' Runs the full setter, with events, resize and layout, while the buffered value
				' is still set. That keeps ExpandedSize from being overwritten.
				Me.Expanded = (Me.isExpandedWhileInitializing = DefaultableBoolean.True)
				' Forces the field to the buffered value even if an ExpandedStateChanging handler
				' cancelled the change.
				Me._expanded = (Me.isExpandedWhileInitializing = DefaultableBoolean.True)
				' Cleared last, so the indicator image follows the buffered value until this
				' point.
				Me.isExpandedWhileInitializing = DefaultableBoolean.Default
			End If
		End Sub
#End Region 'SetExpandedStateOnceControlIsCreatedAndInitialized

#Region "SetPanelVisibility"
		Private Sub SetPanelVisibility(ByVal makeVisible As Boolean)
			' Without a panel (before CreateContainerControl), changing state only resizes the
			' box.
			If Me.Panel Is Nothing Then
				Exit Sub
			End If

			If Not Me.IsDesignMode Then
				Me.Panel.Visible = makeVisible
				Me.Panel.Dock = DockStyle.Fill
			Else
				' At design time Visible is set through the property descriptor so the designer
				' records the value.
				Dim visibleProperty As PropertyDescriptor = TypeDescriptor.GetProperties(Me.Panel)("Visible")

				If makeVisible Then
					visibleProperty.SetValue(Me.Panel, True)
					Me.Panel.Dock = DockStyle.Fill
				Else
					visibleProperty.SetValue(Me.Panel, False)

					' At design time the collapsed panel is also undocked and parked at (-10000,
					' -10000), away from the collapsed bounds. Expanding re-docks it to Fill.
					Me.Panel.Location = New Point(-10000, -10000)
					Me.Panel.Dock = DockStyle.None
				End If

			End If

		End Sub
#End Region 'SetPanelVisibility

#Region "ShouldMergeHotTrackingAppearanceSettings"
		Private ReadOnly Property ShouldMergeHotTrackingAppearanceSettings() As Boolean
			Get
				' Never in design mode. Otherwise hot tracking is on only while the current mouse
				' position is inside the header element.
				Return Not Me.DesignMode AndAlso Me.HotTracking AndAlso Me.UIElement IsNot Nothing _
					AndAlso Me.UIElement.Header IsNot Nothing AndAlso Me.UIElement.Header.Contains(Me.PointToClient(MousePosition))
			End Get
		End Property

#End Region 'ShouldMergeHotTrackingAppearanceSettings

#End Region 'Private Methods/Properties

#Region "About"
		' Design-time licensing
		<ParenthesizePropertyName(True), _
		Editor(GetType(AboutDialogEditor), GetType(UITypeEditor)), _
		MergableProperty(False), _
		EditorBrowsable(EditorBrowsableState.Never), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		DesignOnly(True), _
		LocalizedDescription("LD_UltraGroupBox_P_About"), _
		LocalizedCategory("LC_Design")> _
		Public ReadOnly Property About() As Object
			Get
				' Always Nothing. The property exists only for the About editor in the designer.
				Return Nothing
			End Get
		End Property
#End Region ' About

#Region "IUltraLicensedComponent"
		Private ReadOnly Property IUltraLicensedComponent_License() As UltraLicense Implements IUltraLicensedComponent.License
			Get
				Return Me.license
			End Get
		End Property
#End Region ' IUltraLicensedComponent

        Protected Overrides Function CreateAccessibilityInstance() As System.Windows.Forms.AccessibleObject
            Return New UltraExpandableGroupBox.ExpandableGroupBoxAccessibleObject(Me)
        End Function

#Region "ExpandableGroupBoxAccessibleObject Class"

#Region "ExpandableGroupBoxAccessibleObject"

		''' <summary>
		''' Accessible object for a <see cref="UltraExpandableGroupBox"/> object.
		''' </summary>
		Protected Class ExpandableGroupBoxAccessibleObject : Inherits UltraGroupBox.GroupBoxAccessibleObject

            Private expandableGroupBox As UltraExpandableGroupBox

#Region "Infragistics Code"

            ''' <summary>
            ''' Creates an instance of <see cref="ExpandableGroupBoxAccessibleObject"/>.
            ''' </summary>
            ''' <param name="expandableGroupBox"><see cref="UltraExpandableGroupBox"/> object for which the accessible object is being created.</param>
            Public Sub New(ByVal expandableGroupBox As UltraExpandableGroupBox)
                MyBase.New(expandableGroupBox)

                Me.expandableGroupBox = expandableGroupBox
            End Sub


            ''' <summary>
            ''' Specifies the default action of the control.
            ''' </summary>
            Public Overrides ReadOnly Property DefaultAction() As String
                Get
                    ' Names the action a default action would perform: Collapse while expanded,
                    ' Expand while collapsed.
                    If Me.expandableGroupBox.Expanded Then
                        Return SR.GetString("UltraExpandableGroupBox_DefaultAction_Collapse")
                    Else
                        Return SR.GetString("UltraExpandableGroupBox_DefaultAction_Expand")
                    End If
                End Get
            End Property

            ''' <summary> 
            ''' Performs the default action for accessible objects.
            ''' </summary>
            Public Overrides Sub DoDefaultAction()
                ' Goes through the Expanded setter, so ExpandedStateChanging can cancel an
                ' accessibility toggle.
                Me.expandableGroupBox.Expanded = Not Me.expandableGroupBox.Expanded
            End Sub

#End Region ' Infragistics Code

        End Class

#End Region 'ExpandableGroupBoxAccessibleObject

#End Region 'ExpandableGroupBoxAccessibleObject Class

    End Class
End Namespace
