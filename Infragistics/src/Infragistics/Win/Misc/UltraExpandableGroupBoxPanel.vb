Imports System.Drawing
Imports System.ComponentModel

Namespace Infragistics.Win.Misc
	''' <summary>
	''' Child control that contains the items in the expandable groupbox
	''' </summary>
	''' <remarks>
	''' <para class="body">Items should be docked within this panel if you wish
	''' to preserve docking during expanding/collapsing.
	''' </para>
	''' </remarks>
	''' <seealso cref="UltraExpandableGroupBox.Expanded"/>
	''' <seealso cref="UltraExpandableGroupBox.Panel"/>
	<ToolboxItem(False)> _
	<DesignerAttribute(GetType(Infragistics.Win.Misc.Design.UltraExpandableGroupBoxPanelDesigner))> _
	Public Class UltraExpandableGroupBoxPanel
		Inherits Infragistics.Win.IGPanel
		Public Sub New()
			MyBase.New()

			MyBase.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
			MyBase.SetStyle(ControlStyles.UserPaint, True)
			MyBase.SetStyle(ControlStyles.ResizeRedraw, True)
			MyBase.SetStyle(ControlStyles.DoubleBuffer, True)
		End Sub

		''' <summary>
		''' Returns Nothing when the panel's direct parent is not an UltraExpandableGroupBox.
		''' </summary>
		Private ReadOnly Property ExpandableGroupBox() As UltraExpandableGroupBox
			Get
				Return TryCast(Me.Parent, UltraExpandableGroupBox)
			End Get
		End Property


#Region "Unused Properties"

		''' <summary>
		''' Use UltraGroupBox instead of panel.
		''' </summary>
		''' <seealso cref="UltraExpandableGroupBox"/>
		<Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
		Public Overrides Property Anchor() As System.Windows.Forms.AnchorStyles
			Get
				' These overrides only hide members from the property grid and the editor. Values
				' still go through to the base. BackColor and BackgroundImage are also not
				' serialized.
				Return MyBase.Anchor
			End Get
			Set(ByVal Value As System.Windows.Forms.AnchorStyles)
				MyBase.Anchor = Value
			End Set
		End Property

		''' <summary>
		''' Use UltraGroupBox instead of panel.
		''' </summary>
		''' <seealso cref="UltraExpandableGroupBox"/>
		<Browsable(False), EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Overrides Property BackColor() As System.Drawing.Color
			Get
				Return MyBase.BackColor
			End Get
			Set(ByVal Value As System.Drawing.Color)
				MyBase.BackColor = Value
			End Set
		End Property


		''' <summary>
		''' Use UltraGroupBox instead of panel.
		''' </summary>
		''' <seealso cref="UltraExpandableGroupBox"/>
		<Browsable(False), EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Overrides Property BackgroundImage() As System.Drawing.Image
			Get
				Return MyBase.BackgroundImage
			End Get
			Set(ByVal Value As System.Drawing.Image)
				MyBase.BackgroundImage = Value
			End Set
		End Property

		''' <summary>
		''' Use UltraGroupBox instead of panel.
		''' </summary>
		''' <seealso cref="UltraExpandableGroupBox"/>
		<Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
		Public Overrides Property Dock() As System.Windows.Forms.DockStyle
			Get
				Return MyBase.Dock
			End Get
			Set(ByVal Value As System.Windows.Forms.DockStyle)
				MyBase.Dock = Value
			End Set
		End Property

		''' <summary>
		''' Use UltraGroupBox instead of panel.
		''' </summary>
		''' <seealso cref="UltraExpandableGroupBox"/>
		<Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
		Public Shadows ReadOnly Property DockPadding() As System.Windows.Forms.ScrollableControl.DockPaddingEdges
			Get
				Return MyBase.DockPadding
			End Get
		End Property

		''' <summary>
		''' Use UltraGroupBox instead of panel.
		''' </summary>
		''' <seealso cref="UltraExpandableGroupBox"/>
		<Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
		Public Overrides Property Font() As System.Drawing.Font
			Get
				Return MyBase.Font
			End Get
			Set(ByVal Value As System.Drawing.Font)
				MyBase.Font = Value
			End Set
		End Property


		''' <summary>
		''' Use UltraGroupBox instead of panel.
		''' </summary>
		''' <seealso cref="UltraExpandableGroupBox"/>
		<Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
		Public Overrides Property ForeColor() As System.Drawing.Color
			Get
				Return MyBase.ForeColor
			End Get
			Set(ByVal Value As System.Drawing.Color)
				MyBase.ForeColor = Value
			End Set
		End Property
		''' <summary>
		''' Use UltraGroupBox instead of panel.
		''' </summary>
		''' <seealso cref="UltraExpandableGroupBox"/>
		<Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
		Public Shadows Property Location() As System.Drawing.Point
			Get
				Return MyBase.Location
			End Get
			Set(ByVal Value As System.Drawing.Point)
				MyBase.Location = Value
			End Set
		End Property
		''' <summary>
		''' Use UltraGroupBox instead of panel.
		''' </summary>
		''' <seealso cref="UltraExpandableGroupBox"/>
		<Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
		Public Shadows Property Size() As System.Drawing.Size
			Get
				Return MyBase.Size
			End Get
			Set(ByVal Value As System.Drawing.Size)
				MyBase.Size = Value
			End Set
		End Property
		''' <summary>
		''' Use UltraGroupBox instead of panel.
		''' </summary>
		''' <seealso cref="UltraExpandableGroupBox"/>
		<Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
		Public Shadows Property TabIndex() As Integer
			Get
				Return MyBase.TabIndex
			End Get
			Set(ByVal Value As Integer)
				MyBase.TabIndex = Value
			End Set
		End Property

		''' <summary>
		''' Use UltraGroupBox instead of panel.
		''' </summary>
		''' <seealso cref="UltraExpandableGroupBox"/>
		<Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
		Public Shadows Property TabStop() As Boolean
			Get
				Return MyBase.TabStop
			End Get
			Set(ByVal Value As Boolean)
				MyBase.TabStop = Value
			End Set
		End Property

#End Region   ' Unused Properties

#Region "Custom paint"

		''' <summary>
		''' Paints the control
		''' </summary>
		Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
			' Only the Paint event is raised. The base OnPaint is not called.
			MyBase.RaisePaintEvent(Me, e)
		End Sub
