#Region "Imports"

Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Design

Imports Infragistics.Shared
Imports Infragistics.Win.Layout

#End Region

Namespace Infragistics.Win.Misc

#Region "UltraFlowLayoutManager"
	''' <summary>
	''' A layout manager that controls designates control-in-control scenarios and positions/resizes the constlayout items
	''' automatically based on the parent constlayout item of the constlayout item.
	''' </summary>
	<ToolboxBitmapAttribute(GetType(UltraFlowLayoutManager), "Layout.UltraFlowLayoutManager.bmp")> _
	Public Class UltraFlowLayoutManager
		Inherits ControlLayoutManagerBase
		Implements IUltraLicensedComponent

#Region "DefaultValues"
		''' <summary>
		''' These values feed the DefaultValue attributes. The designer skips serializing a property
		''' equal to its default, so each must match the value FlowLayoutManager starts with.
		''' </summary>
		Private Const HorizontalGapDefault As Integer = 5
		Private Const VerticalGapDefault As Integer = 5
		Private Const AlignmentDefault As FlowLayoutAlignment = FlowLayoutAlignment.Center
		Private Const WrapItemsDefault As Boolean = True
#End Region

#Region "Constructor"
		''' <summary>
		''' Creates an instance of UltraFlowLayoutManager.
		''' </summary>
		Public Sub New()
			Me.New(Nothing)
		End Sub

        Private componentLicense As UltraLicense = Nothing

        ''' <summary>
        ''' Creates an instance of UltraFlowLayoutManager.
        ''' </summary>
        Public Sub New(ByVal container As System.ComponentModel.IContainer)
            MyBase.New(container)
            ' A missing license file is ignored and componentLicense stays Nothing. Any other
            ' exception from Validate escapes the constructor.
            Try
                componentLicense = TryCast(LicenseManager.Validate(GetType(UltraFlowLayoutManager), Me), UltraLicense)
            Catch ex As System.IO.FileNotFoundException
            End Try
        End Sub

#End Region

#Region "Private/Internal Members"
		''' <summary>
		''' Returns the FlowLayoutManager associated with this component.
		''' </summary>
		Private ReadOnly Property FlowLayoutManager() As Infragistics.Win.Layout.FlowLayoutManager
			Get
				' The properties below use this without a Nothing check, relying on
				' CreateLayoutManager returning a FlowLayoutManager.
				Return TryCast(Me.LayoutManager, Infragistics.Win.Layout.FlowLayoutManager)
			End Get
		End Property

#End Region

#Region "Base Class Overrides"

#Region "Orientation"
		''' <summary>
		''' Determines if this FlowLayoutManager will stack its items in a horizontal or vertical direction. 
		''' </summary>
		<LocalizedCategory("LC_Layout")> _
		<LocalizedDescription("LD_UltraFlowLayoutManager_P_Orientation")> _
		<DefaultValue(System.Windows.Forms.Orientation.Horizontal)> _
		Public Shadows Property Orientation() As System.Windows.Forms.Orientation
			Get
				' This property shadows the base Orientation, so code typed as
				' ControlLayoutManagerBase does not reach it.
				If Me.FlowLayoutManager.Vertical Then
					Return System.Windows.Forms.Orientation.Vertical
				Else
					Return System.Windows.Forms.Orientation.Horizontal
				End If
			End Get
			Set(ByVal value As System.Windows.Forms.Orientation)
				' Any value other than Vertical, including an undefined one, gives horizontal
				' flow.
				If value = System.Windows.Forms.Orientation.Vertical Then
					Me.FlowLayoutManager.Vertical = True
				Else
					Me.FlowLayoutManager.Vertical = False
				End If
				' Layout is redone before NotifyPropChange, so listeners see the rearranged
				' result. The other setters keep the same order.
				Me.PerformLayout(True)

				NotifyPropChange(ControlLayoutManagerPropertyIds.Orientation)
			End Set
		End Property

#End Region ' Orientation

