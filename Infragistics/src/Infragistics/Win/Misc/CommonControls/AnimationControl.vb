' Wraps the native Windows animation common control so a form can show a silent AVI clip from a
' file or a built-in animation resource from shell32. Properties that map to window styles are
' read in CreateParams, so changing one recreates the native window, and RecreateControl and
' OnHandleCreated then restore the open and playing state. Playback runs through the private Open
' and Play overloads, which send ACM_OPEN and ACM_PLAY and track _isOpen. _isPlaying follows
' ACN_START and ACN_STOP notifications, which are raised as StateChanged. Opening needs a created
' handle, each change of source closes first, and Dispose closes the animation before freeing the
' shell module.
#Region "Imports"

Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Imports Infragistics.Win
Imports Infragistics.Shared
Imports Infragistics.Win.Misc.CommonControls.Design

#End Region 'Imports

Namespace Infragistics.Win.Misc.CommonControls

	<ToolboxBitmap(GetType(AnimationControl)), DefaultProperty("FileName"), _
	DefaultEvent("StateChanged"), _
	Designer(GetType(AnimationControlDesigner), GetType(IDesigner))> _
	Public Class AnimationControl
		Inherits CommonControlBase
		Implements IUltraLicensedComponent

		' Constants
		Private Const BorderStyleDefault As BorderStyle = BorderStyle.Fixed3D
		Private Const AutoPlayDefault As Boolean = False
		Private Const AutoCenterDefault As Boolean = False
		Private Const TransparentDefault As Boolean = True
		Private Const UseTimerDefault As Boolean = False

		''' <summary>
		''' Passed as the ACM_PLAY repetition count by the overloads that take no count; -1 keeps
		''' the clip looping until Stop or Close.
		''' </summary>
		Private Const IndefiniteRepetitions As Integer = -1
		Private Const StartFrameDefault As Integer = 0
		Private Const EndFrameDefault As Integer = -1		' last frame
		Private Const MaxFrameNumber As Integer = &HFFFF	' 65535
		Private Const AnimationSourceDefault As AnimationType = AnimationType.AviFile

		' Members
		'
		Private _license As UltraLicense = Nothing
		Private _borderStyle As BorderStyle = BorderStyleDefault
		Private _filename As String = String.Empty
		Private _autoPlay As Boolean = AutoPlayDefault
		Private _autoCenter As Boolean = AutoCenterDefault
		Private _transparent As Boolean = TransparentDefault
		Private _useTimer As Boolean = UseTimerDefault
		''' <summary>
		''' Set only when ACM_OPEN returns nonzero, and cleared by Close or by a new handle; Stop,
		''' Close and Play check it before sending messages.
		''' </summary>
		Private _isOpen As Boolean = False
		''' <summary>
		''' Follows the ACN_START and ACN_STOP notifications; Stop also clears it directly, and it
		''' is reset whenever a new handle is created.
		''' </summary>
		Private _isPlaying As Boolean = False
		Private _animationSource As AnimationType = AnimationType.AviFile
		''' <summary>
		''' Module handle of shell32.dll. It is loaded lazily the first time a non-file animation is
		''' opened and kept until Dispose; 0 means not loaded.
		''' </summary>
		Private hModuleShell As Integer = 0

		''' <summary>
		''' Key for the StateChanged delegate in the inherited Events list; the custom event and
		''' OnStateChanged must both use this same object.
		''' </summary>
		Private Shared ReadOnly EventStateChanged As New Object()

