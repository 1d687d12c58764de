' Provides a component that lays out controls with a grid-bag layout manager and gives each
' control a GridBagConstraint through the designer's extender property. Each control's constraint
' lives on its ControlLayoutItem, and the component subscribes to that constraint's
' SubObjectPropChanged event so that any constraint edit triggers a new layout. CacheConstraint
' and RemoveCachedConstraint keep that subscription paired with the item's current constraint,
' dropping it when the constraint is replaced or the item is removed.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports Infragistics.Win.Layout
Imports System.Drawing
Imports System.Drawing.Design
Imports Infragistics.Win
Imports Infragistics.Shared

Namespace Infragistics.Win.Misc
	<ToolboxBitmap(GetType(UltraGridBagLayoutManager), "Layout.UltraGridBagLayoutManager.bmp"), _
	 ProvideProperty("GridBagConstraint", GetType(Control))> _
	Public Class UltraGridBagLayoutManager
		Inherits ControlLayoutManagerBase
		Implements IUltraLicensedComponent

		#Region "Constructors"

		Public Sub New()
			' Chains to the container overload with no container.
			Me.New(Nothing)
		End Sub

		Private license As UltraLicense = Nothing

		Public Sub New(ByVal container As IContainer)
			MyBase.New(container)
			Try
				' A FileNotFoundException during license validation is swallowed, leaving license
				' as Nothing instead of failing construction.
				license = TryCast(System.ComponentModel.LicenseManager.Validate(GetType(UltraGridBagLayoutManager), Me), UltraLicense)
			Catch ex As System.IO.FileNotFoundException
			End Try
		End Sub

		#End Region

		#Region "Properties"

#Region "GridBagLayoutManager"

		Private ReadOnly Property GridBagLayoutManager() As Infragistics.Win.Layout.GridBagLayoutManager
			Get
				' TryCast yields Nothing if LayoutManager is not a GridBagLayoutManager;
				' CreateLayoutManager below supplies one, which the property setters rely on.
				Return TryCast(Me.LayoutManager, Infragistics.Win.Layout.GridBagLayoutManager)
			End Get
		End Property

#End Region

#Region "ExpandToFitWidth"

		<LocalizedCategory("LC_Layout"), _
		 LocalizedDescription("LD_UltraGridBagLayoutManager_P_ExpandToFitWidth"), _
		 System.ComponentModel.DefaultValue(False)> _
		Public Property ExpandToFitWidth() As Boolean
			Get
				Return Me.GridBagLayoutManager.ExpandToFitWidth
			End Get
			Set(ByVal Value As Boolean)
				' The value is pushed to the inner manager first, then layout is forced, then the
				' change is announced, so listeners see the new arrangement.
				Me.GridBagLayoutManager.ExpandToFitWidth = Value
				Me.PerformLayout(True)
				Me.NotifyPropChange(ControlLayoutManagerPropertyIds.ExpandToFitWidth)
			End Set
		End Property

#End Region

#Region "ExpandToFitHeight"

		<LocalizedCategory("LC_Layout"), _
		 LocalizedDescription("LD_UltraGridBagLayoutManager_P_ExpandToFitHeight"), _
		 System.ComponentModel.DefaultValue(False)> _
		Public Property ExpandToFitHeight() As Boolean
			Get
				Return Me.GridBagLayoutManager.ExpandToFitHeight
			End Get
			Set(ByVal Value As Boolean)
				Me.GridBagLayoutManager.ExpandToFitHeight = Value
				Me.PerformLayout(True)
				Me.NotifyPropChange(ControlLayoutManagerPropertyIds.ExpandToFitHeight)
			End Set
		End Property

#End Region

		#End Region

		#Region "Methods"

#Region "Private Methods"

		''' <summary>
		''' Detaches this component from the item's current constraint; it does nothing when the
		''' item or its constraint is Nothing or not a GridBagConstraint.
		''' </summary>
		Private Sub RemoveCachedConstraint(ByVal layoutItem As ControlLayoutItem)
			If layoutItem IsNot Nothing AndAlso _
				layoutItem.Constraint IsNot Nothing Then
				Dim constraint As GridBagConstraint = TryCast(layoutItem.Constraint, GridBagConstraint)

				If constraint IsNot Nothing Then
					RemoveHandler constraint.SubObjectPropChanged, AddressOf Me.SubObjectPropChangeHandler
				End If
			End If
		End Sub

		Private Sub CacheConstraint(ByVal cli As ControlLayoutItem, ByVal [constraint] As GridBagConstraint)
			' Unhooking the old constraint first means a replaced constraint no longer triggers
			' layouts, and setting the same constraint twice still leaves a single subscription.
			Me.RemoveCachedConstraint(cli)

			cli.Constraint = constraint

			If constraint IsNot Nothing Then
				AddHandler constraint.SubObjectPropChanged, AddressOf Me.SubObjectPropChangeHandler
			End If
		End Sub

