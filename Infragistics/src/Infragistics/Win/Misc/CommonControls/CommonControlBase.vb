#Region " Imports "

Imports System.ComponentModel
Imports System.Windows.Forms

#End Region

#Region "CommonControlBase class"
Namespace Infragistics.Win.Misc.CommonControls
    ''' <summary>
    ''' CommonControlBase class
    ''' </summary>
    <Designer(GetType(UltraControlDesigner))> _
    Public MustInherit Class CommonControlBase
        Inherits Control


        ''' <summary>
        ''' Returns the CommonControlClass used to determine which 
        ''' class of common controls to load.
        ''' </summary>
        Protected MustOverride ReadOnly Property CommonControlType() As CommonControlClasses


#Region "Class Constructor and Overrides"

        ''' <summary>
        ''' Class Constructor
        ''' </summary>
        Protected Sub New()
            ' Base for controls that wrap a native common control. UserPaint is off because the
            ' native window paints itself.
            MyBase.SetStyle(ControlStyles.UserPaint, False)
            ' The whole control is invalidated whenever it is resized.
            MyBase.SetStyle(ControlStyles.ResizeRedraw, True)
            ' Without this style Windows Forms refuses a transparent BackColor.
            MyBase.SetStyle(ControlStyles.SupportsTransparentBackColor, False)
        End Sub

        ''' <summary>
        ''' Create the underlying window handle and initializes the common control class.
        ''' </summary>
        Protected Overrides Sub CreateHandle()
            ' Only initialize the common control class if the handle is not being recreated
            '
            If Not Me.RecreatingHandle Then
                ' Constuct the struct we need to init the common control class
                '
                Dim initStruct As New NativeWindowMethods.INITCommonControls(Me.CommonControlType)
                ' Initialize the common control class
                '
                NativeWindowMethods.InitCommonControlsEx(initStruct)
            End If

            ' Must come after the registration above, because the native window needs its class
            ' initialized before the handle is created; a recreated handle skips the registration.
            MyBase.CreateHandle()
        End Sub

        ''' <summary>
        ''' Overrides default WndProc
        ''' </summary>
        ''' <param name="m">Message</param>
        ''' <remarks>This implementation does additional delegation of messages to supplemental methods like ProcessReflectedMessage, etc</remarks>
        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
            ' A reflected message is marked by a flag bit; masking the bit off gives the original
            ' message number.
            If (m.Msg And NativeWindowMethods.WM_PARENT_REFLECT) <> 0 Then
                Dim msg As Integer = (m.Msg And Not NativeWindowMethods.WM_PARENT_REFLECT)
                ProcessReflectedMessage(m, msg)
            ElseIf m.Msg = NativeWindowMethods.WM_PARENTNOTIFY Then
                ' The low word of wParam carries the event type; this is the unreflected path, so
                ' reflected is False.
                Dim notificationType As Integer = NativeWindowMethods.LoWord(CInt(m.WParam))

                ProcessParentNotifyMessage(m, CType(notificationType, WmParentNotifyMessage), False)
            End If

            ' Every message still reaches the base after the hooks, so the hooks run first but do
            ' not stop default processing.
            MyBase.WndProc(m)
        End Sub

        ''' <summary>
        ''' Occurs when the an UltraControl is redrawn.
        ''' </summary>
        ''' <remarks>
        ''' <para class="body">
        '''     Do not use the UltraControl.Paint event to paint the control if you are 
        '''     using this control in the Forms Designer. Painting is handled by the control's 
        '''     implementation and will cause the UltraControl to be painted twice. You can, 
        '''     however, use this function when used in a C#/VB sample application that uses the 
        '''     control at runtime.
        ''' </para>
        ''' </remarks>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        <Browsable(False)> _
        Public Shadows Custom Event Paint As PaintEventHandler
            AddHandler(ByVal value As PaintEventHandler)
                ' Handlers go to the base Paint event, which is hidden from the designer and
                ' IntelliSense. The empty RaiseEvent means raising Paint from this class does
                ' nothing.
                AddHandler MyBase.Paint, value
            End AddHandler
            RemoveHandler(ByVal value As PaintEventHandler)
                RemoveHandler MyBase.Paint, value
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As PaintEventArgs)
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Sets or gets the background image displayed in the control.
        ''' </summary>
        ''' <value>The image to display in the background of the control.</value>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        <Browsable(False)> _
        Public Overrides Property BackgroundImage() As Image
            Get
                ' Overridden only to hide the property from the designer and IntelliSense; the
                ' behavior is the base one.
                Return MyBase.BackgroundImage
            End Get
            Set(ByVal Value As Image)
                MyBase.BackgroundImage = Value
            End Set
        End Property