#Region "Events"

		<LocalizedCategory("LC_Property Changed"), LocalizedDescription("LD_AnimationControl_E_StateChanged")> _
		Public Custom Event StateChanged As EventHandler
			AddHandler(ByVal value As EventHandler)
				MyBase.Events.AddHandler(EventStateChanged, value)
			End AddHandler
			RemoveHandler(ByVal value As EventHandler)
				MyBase.Events.RemoveHandler(EventStateChanged, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
				' Invokes whatever delegate chain is stored under the key; nothing is raised when
				' there are no subscribers.
				Dim handler As EventHandler = CType(MyBase.Events(EventStateChanged), EventHandler)
				If Not handler Is Nothing Then handler.Invoke(sender, e)
			End RaiseEvent
		End Event

#End Region 'Events

#Region "Method Overrides"

		''' <summary>
		''' Raises StateChanged with this control as sender. It is called after playback starts or
		''' stops, and by RecreateControl when an open animation is closed; a null argument is
		''' rejected before any handler runs.
		''' </summary>
		Protected Overridable Sub OnStateChanged(ByVal e As EventArgs)
			If e Is Nothing Then Throw New ArgumentNullException(SR.GetString("LE__Exception_6"))
			Dim handler As EventHandler = CType(MyBase.Events(EventStateChanged), EventHandler)
			If Not handler Is Nothing Then handler.Invoke(Me, e)
		End Sub

#End Region 'Method Overrides

#Region "Constructors"

		''' <summary>
		''' Initializes a new instance of the 'AnimationControl' class.
		''' </summary>
		Public Sub New()
			' The validated license is kept in _license and exposed only through
			' IUltraLicensedComponent.License.
			Me._license = Utilities.ValidateLicense(GetType(AnimationControl), Me)
			' The control cannot be selected, so TabStop is turned off too, and its shadowed
			' property declares False as the default.
			Me.SetStyle(ControlStyles.Selectable, False)
			Me.TabStop = False
		End Sub

#End Region 'Constructors

#Region "Windows UI"

#Region "CommonControlBase implementation"

		Protected Overrides ReadOnly Property CommonControlType() As CommonControlClasses
			Get
				Return CommonControlClasses.AnimateClass
			End Get
		End Property

		''' <summary>
		''' Window styles are fixed when the native window is created, which is why the AutoCenter,
		''' AutoPlay, Transparent, UseTimer and BorderStyle setters call RecreateControl. The
		''' caption is emptied so the base Text never becomes window text.
		''' </summary>
		Protected Overrides ReadOnly Property CreateParams() As CreateParams
			Get
				Dim param As CreateParams = MyBase.CreateParams
				param.ClassName = NativeWindowMethods.ANIMATE_CLASS
				param.Caption = String.Empty
				AddBorderStyle(param, Me._borderStyle)
				If Me.AutoCenter Then param.Style = param.Style Or NativeWindowMethods.ACS_CENTER
				If Me.AutoPlay Then param.Style = param.Style Or NativeWindowMethods.ACS_AUTOPLAY
				If Me.Transparent Then param.Style = param.Style Or NativeWindowMethods.ACS_TRANSPARENT
				If Me.UseTimer Then param.Style = param.Style Or NativeWindowMethods.ACS_TIMER
				Return param
			End Get
		End Property

		''' <summary>
		''' A fresh native window has nothing loaded, so the flags are reset before the base runs.
		''' With AutoPlay the window carries ACS_AUTOPLAY, so opening the current source or file
		''' here starts playback without an explicit Play.
		''' </summary>
		Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
			Me._isOpen = False
			Me._isPlaying = False
			MyBase.OnHandleCreated(e)
			If Me.AutoPlay Then Me.Open()
		End Sub

#End Region 'CommonControlBase implementation

#Region "Hidden Properites"

		''' <summary>
		''' Font, ForeColor, ImeMode and Text only pass through to the base; the attributes hide
		''' them from the property grid and from IntelliSense.
		''' </summary>
		<Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
		Public Overrides Property Font() As Font
			Get
				Return MyBase.Font
			End Get
			Set(ByVal Value As Font)
				MyBase.Font = value
			End Set
		End Property

		<Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
		Public Overrides Property ForeColor() As Color
			Get
				Return MyBase.ForeColor
			End Get
			Set(ByVal value As Color)
				MyBase.ForeColor = value
			End Set
		End Property

		<DefaultValue(False)> _
		Public Shadows Property TabStop() As Boolean
			Get
				Return MyBase.TabStop
			End Get
			Set(ByVal value As Boolean)
				MyBase.TabStop = value
			End Set
		End Property
		Protected Overrides ReadOnly Property DefaultImeMode() As ImeMode
			Get
				Return ImeMode.Disable
			End Get
		End Property
		<Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
		Public Shadows Property ImeMode() As ImeMode
			Get
				Return MyBase.ImeMode
			End Get
			Set(ByVal Value As ImeMode)
				MyBase.ImeMode = Value
			End Set
		End Property

		<Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
		Public Overrides Property Text() As String
			Get
				Return MyBase.Text
			End Get
			Set(ByVal value As String)
				MyBase.Text = value
			End Set
		End Property

#End Region 'Hidden Properties

#Region "Overrides"
		''' <summary>
		''' Handles notification codes forwarded from the native control. ACN_START and ACN_STOP
		''' update _isPlaying before StateChanged fires, so a handler that reads IsPlaying, such as
		''' the designer's verb, sees the new state; other codes are ignored.
		''' </summary>
		Protected Overrides Sub ProcessCommandMessage(ByRef m As Message, ByVal notificationCode As Integer)
			Select Case notificationCode
				Case NativeWindowMethods.ACN_START
					Me._isPlaying = True
					Me.OnStateChanged(EventArgs.Empty)

				Case NativeWindowMethods.ACN_STOP
					Me._isPlaying = False
					Me.OnStateChanged(EventArgs.Empty)

				Case Else
			End Select
		End Sub

		''' <summary>
		''' Close runs before the base disposal because it needs the window handle to send ACM_OPEN;
		''' the shell module is freed only after the animation that may use it has been closed.
		''' </summary>
		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			Me.Close()
			Me.UnloadShellLibrary()
			MyBase.Dispose(disposing)
		End Sub

		''' <summary>
		''' IsPlaying is captured first because Close clears it. Close stops through Stop without
		''' raising an event, so StateChanged is raised here by hand. If an ACN_START has already
		''' arrived during recreation (for example through AutoPlay), Play is skipped; otherwise
		''' Play reopens the current source and file.
		''' </summary>
		Protected Overrides Sub RecreateControl()
			Dim isPlaying As Boolean = Me.IsPlaying
			If Me.IsHandleCreated AndAlso Me.IsOpen Then
				Me.Close()
				Me.OnStateChanged(EventArgs.Empty)
			End If
			MyBase.RecreateControl()
			If isPlaying AndAlso Not Me.IsPlaying Then Me.Play()
		End Sub

		Protected Overrides Sub WndProc(ByRef m As Message)
			' Bug fix for SysAnimate32 (AVI-control) that fires double clicks even
			' if the user clicks outside the client area of the control.
			'
			If (m.Msg = NativeWindowMethods.WM_NCHITTEST) Then
				' WM_NCHITTEST packs the screen coordinates into lParam as two signed 16-bit
				' words. Shifting left and then arithmetically right sign-extends the low word, so
				' a low word of 0xFFFB becomes 0xFFFB0000 and then -5, as happens on a monitor
				' left of the primary one. The arithmetic right shift alone gives the signed high
				' word for y.
				Dim coordinates As Integer = m.LParam.ToInt32
				Dim x As Integer = (coordinates << 16) >> 16
				Dim y As Integer = coordinates >> 16
				Dim localPoint As Point = Me.PointToClient(New Point(x, y))
                ' Only a point inside the client rectangle is reported as a client hit; any other
                ' point gets the other result and is not treated as a click on the control.
                If (Me.ClientRectangle.Contains(localPoint)) Then
                    m.Result = CType(1, IntPtr) 'HTCLIENT
                Else
                    m.Result = CType(18, IntPtr) 'HTNOWHERE
                End If
			Else
				MyBase.WndProc(m)

			End If
		End Sub

#End Region 'Overrides

#Region "Public Properties"

		<Browsable(False)> _
		Public ReadOnly Property IsPlaying() As Boolean
			Get
				Return Me._isPlaying
			End Get
		End Property

		<Browsable(False)> _
		Public ReadOnly Property IsOpen() As Boolean
			Get
				Return Me._isOpen
			End Get
		End Property

		<LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_AnimationControl_P_FileName")> _
		<DefaultValue(""), Editor(GetType(AVIFileEditor), GetType(System.Drawing.Design.UITypeEditor))> _
		Public Property FileName() As String
			Get
				Return Me._filename
			End Get
			Set(ByVal Value As String)

				' Assigning the same name does nothing, so a clip that is open or playing is not
				' restarted.
				If Me._filename = value Then Return

				' Recorded before Stop clears IsPlaying, so a file animation that was playing
				' resumes with the new file. Only file animations are stopped and closed; a shell
				' resource keeps running while the name changes.
				Dim paused As Boolean = (Me.IsPlaying AndAlso Me.IsFileAnimation)
				If Me.IsFileAnimation Then
					If Me.IsPlaying Then Me.Stop()
					If Me.IsOpen Then Me.Close()
				End If
				Me._filename = value

				' Play(value) goes through Open with the AVI source, so it also switches
				' AnimationSource to AviFile.
				If _autoPlay OrElse paused Then
					Me.Play(value)
				End If
			End Set
		End Property

		<DefaultValue(False), LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_AnimationControl_P_AutoPlay")> _
		Public Property AutoPlay() As Boolean
			Get
				Return Me._autoPlay
			End Get
			Set(ByVal Value As Boolean)
				' AutoPlay maps to the ACS_AUTOPLAY style, so the window is recreated; the same
				' holds for AutoCenter, UseTimer and Transparent below.
				If Me._autoPlay = Value Then Return
				Me._autoPlay = Value

				Me.RecreateControl()
			End Set
		End Property

		<DefaultValue(False), LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_AnimationControl_P_AutoCenter")> _
		Public Property AutoCenter() As Boolean
			Get
				Return Me._autoCenter
			End Get
			Set(ByVal Value As Boolean)
				If Me._autoCenter = Value Then Return
				Me._autoCenter = Value
				Me.RecreateControl()
			End Set
		End Property

		<DefaultValue(False), LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_AnimationControl_P_UseTimer")> _
		Public Property UseTimer() As Boolean
			Get
				Return Me._useTimer
			End Get
			Set(ByVal Value As Boolean)
				If Me._useTimer = Value Then Return
				Me._useTimer = Value
				Me.RecreateControl()
			End Set
		End Property

		<LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_AnimationControl_P_Transparent"), DefaultValue(True)> _
		Public Property Transparent() As Boolean
			Get
				Return Me._transparent
			End Get
			Set(ByVal Value As Boolean)
				If Me._transparent = Value Then Return
				Me._transparent = Value
				Me.RecreateControl()
			End Set
		End Property

		<DefaultValue(GetType(BorderStyle), "Fixed3D"), LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_AnimationControl_P_BorderStyle")> _
		Public Property BorderStyle() As System.Windows.Forms.BorderStyle
			Get
				Return Me._borderStyle
			End Get
			Set(ByVal Value As System.Windows.Forms.BorderStyle)
				If Me._borderStyle = Value Then Return

				' Undefined values are rejected before they are stored. Without a handle only the
				' field changes, and CreateParams applies it when the window is created.
				If Not [Enum].IsDefined(GetType(BorderStyle), Value) Then Throw New InvalidEnumArgumentException(SR.GetString("LE__Exception_2"), CInt(Value), GetType(BorderStyle))

				Me._borderStyle = Value
				If MyBase.IsHandleCreated Then
					UpdateBorderStyle(Value)
					Me.RecreateControl()
				End If
			End Set
		End Property

		<DefaultValue(GetType(AnimationType), "AviFile"), LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_AnimationControl_P_AnimationSource")> _
		Public Property AnimationSource() As AnimationType
			Get
				Return Me._animationSource
			End Get
			Set(ByVal Value As AnimationType)
				If Me._animationSource = Value Then Return

				' Undefined values are rejected. IsPlaying is read before Close, which stops
				' playback and clears the flag; Play after the switch reopens with the new source
				' and the current FileName, so an animation that was playing continues from the
				' new source.
				If Not [Enum].IsDefined(GetType(AnimationType), Value) Then Throw New InvalidEnumArgumentException(SR.GetString("LE__Exception_2"), CInt(Value), GetType(AnimationType))

				' we have to close the animation before changing the animation source
				'
				Dim isPlaying As Boolean = Me.IsPlaying
				Me.Close()

				Me._animationSource = Value
				If Me.AutoPlay OrElse isPlaying Then
					Me.Play()
				End If
			End Set
		End Property

		''' <summary>
		''' True only for AviFile; every other AnimationType value is opened from shell32 by its
		''' numeric value.
		''' </summary>
		Friend ReadOnly Property IsFileAnimation() As Boolean
			Get
				Return Me._animationSource = AnimationType.AviFile
			End Get
		End Property

		Protected Overrides ReadOnly Property DefaultSize() As Size
			Get
				Return New Size(184, 60)
			End Get
		End Property

#End Region 'Public Properties

#Region "Public Methods"

#Region "Open"

		''' <summary>
		''' Every public Open and Play overload comes here. It returns early when the same source is
		''' already open and, for AVI files, the file name also matches; a shell source ignores
		''' filename. Otherwise it closes the current animation and records the source, and for
		''' AviFile also the file name. A file is opened by path, while a shell animation passes the
		''' loaded shell32 module handle and the enum value as the resource id. _isOpen is set only
		''' on a nonzero reply, so after a failed open Play does nothing.
		''' </summary>
		Private Sub Open(ByVal source As AnimationType, ByVal filename As String)
			If Not Me.IsHandleCreated Then Return

			' Do nothing if a new file is not assigned.
			If (Me.IsOpen AndAlso source = Me.AnimationSource) _
				AndAlso (Not Me.IsFileAnimation OrElse filename = Me._filename) Then
				Return
			End If

			Me.Close()

			Me._animationSource = source

			Dim isOpen As Integer = 0

			If source = AnimationType.AviFile Then
				Me._filename = filename
				isOpen = NativeWindowMethods.SendMessage(MyBase.Handle, NativeWindowMethods.ACM_OPEN, 0, filename)
			Else
				Me.LoadShellLibrary()
				isOpen = NativeWindowMethods.SendMessage(MyBase.Handle, NativeWindowMethods.ACM_OPEN, hModuleShell, CInt(source))
			End If

			If isOpen <> 0 Then Me._isOpen = True
		End Sub

		''' <summary>
		''' Also makes AnimationSource AviFile.
		''' </summary>
		Public Sub Open(ByVal filename As String)
			Me.Open(AnimationType.AviFile, filename)
		End Sub

		''' <summary>
		''' Reopens the current AnimationSource and FileName; does nothing if that combination is
		''' already open.
		''' </summary>
		Public Sub Open()
			Me.Open(Me.AnimationSource, Me.FileName)
		End Sub

		''' <summary>
		''' Requires an open animation and a handle. _isPlaying is cleared here directly rather than
		''' waiting for a notification.
		''' </summary>
		Public Sub [Stop]()
			If Not Me.IsOpen OrElse Not Me.IsHandleCreated Then Return
			NativeWindowMethods.SendMessage(Handle, NativeWindowMethods.WM_USER + 102, 0, IntPtr.Zero)
			Me._isPlaying = False
		End Sub

#End Region 'Open

#Region "Play"

		''' <summary>
		''' Plays a single frame once (repetitions 1, with the start and end frame both set to
		''' frame), so the control shows that frame. Like Play(), it opens the current source first.
		''' </summary>
		Public Sub Seek(ByVal frame As Integer)
			Play(1, frame, frame)
		End Sub


		''' <summary>
		''' Every Play and Seek ends here. It opens the requested source and sends ACM_PLAY only if
		''' that open succeeded and a handle exists.
		''' </summary>
		Private Sub Play(ByVal source As AnimationType, ByVal filename As String, ByVal repetitions As Integer, ByVal startFrame As Integer, ByVal endFrame As Integer)
			Me.Open(source, filename)
			If Not Me.IsOpen Then Return
			If Not Me.IsHandleCreated Then Return

			' Each frame number fills one 16-bit half of lParam, so both are clamped to 65535
			' first; Seek(70000) sends 65535 for both. EndFrameDefault of -1 passes Math.Min
			' unchanged.
			startFrame = Math.Min(startFrame, MaxFrameNumber)
			endFrame = Math.Min(endFrame, MaxFrameNumber)

			Dim lParam As Integer = NativeWindowMethods.MakeLong(startFrame, endFrame)

			NativeWindowMethods.SendMessage(Me.Handle, NativeWindowMethods.ACM_PLAY, repetitions, lParam)
		End Sub
		''' <summary>
		''' Switches to an AVI file before playing, as Open(filename) does.
		''' </summary>
		Public Sub Play(ByVal filename As String, ByVal repetitions As Integer, ByVal startFrame As Integer, ByVal endFrame As Integer)
			Me.Play(AnimationType.AviFile, filename, repetitions, startFrame, endFrame)
		End Sub

		Public Sub Play(ByVal filename As String, ByVal repetitions As Integer)
			Me.Play(filename, repetitions, StartFrameDefault, EndFrameDefault)
		End Sub

		Public Sub Play(ByVal filename As String)
			Me.Play(filename, IndefiniteRepetitions)
		End Sub

		''' <summary>
		''' The overloads without a file name play the current AnimationSource and FileName; the
		''' shorter ones default to the whole clip repeated indefinitely.
		''' </summary>
		Public Sub Play(ByVal repetitions As Integer, ByVal startFrame As Integer, ByVal endFrame As Integer)
			Me.Play(Me.AnimationSource, Me.FileName, repetitions, startFrame, endFrame)
		End Sub

		Public Sub Play(ByVal repetitions As Integer)
			Me.Play(repetitions, StartFrameDefault, EndFrameDefault)
		End Sub

		Public Sub Play()
			Me.Play(IndefiniteRepetitions, StartFrameDefault, EndFrameDefault)
		End Sub


#End Region 'Play

#Region "Close"

		''' <summary>
		''' Stop must run first, because it returns early once _isOpen is cleared, and _isPlaying
		''' would then stay set. Sending ACM_OPEN with a null lParam closes the native animation.
		''' Without a handle both steps return without doing anything.
		''' </summary>
		Public Sub Close()
			If Me.IsPlaying Then Me.Stop()
			If Not Me._isOpen OrElse Not Me.IsHandleCreated Then Return
			Me._isOpen = False
			NativeWindowMethods.SendMessage(MyBase.Handle, NativeWindowMethods.ACM_OPEN, 0, IntPtr.Zero)
			' Have the animation control refresh its default image (e.g. "No picture").
			'
			MyBase.Invalidate()
		End Sub

#End Region 'Close

#End Region 'Public Methods

#Region "Private Methods"

		Private ReadOnly Property IsShellModuleLoaded() As Boolean
			Get
				Return Me.hModuleShell <> 0
			End Get
		End Property

		''' <summary>
		''' Loads shell32 as a data file, so only its resources are mapped and none of its code
		''' runs. The handle is reused by later opens; if loading fails it stays 0 and the next
		''' non-file open tries again.
		''' </summary>
		Private Sub LoadShellLibrary()
			If Me.IsShellModuleLoaded Then Return
			Me.hModuleShell = NativeWindowMethods.LoadLibraryEx("shell32.dll", 0, NativeWindowMethods.LOAD_LIBRARY_AS_DATAFILE)
		End Sub

		''' <summary>
		''' Resetting the handle to 0 makes a second call do nothing.
		''' </summary>
		Private Sub UnloadShellLibrary()
			If Not Me.IsShellModuleLoaded Then Return
			NativeWindowMethods.FreeLibrary(Me.hModuleShell)
			Me.hModuleShell = 0
		End Sub

#End Region 'Private Methods

#End Region 'Windows UI

#Region "About property impl"

#Region "Hidden About property"

		''' <summary>
		''' Always returns Nothing; the property grid entry exists to open AboutDialogEditor.
		''' </summary>
		<DesignOnly(True), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		LocalizedDescription("LD_AnimationControl_P_About"), LocalizedCategory("LC_Design"), _
		ParenthesizePropertyName(True), MergableProperty(False), EditorBrowsable(EditorBrowsableState.Never), _
		Editor(GetType(AboutDialogEditor), GetType(System.Drawing.Design.UITypeEditor))> _
		Public ReadOnly Property About() As Object
			Get
				Return Nothing
			End Get
		End Property

#End Region 'Hidden About property

		''' <summary>
		''' Implemented privately, so License is reachable only through IUltraLicensedComponent.
		''' </summary>
		Private ReadOnly Property License() As UltraLicense Implements IUltraLicensedComponent.License
			Get
				Return Me._license
			End Get
		End Property

#End Region 'About property impl

	End Class

End Namespace
