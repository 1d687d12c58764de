' Gives the animation control its design-time behavior. A shared bitmap, loaded once from embedded
' resources, is drawn centered while the control is neither open nor playing. A Play verb starts
' or stops playback, and its Checked state follows the control's StateChanged event, which is
' subscribed in Initialize and removed in Dispose. AutoPlay is shadowed so the property grid reads
' and writes the designer's value instead of the control's, and AVIFileEditor supplies the file
' dialog for FileName.
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Windows.Forms.Design
Imports System.Windows.Forms

Imports Infragistics.Win
Imports Infragistics.Shared
Imports Infragistics.Win.Misc.CommonControls


Namespace Infragistics.Win.Misc.CommonControls.Design

	Public Class AnimationControlDesigner
        Inherits UltraControlDesigner

		' Members
		'
		Private Shared animationImage As Bitmap = Nothing
		Private _playAnimationVerb As DesignerVerb = Nothing

#Region "Constructor"

		''' <summary>
		''' Runs once for all designer instances. If the resource does not load as a Bitmap, TryCast
		''' leaves Nothing and no placeholder is drawn; MakeTransparent with no argument treats the
		''' color of the image's lower-left pixel as transparent.
		''' </summary>
		Shared Sub New()
			Dim animationControlType As Type = GetType(AnimationControl)
			Dim asembly As System.Reflection.Assembly = animationControlType.Module.Assembly
			Dim stream As IO.Stream = asembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "CommonControls.AnimationControl.bmp")
			animationImage = TryCast(Image.FromStream(stream), Bitmap)
			If animationImage IsNot Nothing Then
				animationImage.MakeTransparent()
			End If
		End Sub

#End Region 'Constructor

#Region "Private Properties"

		''' <summary>
		''' Nothing when the designed control is not an AnimationControl; the handlers below check
		''' for that.
		''' </summary>
		Private ReadOnly Property AnimationControl() As AnimationControl
			Get
				Return TryCast(Me.Control, AnimationControl)
			End Get
		End Property

		
		''' <summary>
		''' Created lazily and cached, so Verbs can find the same instance with Contains and add it
		''' only once.
		''' </summary>
		Private ReadOnly Property PlayAnimationVerb() As DesignerVerb
			Get
				If Me._playAnimationVerb Is Nothing Then
					Me._playAnimationVerb = New DesignerVerb(SR.GetString("AnimationControlDesignerVerbPlay"), AddressOf Me.OnPlayAnimation)
				End If

				Return Me._playAnimationVerb
			End Get
		End Property

		''' <summary>
		''' Backed by ShadowProperties rather than the control; PreFilterProperties routes the
		''' grid's AutoPlay entry here.
		''' </summary>
		Private Property AutoPlay() As Boolean
			Get
				Return CBool(Me.ShadowProperties("AutoPlay"))
			End Get
			Set(ByVal value As Boolean)
				Me.ShadowProperties("AutoPlay") = value
			End Set
		End Property

#End Region 'Private Properties

#Region "Overrides"

		Protected Overrides Sub OnPaintAdornments(ByVal pe As PaintEventArgs)
			MyBase.OnPaintAdornments(pe)

			' Draw the animation image only if the animation
			' is not playing.
			'
			If Not Me.AnimationControl Is Nothing _
				AndAlso Not Me.AnimationControl.IsPlaying AndAlso Not Me.AnimationControl.IsOpen _
					AndAlso Not animationImage Is Nothing Then
				' Calculate area to draw image.
				'
				Dim destinationRect As New Rectangle(Point.Empty, animationImage.Size)
				' The image keeps its own size and is aligned center and middle within
				' DisplayRectangle; on a control smaller than the image it is clipped, not scaled.
				Dim clipRectangle As Rectangle = Me.Control.DisplayRectangle
				DrawUtility.AdjustHAlign(HAlign.Center, destinationRect, clipRectangle)
				DrawUtility.AdjustVAlign(VAlign.Middle, destinationRect, clipRectangle)
				' Draw animation image.
				'
				pe.Graphics.DrawImageUnscaled(animationImage, destinationRect)
			End If
		End Sub

		''' <summary>
		''' Every non-client hit test answers client, which overrides the control's own WM_NCHITTEST
		''' handling, so the designer receives mouse input over the whole control.
		''' </summary>
		Protected Overrides Sub WndProc(ByRef m As Message)
			If m.Msg = NativeWindowMethods.WM_NCHITTEST Then
				m.Result = New IntPtr(NativeWindowMethods.HT_CLIENT)
				Return
			End If

			MyBase.WndProc(m)
		End Sub

		Protected Overrides Sub PreFilterProperties(ByVal properties As IDictionary)
			MyBase.PreFilterProperties(properties)
			' AutoPlay is replaced after the base filtering, so editing it in the grid changes
			' only the designer's shadow value and never recreates or starts the control on the
			' design surface.
			Me.AddShadowedProperty(properties, "AutoPlay")
		End Sub

		''' <summary>
		''' Handlers are attached with AddressOf; Dispose removes them with new delegates, which
		''' still match because delegates compare by target and method.
		''' </summary>
		Public Overrides Sub Initialize(ByVal component As IComponent)
			MyBase.Initialize(component)

			If Not Me.AnimationControl Is Nothing Then
				AddHandler Me.AnimationControl.StateChanged, AddressOf Me.OnAnimationStateChanged
				AddHandler Me.Control.SizeChanged, AddressOf Me.OnControlSizeChanged
			End If
		End Sub

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If Not Me.AnimationControl Is Nothing Then
				RemoveHandler Me.AnimationControl.StateChanged, AddressOf Me.OnAnimationStateChanged
				RemoveHandler Me.Control.SizeChanged, AddressOf Me.OnControlSizeChanged
			End If

			MyBase.Dispose(disposing)
		End Sub

		''' <summary>
		''' The getter runs repeatedly, so the Contains check adds the Play verb only on the first
		''' call.
		''' </summary>
		Public Overrides ReadOnly Property Verbs() As DesignerVerbCollection
			Get
				Dim designerVerbs As DesignerVerbCollection = MyBase.Verbs

				If Not designerVerbs.Contains(PlayAnimationVerb) Then
					designerVerbs.Add(PlayAnimationVerb)
				End If

				Return designerVerbs
			End Get
		End Property

#End Region 'Overrides

#Region "Private Methods"

        ''' <summary>
        ''' Copies the existing descriptor's attributes and builds a descriptor with the same name
        ''' on the designer type, so the property is then read and written through the designer. The
        ''' name must already be in the dictionary.
        ''' </summary>
        Private Sub AddShadowedProperty(ByVal properties As IDictionary, ByVal name As String)
            Dim propertyDescriptor As PropertyDescriptor = DirectCast(properties(name), PropertyDescriptor)
            Dim attributeCollection As AttributeCollection = propertyDescriptor.Attributes
            Dim attributes(attributeCollection.Count - 1) As Attribute
            attributeCollection.CopyTo(attributes, 0)

            properties(name) = TypeDescriptor.CreateProperty(GetType(AnimationControlDesigner), propertyDescriptor, attributes)
        End Sub

		''' <summary>
		''' Checked mirrors IsPlaying, which the control updates before it raises StateChanged.
		''' </summary>
		Private Sub OnAnimationStateChanged(ByVal sender As Object, ByVal e As EventArgs)
			If AnimationControl Is Nothing Then
				Return
			End If

			If Me.AnimationControl.IsPlaying Then
				Me.PlayAnimationVerb.Checked = True
			Else
				Me.PlayAnimationVerb.Checked = False
			End If
		End Sub

		''' <summary>
		''' Toggles playback. Play with no arguments loops the current source and file indefinitely.
		''' </summary>
		Private Sub OnPlayAnimation(ByVal sender As Object, ByVal e As EventArgs)
			If Me.AnimationControl Is Nothing Then
				Return
			End If

			If Me.AnimationControl.IsPlaying Then
				Me.AnimationControl.Stop()
			Else
				Me.AnimationControl.Play()
			End If
		End Sub

		Private Sub OnControlSizeChanged(ByVal sender As Object, ByVal e As EventArgs)
			' When a control is resized using the mouse, the control's selection handles don't get
			' drawn correctly. The adornments are drawn by the designer in the overlay glyph collection
			' of the ISelectionService. When the handles move, the old glyphs need to be removed and
			' new ones created. Fix this by clearing the selection and then resetting it which will
			' cause the designer to create new glyphs.
			' 
			Dim ss As ISelectionService = TryCast(Me.GetService(GetType(ISelectionService)), ISelectionService)
			If ss Is Nothing Then
				Return
			End If

			Dim selectedComponents As ICollection = ss.GetSelectedComponents()
			If selectedComponents Is Nothing OrElse selectedComponents.Count = 0 Then
				Return
			End If

			' Reselection happens only when this control is among the selected components. The
			' selection is replaced with an empty one and then with the same collection again.
			For Each component As Object In selectedComponents
				If component Is Me.Control Then
					ss.SetSelectedComponents(New Object(-1) {}, SelectionTypes.Replace)
					ss.SetSelectedComponents(selectedComponents, SelectionTypes.Replace)
					Return
				End If
			Next
		End Sub

#End Region 'Private Methods
		
	End Class

End Namespace


#Region "Nested class AVIFileEditor"

Namespace Infragistics.Win.Misc.CommonControls.Design

	''' <summary>
	''' Configures the FileName editor's dialog. The title, filter and default extension come from
	''' resources, only existing files can be chosen, and shortcuts resolve to their targets.
	''' </summary>
	Public Class AVIFileEditor
		Inherits FileNameEditor


#Region "Overrides"

		Protected Overrides Sub InitializeDialog(ByVal openFileDialog As OpenFileDialog)
			openFileDialog.Title = SR.GetString("AviFileEditorDialogTitle")
			openFileDialog.Filter = SR.GetString("AviFileEditorDialogFilter")
			openFileDialog.DefaultExt = SR.GetString("AviFileEditorDialogDefaultExtension")
			openFileDialog.CheckFileExists = True
			openFileDialog.DereferenceLinks = True
		End Sub

#End Region 'Overrides

	End Class

End Namespace

#End Region 'Nested class AVIFileEditor