#End Region


#Region "ProcessXyz - Reflected and parent notify messages"

        ''' <summary>
        ''' Processes an incoming WM_REFLECT message
        ''' </summary>
        ''' <param name="m">Message</param>
        ''' <param name="reflectedMessage">Incoming Message (without WM_REFLECT flag)</param>
        ''' <remarks>Should be overriden in derived classes</remarks>
        Protected Overridable Sub ProcessReflectedMessage(ByRef m As System.Windows.Forms.Message, ByVal reflectedMessage As Integer)
            Select Case (reflectedMessage)
                Case NativeWindowMethods.WM_NOTIFY
                    ' For WM_NOTIFY, lParam points to an NMHDR, whose code field becomes the
                    ' notification code.
                    Dim nmHdr As NativeWindowMethods.NMHDR = CType(m.GetLParam(GetType(NativeWindowMethods.NMHDR)), NativeWindowMethods.NMHDR)
                    ProcessNotifyMessage(m, nmHdr.code)

                Case NativeWindowMethods.WM_COMMAND
                    ' For WM_COMMAND the notification code is the high word of wParam.
                    Dim commandCode As Integer = NativeWindowMethods.HiWord(CInt(m.WParam))
                    ProcessCommandMessage(m, commandCode)

                Case NativeWindowMethods.WM_PARENTNOTIFY
                    ' A reflected parent notify is passed with reflected True.
                    Dim notificationType As WmParentNotifyMessage = CType(NativeWindowMethods.LoWord(CInt(m.WParam)), WmParentNotifyMessage)
                    ProcessParentNotifyMessage(m, notificationType, True)

            End Select
        End Sub

        ''' <summary>
        ''' Processes an incoming WM_COMMAND Message
        ''' </summary>
        ''' <param name="m">Message</param>
        ''' <param name="notificationCode">Code</param>
        ''' <remarks>Should be overriden in derived classes</remarks>
        Protected Overridable Sub ProcessCommandMessage(ByRef m As System.Windows.Forms.Message, ByVal notificationCode As Integer)

        End Sub

        ''' <summary>
        ''' Processes an incoming WM_NOTIFY Message
        ''' </summary>
        ''' <param name="m">Message</param>
        ''' <param name="notificationCode">Code</param>
        ''' <remarks>Should be overriden in derived classes</remarks>
        Protected Overridable Sub ProcessNotifyMessage(ByRef m As System.Windows.Forms.Message, ByVal notificationCode As Integer)

        End Sub

        ''' <summary>
        ''' Processes the parents notify message
        ''' </summary>
        ''' <param name="m">Message</param>
        ''' <param name="notificationType">Pares Notification Type</param>
        ''' <param name="reflected">Boolean value indicating if the message is a reflected message or a raw one</param>
        Protected Overridable Sub ProcessParentNotifyMessage(ByRef m As System.Windows.Forms.Message, ByVal notificationType As WmParentNotifyMessage, ByVal reflected As Boolean)

        End Sub


#End Region


