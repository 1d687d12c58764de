' Adds a tearaway setting and an on-demand tearaway toolbar to popup tools. The AllowTearaway
' value lives in an extra shared-props slot that this class appends after the base classes' slots.
' On deserialization the value waits in serializedAllowTearaway until Initialize copies it into
' that slot. The TearawayToolbar getter builds a uniquely keyed toolbar, adds it to the manager,
' runs the OnTearawayToolbarCreated hook and fires TearawayToolbarCreated. OnTearawayToolbarClosed
' later removes that toolbar only if the event handlers left DestroyOnClose set.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinToolbars

    'CHANGE: added new abstract base class to Popup and Tearaway Tool
    Public MustInherit Class TearawayToolBase
        Inherits PopupToolBase

        Protected Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub

        ''' <summary>
        ''' This constructor only records the serialized AllowTearaway as True or False; when it is
        ''' absent, the pending value stays Default.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)

            ' get all the serialized datamembers and properties
            For Each entry As System.Runtime.Serialization.SerializationEntry In info
                Select Case entry.Name
                    Case PropertyIds.AllowTearaway.ToString()
                        Dim localValue As Boolean
                        Dim valuePresent As Boolean
                        ' valuePresent reports whether the entry held a value; without one,
                        ' serializedAllowTearaway stays Default and Initialize leaves the shared
                        ' setting untouched.
                        localValue = CBool(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Boolean), False, valuePresent))
                        If valuePresent Then
                            If localValue Then
                                Me.serializedAllowTearaway = DefaultableBoolean.True
                            Else
                                Me.serializedAllowTearaway = DefaultableBoolean.False
                            End If
                        End If
                End Select
            Next
        End Sub

        Protected Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)

            ' Only a True value on the root tool is written, so a missing entry on load
            ' corresponds to the False default.
            If Me.ShouldSerializeAllowTearaway() Then
                info.AddValue("AllowTearaway", Me.AllowTearaway)
            End If
        End Sub

        Protected Friend Overloads Overrides Sub Initialize(ByVal parentCollection As ToolsCollectionBase)
            MyBase.Initialize(parentCollection)

            ' The field is written directly instead of through the AllowTearaway setter, so no
            ' VerifyCanBeModified check and no property-change notification happen during
            ' initialization.
            If Me.serializedAllowTearaway = DefaultableBoolean.True Then
                Me.ExtraSharedProps.allowTearawayValue = True
            ElseIf Me.serializedAllowTearaway = DefaultableBoolean.False Then
                Me.ExtraSharedProps.allowTearawayValue = False
            End If

            ' Clearing the pending value keeps a later Initialize call from applying it again.
            Me.serializedAllowTearaway = DefaultableBoolean.Default
        End Sub

        'CHANGE: Add InitializeFrom Method
        Protected Friend Overrides Sub InitializeFrom(ByVal sourceTool As ToolBase, ByVal cloneNewInstance As Boolean)
            MyBase.InitializeFrom(sourceTool, cloneNewInstance)
            Dim sourceTearawayTool As TearawayToolBase = TryCast(sourceTool, TearawayToolBase)
            If sourceTearawayTool Is Nothing Then
                Return
            End If

            If Not sourceTearawayTool Is Nothing Then
                ' Going through the setter means VerifyCanBeModified runs and a notification is
                ' raised, but only when the value actually changes.
                Me.AllowTearaway = sourceTearawayTool.AllowTearaway
            End If

            ' When an existing instance is updated rather than a new clone, the source's stored
            ' value is also copied straight into this tool's slot.
            If Not cloneNewInstance Then
                Me.ExtraSharedProps.allowTearawayValue = CType(sourceTool, TearawayToolBase).ExtraSharedProps.AllowTearaway
            End If
        End Sub

        ''' <summary>
        ''' Returns or sets if the tool allows to be teared away from its parent toolbar and opened in a window by itself (Tearaway Toolbar).
        ''' </summary>
        <LocalizedDescription("LD_TearawayToolBase_P_AllowTearaway")> _
        <LocalizedCategory("LC_Behavior")> _
        Public Property AllowTearaway() As Boolean
            Get
                ' A merged PopupMenuTool that stands for another tool reports that tool's setting.
                ' The setter is not redirected, so it writes only this tool's own slot.
                If TypeOf Me Is PopupMenuTool AndAlso Me.IsMdiMergeTool AndAlso Me.UnderlyingTool IsNot Nothing AndAlso Me.UnderlyingTool IsNot Me Then
                    Return DirectCast(Me.UnderlyingTool, TearawayToolBase).AllowTearaway
                End If

                Return Me.ExtraSharedProps.AllowTearaway
            End Get
            Set(ByVal Value As Boolean)
                Me.ExtraSharedProps.AllowTearaway = Value
            End Set
        End Property

        Protected Function ShouldSerializeAllowTearaway() As Boolean
            Return (Me.AllowTearaway AndAlso Me.IsRootTool)
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAllowTearaway()
            ' Reset uses the setter, so it raises a notification only if the value was True.
            Me.AllowTearaway = False
        End Sub

        ''' <summary>
        ''' Returns true if an instance of the toolbar used when the tool is torn off.
        ''' </summary>
        Friend ReadOnly Property IsTearawayToolbarCreated() As Boolean
            Get
                Return Me.m_tearawayToolbar IsNot Nothing
            End Get
        End Property

        Friend ReadOnly Property TearawayToolbar() As UltraToolbar
            Get
                ' A new toolbar is built when none exists, when the old one is disposed, or when
                ' the old one no longer has a ToolbarsManager.
                If Me.m_tearawayToolbar Is Nothing OrElse Me.m_tearawayToolbar.Disposed OrElse Me.m_tearawayToolbar.ToolbarsManager Is Nothing Then
                    If Me.ToolbarsManagerInControl Is Nothing Then
                        ' Building a toolbar needs a manager reached through
                        ' ToolbarsManagerInControl; without one, this throws instead of creating
                        ' an orphan toolbar.
                        Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_37"))
                    End If

                    ' The first free numeric suffix is used. For example, for key "Edit" with
                    ' "tearaway_Edit_1" and "tearaway_Edit_2" already present, the loop stops at i
                    ' = 3.
                    Dim keyPrefix As String = "tearaway_" & Me.Key & "_"
                    Dim i As Integer = 1
                    Do While (Me.ToolbarsManagerInControl.Toolbars.Exists(keyPrefix & i.ToString()))
                        i += 1
                    Loop

                    ' When an attached parent tool exists, the toolbar's owner is that parent tool
                    ' rather than this instance.
                    Me.m_tearawayToolbar = New UltraToolbar(keyPrefix & i.ToString(), If(Me.AttachedParentTool IsNot Nothing, Me.AttachedParentTool, Me), ToolbarType.Tearaway)
                    Me.m_tearawayToolbar.Text = Me.CaptionResolved

                    Me.ToolbarsManagerInControl.Toolbars.Add(Me.m_tearawayToolbar)
                    ' The hook runs after the Add, so an override such as
                    ' PopupControlContainerToolBase's docking restrictions works on a toolbar that
                    ' is already registered.
                    Me.OnTearawayToolbarCreated()

                    ' DestroyOnClose starts as False. Handlers may change it, and it is read only
                    ' after the event has fired.
                    Dim args As New TearawayToolbarCreatedEventArgs(Me.m_tearawayToolbar, False)
                    Me.ToolbarsManagerInControl.FireEvent(ToolbarEventIds.TearawayToolbarCreated, args)

                    Me.destroyTearawayToolbarOnClose = args.DestroyOnClose
                End If

                Return Me.m_tearawayToolbar
            End Get
        End Property

#Region "Reset Methods"

        Public Overrides Sub Reset()
            MyBase.Reset()

            Me.ResetAllowTearaway()
        End Sub

#End Region ' Reset Methods

#Region "TearawayToolbar"

        Private m_tearawayToolbar As UltraToolbar = Nothing

        Private destroyTearawayToolbarOnClose As Boolean = False

        ''' <summary>
        ''' Only the reference is dropped; the toolbar stays in any collection, and the next
        ''' TearawayToolbar access builds a new one.
        ''' </summary>
        Friend Sub ClearTearawayToolbar()
            Me.m_tearawayToolbar = Nothing
        End Sub

        ''' <summary>
        ''' Without the destroy flag, the toolbar is kept and reused. With it, the toolbar is
        ''' removed from the manager if it is still listed, then forgotten.
        ''' </summary>
        Friend Sub OnTearawayToolbarClosed()
            If Me.destroyTearawayToolbarOnClose AndAlso Not Me.m_tearawayToolbar Is Nothing Then
                If Not Me.ToolbarsManager Is Nothing AndAlso Not Me.ToolbarsManager.Toolbars Is Nothing AndAlso Me.ToolbarsManager.Toolbars.Contains(Me.m_tearawayToolbar) Then
                    Me.ToolbarsManager.Toolbars.Remove(Me.m_tearawayToolbar)
                End If

                Me.m_tearawayToolbar = Nothing
            End If
        End Sub

        ''' <summary>
        ''' The given toolbar is stored without being added to a collection or firing the created
        ''' event, and destroyTearawayToolbarOnClose is left as it was.
        ''' </summary>
        Friend Sub ReattachTearawayToolbar(ByVal toolbar As UltraToolbar)
            Me.m_tearawayToolbar = toolbar
        End Sub

        ''' <summary>
        ''' Invoked when a tearaway toolbar has been created.
        ''' </summary>
        Protected Overridable Sub OnTearawayToolbarCreated()
        End Sub