#End Region

		<LocalizedCategory("LC_Layout"), _
		 LocalizedDescription("LD_UltraGridBagLayoutManager_P_GridBagConstraint")> _
		Public Function GetGridBagConstraint(ByVal [control] As Control) As GridBagConstraint
			' Passing False avoids creating an item, so a control the manager does not know
			' returns Nothing.
			Dim cli As ControlLayoutItem = Me.GetControlLayoutItem([control], False)

			If cli IsNot Nothing Then
				Return TryCast(cli.Constraint, GridBagConstraint)
			End If

			Return Nothing
		End Function

		<LocalizedCategory("LC_Layout")> _
		Public Sub SetGridBagConstraint(ByVal [control] As Control, ByVal [constraint] As GridBagConstraint)
			' Passing True creates the item when needed, so setting a constraint registers the
			' control.
			Dim cli As ControlLayoutItem = Me.GetControlLayoutItem([control], True)

			Me.CacheConstraint(cli, [constraint])

			' The layout manager is told of the new constraint only when it already holds the
			' item; otherwise the cached constraint on the item is all that changes.
			If Me.LayoutManager.LayoutItems.Contains(cli) Then
				Me.LayoutManager.LayoutItems.SetConstraint(cli, cli.Constraint)
			End If
		End Sub

		<EditorBrowsable(EditorBrowsableState.Never)> _
		Public Function ShouldSerializeGridBagConstraint(ByVal [control] As Control) As Boolean
			Dim gbc As GridBagConstraint = Me.GetGridBagConstraint([control])

			' Serialized only when a constraint exists and reports non-default values.
			Return gbc IsNot Nothing AndAlso gbc.ShouldSerialize()
		End Function

		Public Sub ResetGridBagConstraint(ByVal [control] As Control)
			Dim gbc As GridBagConstraint = Me.GetGridBagConstraint([control])

			If gbc IsNot Nothing Then
				gbc.Reset()
			End If
		End Sub

		Protected Overrides Function CreateLayoutManager() As LayoutManagerBase
			Return New Infragistics.Win.Layout.GridBagLayoutManager()
		End Function

		Protected Overrides Sub InitializeConstraint(ByVal cli As ControlLayoutItem)
			' An existing GridBagConstraint is kept, so constraints already assigned survive
			' initialization.
			If TypeOf cli.Constraint Is GridBagConstraint Then
				Return
			End If

			Me.CacheConstraint(cli, New GridBagConstraint())
		End Sub

		Protected Overrides Sub OnSubObjectPropChanged(ByVal propChangeInfo As PropChangeInfo)
			If TypeOf propChangeInfo.Source Is GridBagConstraint Then

				' Constraint changes made during initialization are ignored here; only
				' LayoutPropertyIds changes trigger work.
				If Me.IsInitializing = False AndAlso _
					TypeOf propChangeInfo.PropId Is LayoutPropertyIds Then

					Dim propId As LayoutPropertyIds = CType(propChangeInfo.PropId, LayoutPropertyIds)
					Dim gbc As GridBagConstraint = TryCast(propChangeInfo.Source, GridBagConstraint)

					' If the Fill property changed update the preferred size too
					' so that subsequent operations like Resize work as expected
					'
					If propId = LayoutPropertyIds.Fill AndAlso gbc IsNot Nothing Then
						' Every item sharing this constraint whose preferred size is not
						' serialized gets its control's current size as the preferred size, e.g. a
						' 100x20 control keeps 100x20 as its base after Fill changes.
						For Each item As ILayoutItem In Me.LayoutManager.LayoutItems
							Dim cliControl As ControlLayoutItem = TryCast(item, ControlLayoutItem)

							If cliControl IsNot Nothing AndAlso _
								cliControl.Constraint Is gbc AndAlso _
								cliControl.ShouldSerializePreferredSize() = False Then
								cliControl.PreferredSize = cliControl.Control.Size
							End If
						Next
					End If

					' Runs after the preferred sizes are captured, so the layout uses them.
					Me.PerformLayout(True, True)
				End If
			Else
				' Changes from sources other than a GridBagConstraint are left to the base class.
				MyBase.OnSubObjectPropChanged(propChangeInfo)
			End If
		End Sub

		Protected Overrides Sub OnControlLayoutItemRemoved(ByVal layoutItem As ControlLayoutItem)
			' The constraint handler is removed before the base class handles the removal, so a
			' removed item's constraint no longer triggers layouts.
			Me.RemoveCachedConstraint(layoutItem)

			MyBase.OnControlLayoutItemRemoved(layoutItem)
		End Sub

		#End Region

		#Region "Design Time related code"

#Region "About property (Win Forms deginer)"

		<LocalizedDescription("LD_UltraPopupControlContainer_P_About"), LocalizedCategory("LC_Design"), EditorAttribute(GetType(AboutDialogEditor), GetType(UITypeEditor)), ParenthesizePropertyName(True), MergableProperty(False), DesignOnly(True), EditorBrowsableAttribute(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property About() As Object
			Get
				' Always Nothing; the attributes give the designer an About entry that opens
				' AboutDialogEditor.
				Return Nothing
			End Get
		End Property

#End Region

		#End Region

		Private ReadOnly Property IUltraLicensedComponent_License() As UltraLicense Implements IUltraLicensedComponent.License
			Get
				Return Me.license
			End Get
		End Property
	End Class ' UltraGridBagLayoutManager
End Namespace
