Imports System.ComponentModel
Imports System.Drawing.Imaging

Namespace Infragistics.Win.UltraWinToolbars
    '/ <summary>
    '/ A button tool that will be added as a child tool of an embeddable ultratoolbar that is used to dock TaskPaneBase-derived controls.
    '/ </summary>
    Friend Class TaskPaneNavigationTool
        Inherits Infragistics.Win.UltraWinToolbars.ButtonTool


#Region "Private Vars"

        ''' <summary>
        ''' The toolbar that receives this tool's clicks through ProcessNavigationButton.
        ''' </summary>
        Private owner As UltraTaskPaneToolbar
        Private navigationToolType As TaskPaneNavigationToolType

#End Region

#Region "Constructor"

        Friend Sub New(ByVal owner As UltraTaskPaneToolbar, ByVal toolType As TaskPaneNavigationToolType)
            ' The tool is created without a key.
            MyBase.New(Nothing)

            Me.owner = owner
            Me.navigationToolType = toolType

            ' Call the OnAddedToCollection method which will add the tool to the
            ' NewToolCollection queue so it can be initialized (or added to as at
            ' the user design time) when the UltraToolbarsManager gets synchronized
            ' next time. In our case, the taskpane toolbar is not embeddable 
            ' so these tools don't make it into the main tools collection on the 
            ' tbar manager and don't persist nor do they develop into runtime 
            ' instances.
            '
            MyBase.OnAddedToCollection(owner.Tools)

            ' let the tool know that it shouldn't try to do any serialization or 
            ' anything like that, since framework never created it
            '
            Me.SharedProps.InternalSetRootTool(Me)
        End Sub

#End Region

#Region "TaskPaneNavigationTool (properties)"

        '/ <summary>
        '/ Returns the UltraTaskPaneToolbar that's hosting this tool.
        '/ </summary>
        Friend ReadOnly Property OwningTaskPaneToolbar() As UltraTaskPaneToolbar
            Get
                Return Me.owner
            End Get
        End Property

        '/ <summary>
        '/ Returns the type of navigation button represented by a TaskPaneNavigationTool.
        '/ </summary>
        Public ReadOnly Property ToolType() As TaskPaneNavigationToolType
            Get
                Return Me.navigationToolType
            End Get
        End Property

#End Region

#Region "Internal utility properties"

        ''' <summary>
        ''' Home always has one text. Back and Forward read "Previous" and "Next" only when the
        ''' owning toolbar uses the Linear style; with no owning toolbar they use the Back and
        ''' Forward wording.
        ''' </summary>
        Friend ReadOnly Property ToolTipText() As String
            Get
                Dim isBackAndForwardStyle As Boolean = Me.OwningTaskPaneToolbar Is Nothing _
                    OrElse Me.OwningTaskPaneToolbar.NavigationButtonStyle <> NavigationButtonStyle.Linear

                Select Case Me.navigationToolType
                    Case TaskPaneNavigationToolType.Home
                        Return SR.GetString("TaskPaneHomeButtonToolTip")

                    Case TaskPaneNavigationToolType.Back
                        If Not isBackAndForwardStyle Then
                            Return SR.GetString("TaskPanePreviousButtonToolTip")
                        End If

                        Return SR.GetString("TaskPaneBackButtonToolTip")

                    Case TaskPaneNavigationToolType.Forward
                        If Not isBackAndForwardStyle Then
                            Return SR.GetString("TaskPaneNextButtonToolTip")
                        End If

                        Return SR.GetString("TaskPaneForwardButtonToolTip")

                    Case Else
                        ' Unknown tool types get no tooltip.
                        Return String.Empty
                End Select
            End Get
        End Property


#End Region