#Region "Protected methods to manipulate the common control's style and extended style bits"

        ''' <summary>
        ''' Sets the specified bits in the window's style bits.
        ''' </summary>
        ''' <param name="styleToAdd">Style bits to be set</param>
        Protected Sub AddStyle(ByVal styleToAdd As Integer)
            ' Does nothing before the handle exists, so styles needed at creation must go through
            ' CreateParams. OR sets the given bits and keeps the others.
            If Not Me.IsHandleCreated Then Return

            ' Get current style bits
            '
            Dim style As Integer = NativeWindowMethods.GetWindowLong(Me.Handle, NativeWindowMethods.GWL_STYLE)

            ' Add to the existing style bits
            '
            Dim newStyle As Integer = style Or styleToAdd

            ' Update the window's style bits
            '
            NativeWindowMethods.SetWindowLong(Me.Handle, NativeWindowMethods.GWL_STYLE, newStyle)

        End Sub

        ''' <summary>
        ''' Sets the specified bits in the window's extended style bits.
        ''' </summary>
        ''' <param name="styleToAdd">Extended style bits to be set</param>
        Protected Sub AddExStyle(ByVal styleToAdd As Integer)
            ' Same as AddStyle, but for the extended style bits.
            If Not Me.IsHandleCreated Then Return

            ' Get current extended style bits
            '
            Dim style As Integer = NativeWindowMethods.GetWindowLong(Me.Handle, NativeWindowMethods.GWL_EXSTYLE)

            ' Add to the existing style bits
            '
            Dim newStyle As Integer = style Or styleToAdd

            ' Update the window's style bits
            '
            NativeWindowMethods.SetWindowLong(Me.Handle, NativeWindowMethods.GWL_EXSTYLE, newStyle)

        End Sub

        ''' <summary>
        ''' Removes the specified bits from the window's style bits.
        ''' </summary>
        ''' <param name="styleToRemove">Style bits to be removed</param>
        Protected Sub RemoveStyle(ByVal styleToRemove As Integer)
            ' And Not clears only the given bits; bits that are already clear stay clear. Does
            ' nothing before the handle exists.
            If Not Me.IsHandleCreated Then Return

            ' Get current style bits
            '
            Dim style As Integer = NativeWindowMethods.GetWindowLong(Me.Handle, NativeWindowMethods.GWL_STYLE)

            ' Remove the specified bits
            '
            Dim newStyle As Integer = style And Not styleToRemove

            ' Update the window's style bits
            '
            NativeWindowMethods.SetWindowLong(Me.Handle, NativeWindowMethods.GWL_STYLE, newStyle)

        End Sub

        ''' <summary>
        ''' Removes the specified bits from the window's extended style bits.
        ''' </summary>
        ''' <param name="styleToRemove">Extended style bits to be removed</param>
        Protected Sub RemoveExStyle(ByVal styleToRemove As Integer)
            ' Same as RemoveStyle, but for the extended style bits.
            If Not Me.IsHandleCreated Then Return

            ' Get current extended style bits
            '
            Dim style As Integer = NativeWindowMethods.GetWindowLong(Me.Handle, NativeWindowMethods.GWL_EXSTYLE)

            ' Remove the specified bits
            '
            Dim newStyle As Integer = style And Not styleToRemove

            ' Update the window's style bits
            '
            NativeWindowMethods.SetWindowLong(Me.Handle, NativeWindowMethods.GWL_EXSTYLE, newStyle)

        End Sub


        ''' <summary>
        ''' Adds the appropriate style bits for a given border style.
        ''' </summary>
        ''' <param name="cp">Pointer to the CreateParams of the window</param>
        ''' <param name="borderStyle">Desired border style</param>
        Protected Sub AddBorderStyle(ByVal cp As CreateParams, ByVal borderStyle As BorderStyle)
            ' A Nothing CreateParams leaves nothing to change.
            If cp Is Nothing Then Return

            ' Get the styles
            '
            Dim style As Integer = cp.Style
            Dim exStyle As Integer = cp.ExStyle

            ' Both locals are updated by reference and then written back to cp.
            Me.AddBorderStyle(style, exStyle, borderStyle)

            ' Update the CreateParams style bits
            '
            cp.Style = style
            cp.ExStyle = exStyle
        End Sub

        ''' <summary>
        ''' Adds the appropriate style bits for a given border style.
        ''' </summary>
        ''' <param name="currentStyle">Current set of style bits. Will contain the updated value on return</param>
        ''' <param name="currentExStyle">Current set of extended style bits. Will contain the updated value on return</param>
        ''' <param name="borderStyle">Desired border style</param>
        Protected Sub AddBorderStyle(ByRef currentStyle As Integer, ByRef currentExStyle As Integer, ByVal borderStyle As BorderStyle)
            ' Fixed3D ends with only WS_EX_CLIENTEDGE set, FixedSingle with only WS_BORDER, and
            ' None with neither; any other value leaves both unchanged.
            Select Case (borderStyle)
                Case System.Windows.Forms.BorderStyle.None
                    ' Remove the extended style bit (for Window XP & beyond)
                    '
                    currentExStyle = currentExStyle And Not NativeWindowMethods.WS_EX_CLIENTEDGE

                    ' Remove the border bit
                    '
                    currentStyle = currentStyle And Not NativeWindowMethods.WS_BORDER

                Case System.Windows.Forms.BorderStyle.Fixed3D
                    ' Set the extended style bit (for Window XP & beyond)
                    '
                    currentExStyle = currentExStyle Or NativeWindowMethods.WS_EX_CLIENTEDGE

                    ' Remove the border bit
                    '
                    currentStyle = currentStyle And Not NativeWindowMethods.WS_BORDER

                Case System.Windows.Forms.BorderStyle.FixedSingle
                    ' Remove the extended style bit (for Window XP & beyond)
                    '
                    currentExStyle = currentExStyle And Not NativeWindowMethods.WS_EX_CLIENTEDGE

                    ' Set the border bit
                    '
                    currentStyle = currentStyle Or NativeWindowMethods.WS_BORDER
            End Select
        End Sub

        ''' <summary>
        ''' Updates the window's border style.
        ''' </summary>
        ''' <param name="borderStyle">Desired border style</param>
        Protected Sub UpdateBorderStyle(ByVal borderStyle As BorderStyle)
            ' Does nothing before the handle exists; otherwise it reads both style words, changes
            ' them and writes both back.
            If Not Me.IsHandleCreated Then Return

            ' Retrieve current style bits
            '
            Dim style As Integer = NativeWindowMethods.GetWindowLong(Me.Handle, NativeWindowMethods.GWL_STYLE)
            Dim exStyle As Integer = NativeWindowMethods.GetWindowLong(Me.Handle, NativeWindowMethods.GWL_EXSTYLE)

            ' Modify the style bits
            '
            Me.AddBorderStyle(style, exStyle, borderStyle)

            ' Assign back to the window
            '
            NativeWindowMethods.SetWindowLong(Me.Handle, NativeWindowMethods.GWL_STYLE, style)
            NativeWindowMethods.SetWindowLong(Me.Handle, NativeWindowMethods.GWL_EXSTYLE, exStyle)
        End Sub

#End Region


#Region "RecreateControl method"

        ''' <summary>
        ''' Does nothing without a handle. During the recreation RecreatingHandle is True, so
        ''' CreateHandle skips the common control initialization.
        ''' </summary>
        Protected Overridable Sub RecreateControl()
            If Not Me.IsHandleCreated Then
                Return
            End If

            Me.RecreateHandle()
        End Sub

#End Region


#Region "WmParentNotifyMessage Enumeration"

        ''' <summary>
        ''' Compared with the low word of WM_PARENTNOTIFY's wParam, cast in WndProc and
        ''' ProcessReflectedMessage.
        ''' </summary>
        Protected Enum WmParentNotifyMessage
            Create = 1
            Destroy = 2
            LButtonDown = 513
            RButtonDown = 516
            MButtonDown = 519
            XButtonDown = 523
        End Enum

#End Region


    End Class
End Namespace
#End Region