#End Region   ' Custom paint

#Region "Custom background painting"

		Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
			' Falls back to the IGPanel background, including its transparency handling, when the
			' panel is not inside an expandable group box.
			If Me.PaintBackground(e) = False Then
				MyBase.OnPaintBackground(e)
			End If
		End Sub

		Private Function PaintBackground(ByVal e As PaintEventArgs) As Boolean

			' for efficiency, map this to the parent if possible
			Dim groupBox As UltraExpandableGroupBox = Me.ExpandableGroupBox

			If groupBox Is Nothing Then
				Return False
			End If

			' Invalidate only when not all permissions have been granted because we are operating
			' differently in that case.
			'
			If Not Me.CanSubclass Then
				If Not Me.lastDisplayRectPainted.IsEmpty AndAlso Me.lastDisplayRectPainted <> Me.DisplayRectangle AndAlso MyBase.ClientRectangle <> Me.DisplayRectangle Then
					MyBase.Invalidate(False)
				End If

				Me.lastDisplayRectPainted = Me.DisplayRectangle
			End If

			' The parent always supplies the background, so the panel's own BackColor is never
			' painted on this path.
			Me.PaintTransparentBackground(e.Graphics, e.ClipRectangle)
			Return True
		End Function

		''' <summary>
		''' Empty until the first paint, so the first paint never triggers an extra invalidate.
		''' </summary>
		Private lastDisplayRectPainted As Rectangle

		Protected Overrides Sub OnResize(ByVal e As EventArgs)

			' Call PerformLayout so that child controls get laid out properly.
			Me.PerformLayout()

			MyBase.OnResize(e)
		End Sub

#End Region   ' Custom background painting

	End Class
End Namespace