#Region "Overriden Properties & Methods"

        Protected Friend Overrides Function CalculateLogicalSizeOfToolInstance() As System.Drawing.Size
            If Me.OwnerIsMenuInternal Then
                Return MyBase.CalculateLogicalSizeOfToolInstance()
            Else
                ' On toolbars the size is MinimumSize, which changes with MSColors.
                Return Me.MinimumSize
            End If
        End Function

        Protected Friend Overrides Function Clone(ByVal cloneNewInstance As Boolean) As ToolBase
            ' The clone keeps the same owner and tool type, so clicking it navigates the same
            ' toolbar the same way.
            Dim newTool As New TaskPaneNavigationTool(Me.owner, Me.navigationToolType)

            Call newTool.InitializeFrom(Me, cloneNewInstance)
            Return newTool
        End Function

        Protected Friend Overrides Function GetColorRemapTable( _
                                                                ByVal image As Object, _
                                                                ByVal isOnToolbar As Boolean _
                                                                ) As System.Drawing.Imaging.ColorMap()

            ' This remap is used only when MSColors is Nothing; otherwise the base table applies.
            If Nothing Is ToolbarsManager.MSColors Then
                ' Converting "cyan" pixels to black to follow WinSystem color
                ' scheme.
                ' 
                Dim remap(1) As ColorMap
                remap(0) = New ColorMap
                remap(0).OldColor = Color.Cyan
                remap(0).NewColor = SystemColors.ControlText

                ' This is for the toolbar textured around the image.
                '
                remap(1) = New ColorMap
                remap(1).OldColor = Color.Magenta
                ' Magenta pixels become mid gray (128, 128, 128).
                remap(1).NewColor = Color.FromArgb(128, 128, 128)

                Return remap
            End If

            Return MyBase.GetColorRemapTable(image, isOnToolbar)
        End Function

        <System.ComponentModel.BrowsableAttribute(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overrides ReadOnly Property MinimumSize() As System.Drawing.Size
            Get
                'We need to check the MSColors property here starting VS2005 otherwise
                'we never get the correct size for the navigation tool as these two properties
                'often conflict with each other.
                If Not Nothing Is Me.ToolbarsManager AndAlso Nothing Is Me.ToolbarsManager.MSColors Then
                    Return New System.Drawing.Size(17, 17)
                End If

                Return New System.Drawing.Size(19, 19)
            End Get
        End Property

        Protected Friend Overrides Sub OnShortcutKeyPressed()
            ' A shortcut key does the same as a click.
            Me.OnToolClick()
        End Sub


        Protected Friend Overrides Sub OnToolClick()
            ' owner cannot be Nothing here, because the constructor already dereferences
            ' owner.Tools.
            Me.owner.ProcessNavigationButton(Me.navigationToolType)
        End Sub


        Protected Overrides Sub ResolveAppearancePhase( _
                                                       ByVal phase As AppearanceResolutionPhase, _
                                                       ByVal manager As UltraToolbarsManager, _
                                                       ByVal menuSettings As MenuSettings, _
                                                       ByVal toolbarSettings As ToolbarSettings, _
                                                       ByRef appearance As AppearanceData, _
                                                       ByRef requestedProps As AppearancePropFlags, _
                                                       ByVal editArea As Boolean, _
                                                       ByVal drawAsActive As Boolean, _
                                                       ByVal drawAsPressed As Boolean, _
                                                       ByVal largeImages As Boolean _
                                                       )

            ' The image comes from the manager per ToolType, only in the Base phase and only when
            ' the image is requested; other phases resolve normally.
            If phase = AppearanceResolutionPhase.Base _
                AndAlso (requestedProps And AppearancePropFlags.Image) = AppearancePropFlags.Image Then

                appearance.Image = manager.GetTaskPaneNavigationBitmap(Me.ToolType)

                ' Reset the Image bit so base resolution logic doesn't try to resolve it
                '
                requestedProps = requestedProps And (Not AppearancePropFlags.Image)
            End If

            MyBase.ResolveAppearancePhase( _
                phase, manager, menuSettings, toolbarSettings, _
                appearance, requestedProps, editArea, drawAsActive, _
                drawAsPressed, largeImages _
                )

        End Sub

#End Region

    End Class
End Namespace