#Region "HorizontalGap"

		''' <summary>
		''' Horizontal gap between the constlayout items for this layout manager.
		''' </summary>
		<LocalizedCategory("LC_Layout")> _
		<LocalizedDescription("LD_UltraFlowLayoutManager_P_HorizontalGap")> _
		<DefaultValue(HorizontalGapDefault)> _
		Public Property HorizontalGap() As Integer
			Get
				Return Me.FlowLayoutManager.HorizontalGap
			End Get
			Set(ByVal value As Integer)
				' No range check is made here; the value goes straight to FlowLayoutManager.
				Me.FlowLayoutManager.HorizontalGap = value
				Me.PerformLayout(True)

				Me.NotifyPropChange(ControlLayoutManagerPropertyIds.HorizontalGap)
			End Set
		End Property

#End Region ' HorizontalGap

#Region "VerticalGap"
		''' <summary>
		''' Vertical gap between constlayout items for this layout manager.
		''' </summary>
		<DefaultValue(VerticalGapDefault)> _
		<LocalizedCategory("LC_Layout")> _
		<LocalizedDescription("LD_UltraFlowLayoutManager_P_VerticalGap")> _
		Public Property VerticalGap() As Integer
			Get
				Return Me.FlowLayoutManager.VerticalGap
			End Get
			Set(ByVal value As Integer)
				Me.FlowLayoutManager.VerticalGap = value
				Me.PerformLayout(True)

				Me.NotifyPropChange(ControlLayoutManagerPropertyIds.VerticalGap)
			End Set
		End Property

#End Region ' VerticalGap

#Region "Alignment"
		''' <summary>
		''' Aligment of the constlayout items for this layout manager.
		''' </summary>
		<LocalizedCategory("LC_Layout")> _
		<LocalizedDescription("LD_UltraFlowLayoutManager_P_Alignment")> _
		<DefaultValue(AlignmentDefault)> _
		Public Property Alignment() As FlowLayoutAlignment
			Get
				Return Me.FlowLayoutManager.Alignment
			End Get
			Set(ByVal value As FlowLayoutAlignment)
				Me.FlowLayoutManager.Alignment = value
				Me.PerformLayout(True)

				Me.NotifyPropChange(ControlLayoutManagerPropertyIds.Alignment)
			End Set
		End Property

#End Region ' Alignment

#Region "WrapItems"

		''' <summary>
		''' Determines whether the constlayout items should wrap when there is not enough space available.
		''' </summary>
		<LocalizedCategory("LC_Layout")> _
		<LocalizedDescription("LD_UltraFlowLayoutManager_P_WrapItems")> _
		<DefaultValue(WrapItemsDefault)> _
		Public Property WrapItems() As Boolean
			Get
				Return Me.FlowLayoutManager.WrapItems
			End Get
			Set(ByVal value As Boolean)
				Me.FlowLayoutManager.WrapItems = value
				Me.PerformLayout(True)

				Me.NotifyPropChange(ControlLayoutManagerPropertyIds.WrapItems)
			End Set
		End Property

#End Region ' WrapItems

#End Region ' Base Class Overrides

#Region "Methods"

#Region "Base Class Overrides"

#Region "CreateLayoutManager"
		''' <summary>
		''' Creates a new instance of UltraFlowLayoutManager's layout manager.
		''' </summary>
		''' <returns>New flow layout manager.</returns>
		Protected Overrides Function CreateLayoutManager() As LayoutManagerBase
			' This must stay a FlowLayoutManager, because the FlowLayoutManager property casts to
			' that type and the accessors dereference the result.
			Return New Infragistics.Win.Layout.FlowLayoutManager()
		End Function
#End Region ' CreateLayoutManager

#Region "InitializeConstraint"
		''' <summary>
		''' UltraFlowLayoutManager does not support constraints
		''' </summary>
		Protected Overrides Sub InitializeConstraint(ByVal cli As ControlLayoutItem)
			' a constraint does not need to be set for the control layout item for this 
			' layout manager
		End Sub
#End Region ' InitializeConstraint

#End Region ' Base Class Overrides

#End Region ' Methods

#Region "IUltraLicensedComponent Implementation"

		<LocalizedCategory("LC_Design")> _
		<LocalizedDescription("LD_UltraPopupControlContainer_P_About")> _
		<Editor(GetType(AboutDialogEditor), GetType(UITypeEditor))> _
		<EditorBrowsable(EditorBrowsableState.Never)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		<ParenthesizePropertyName(True)> _
		<MergableProperty(False)> _
		<DesignOnly(True)> _
		Public ReadOnly Property About() As Object
			Get
				' The property exists only for its About editor in the property grid. It holds no
				' value, is not serialized and is hidden from code completion.
				Return Nothing
			End Get
		End Property

		''' <summary>
		''' This is private, so the license is reached only through IUltraLicensedComponent.
		''' </summary>
		Private ReadOnly Property License() As UltraLicense Implements IUltraLicensedComponent.License
			Get
				Return Me.componentLicense
			End Get
		End Property


#End Region ' IUltraLicensedComponent Implementation

	End Class
#End Region ' UltraFlowLayoutManager

End Namespace