#End Region ' TearawayToolbar

#Region "ExtraSharedProps"

#Region "ExtraSharedPropsMemberList"


        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Protected Overrides ReadOnly Property ExtraSharedPropsCount() As Integer
            Get
                ' The base count is this class's slot index, as used by ExtraSharedProps.
                ' Subclasses such as PopupControlContainerToolBase add their slots after it in the
                ' same way.
                Return MyBase.ExtraSharedPropsCount + 1
            End Get
        End Property

#End Region ' ExtraSharedPropsMemberList

#Region "ExtraSharedProps Class"

        Private Class TearawayToolBaseExtraSharedProps
            Inherits Infragistics.Shared.SubObjectBase

            Private owningTool As TearawayToolBase = Nothing

            Friend Sub New(ByVal owningTool As TearawayToolBase)
                Me.owningTool = owningTool
            End Sub

            ''' <summary>
            ''' Being Friend lets Initialize and InitializeFrom set the value without the setter's
            ''' check and notification.
            ''' </summary>
            Friend allowTearawayValue As Boolean = False

            Friend Property AllowTearaway() As Boolean
                Get
                    Return Me.allowTearawayValue
                End Get
                Set(ByVal Value As Boolean)
                    ' Unchanged values are ignored. VerifyCanBeModified runs before the store, so
                    ' if it throws, the old value is kept.
                    If Me.allowTearawayValue <> Value Then
                        Me.owningTool.VerifyCanBeModified()

                        Me.allowTearawayValue = Value

                        ' Notify the property change.
                        '
                        Me.owningTool.CallNotifyPropChange(PropertyIds.AllowTearaway)
                    End If
                End Set
            End Property
        End Class
#End Region ' ExtraSharedProps Class

        Private ReadOnly Property ExtraSharedProps() As TearawayToolBaseExtraSharedProps
            Get
                ' The holder is created lazily on first access and kept in this class's slot.
                If Me.GetExtraSharedProps(MyBase.ExtraSharedPropsCount) Is Nothing Then
                    Dim props As New TearawayToolBaseExtraSharedProps(Me)

                    Me.SetExtraSharedProps(props, MyBase.ExtraSharedPropsCount)
                End If

                Return DirectCast(Me.GetExtraSharedProps(MyBase.ExtraSharedPropsCount), TearawayToolBaseExtraSharedProps)
            End Get
        End Property

#End Region ' ExtraSharedProps

        ''' <summary>
        ''' Default means no deserialized value is waiting to be applied.
        ''' </summary>
        Private serializedAllowTearaway As DefaultableBoolean = DefaultableBoolean.Default

    End Class

End Namespace
