' Shows a tooltip that keeps itself topmost once its window handle exists and can ask the
' operating system for a drop shadow. The shadow flag decides which class style CreateParams
' returns. The DisplayShadow setter therefore recreates an existing handle so CreateParams is read
' again, and the handle-created hook then reapplies topmost placement.
Namespace Infragistics.Win

    Friend Class ToolTipFormEx
        Inherits Infragistics.Win.ToolTipForm

#Region "Shadow Support"

        Private Const CS_DROPSHADOW As Integer = &H20000
        ''' <summary>
        ''' Starts off, so CreateParams adds no shadow style until DisplayShadow is set to True.
        ''' </summary>
        Private _displayShadow As Boolean = False

#End Region

        Public Sub New(ByVal toolTip As ToolTip, ByVal owningControl As System.Windows.Forms.Control)
            MyBase.New(toolTip, owningControl)
        End Sub

        Protected Overrides Sub OnHandleCreated(e As EventArgs)

            MyBase.OnHandleCreated(e)

            ' Runs after the base handler on every handle creation, including the recreations
            ' triggered by DisplayShadow.
            NativeWindowMethods.MakeTopMost(Me, True, False)

        End Sub

#Region "Properites Overridings"

#Region "IsFullTrust"
        Protected Overrides ReadOnly Property IsFullTrust As Boolean
            Get
                Return True
            End Get
        End Property ' IsFullTrust
#End Region

#Region "CreateParams"
        Protected Overrides ReadOnly Property CreateParams As System.Windows.Forms.CreateParams
            Get
                Dim cp As System.Windows.Forms.CreateParams = MyBase.CreateParams

                ' add the DropShadow window style if on XP
                If Me._displayShadow Then

                    Dim osInfo As OperatingSystem = Environment.OSVersion

                    If osInfo.Platform = PlatformID.Win32NT Then
                        ' Accepts version 5.1 and above: 6.0 passes because major is greater than
                        ' 5, while 5.0 fails because its minor 0 is below 1.
                        If osInfo.Version.Major > 5 OrElse (osInfo.Version.Major = 5 AndAlso osInfo.Version.Minor >= 1) Then
                            cp.ClassStyle = cp.ClassStyle Or ToolTipFormEx.CS_DROPSHADOW
                        End If
                    End If

                End If

                Return cp
            End Get
        End Property ' CreateParams
#End Region

#Region "DisplayShadow"

        Protected Friend Overrides Property DisplayShadow() As Boolean
            Get
                Return Me._displayShadow
            End Get
            Set(value As Boolean)

                ' Returning early on an unchanged value avoids a needless handle recreation.
                If value = Me._displayShadow Then
                    Return
                End If

                Me._displayShadow = value

                ' Since we're changing the styles, recreate the handle.
                If Me.IsHandleCreated Then
                    ' Without a handle, nothing is recreated; the new flag takes effect when the
                    ' handle is first created.
                    Me.RecreateHandle()
                End If
            End Set
        End Property

#End Region ' DisplayShadow
#End Region ' Properites Overridings

    End Class
End Namespace 'Infragistics.Win
