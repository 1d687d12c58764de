' Holds the command, parameters, enabled flag and action type attached to an appointment, and
' starts the command as a process on request. Each property getter resolves an effective value. It
' uses the local field when there is no owning appointment or no recurring root; otherwise it
' takes a dirty variance's value, and failing that the recurring root's. On a recurrence
' occurrence, setters create a variance through the owning appointment, route the value to it and
' mark that sub-property dirty. Binary serialization writes only values that differ from the
' defaults, and a nested type converter lets designer code recreate the object through its
' parameterless constructor.
#Region "Imports"

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Text
Imports System.Drawing
Imports System.CodeDom
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Runtime.Remoting
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters
Imports System.Windows.Forms
Imports System.Globalization
Imports System.Diagnostics

Imports Infragistics.Win.UltraWinSchedule
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.Layout
Imports Infragistics.Win.CalcEngine
Imports Infragistics.Shared.Serialization

#End Region ' Imports

Namespace Infragistics.Win.UltraWinSchedule

    ''' <summary>
    ''' The converter attribute lets designer code generation turn an instance into an
    ''' InstanceDescriptor. Serializable together with ISerializable routes binary serialization
    ''' through GetObjectData and the protected constructor.
    ''' </summary>
    <TypeConverter(GetType(AppointmentAction.AppointmentActionTypeConverter))> _
    <Serializable()> _
    Public Class AppointmentAction
        Inherits SubObjectBase
        Implements ISerializable

#Region "Member Variables"

        ' Variables for each property 
        '
#Region "Property Variables (defaults)"

        ''' <summary>
        ''' The Reset methods and the ShouldSerialize checks both read these defaults; GetObjectData
        ''' never writes a value that equals its default.
        ''' </summary>
        Private Const commandDefault As String = ""
        Private Const enabledDefault As Boolean = True
        Private Const parametersDefault As String = ""
        Private Const typeDefault As AppointmentActionType = AppointmentActionType.ExecuteProgram

#End Region ' Property Variables (defaults)

#Region "Property Variables (values)"

        ''' <summary>
        ''' Raw values for this action. The public getters return them only when no recurring root
        ''' or variance supplies the value, and the ShouldSerialize checks compare these fields
        ''' rather than the resolved values.
        ''' </summary>
        Private commandValue As String
        Private enabledValue As Boolean
        Private parametersValue As String
        Private typeValue As AppointmentActionType
#End Region ' Property Variables (values)

        ''' <summary>
        ''' Both owners stay Nothing for instances built by the parameterless or deserialization
        ''' constructor until InitCalendarInfo attaches them; with no appointment, every setter
        ''' writes its field directly.
        ''' </summary>
        Private owningCalendarInfo As UltraCalendarInfo = Nothing
        Private owningAppointment As Appointment = Nothing

#End Region ' Member Variables

#Region "Constructor"

        ''' <summary>
        ''' Creates an instance with no owners; the type converter's InstanceDescriptor points
        ''' designer code at this constructor.
        ''' </summary>
        Public Sub New()
        End Sub

        Friend Sub New(ByVal owningCalendarInfo As UltraCalendarInfo, ByVal owningAppointment As Appointment)
            Me.owningCalendarInfo = owningCalendarInfo
            Me.owningAppointment = owningAppointment

            ' Reset runs after the owners are attached, so the defaults go through the owner-aware
            ' setters.
            Me.Reset()
        End Sub

#End Region ' Constructor

#Region "Reset Method"

        ''' <summary>
        ''' Restores every property, Tag included, to its default by calling each Reset method, and
        ''' each of those goes through a public setter. The suspend and resume calls are paired in
        ''' Try/Finally, so the appointment is resumed even if one of the resets throws.
        ''' </summary>
        Public Sub Reset()
            Try
                If Me.owningAppointment IsNot Nothing Then
                    Me.owningAppointment.SuspendVarianceCreation()
                End If

                Me.ResetCommand()
                Me.ResetEnabled()
                Me.ResetParameters()
                Me.ResetTag()
                Me.ResetType()
            Finally
                If Me.owningAppointment IsNot Nothing Then
                    Me.owningAppointment.ResumeVarianceCreation()
                End If
            End Try
        End Sub

#End Region ' Reset Method

#Region "Serialization"

#Region "Constructor for deserialization"

        ''' <summary>
        ''' Rebuilds state from the entries GetObjectData wrote. The owners are cleared and Reset
        ''' runs first, so every property starts at its default; an entry missing from the stream,
        ''' such as Enabled when it was True, keeps that default. Entry names the Select does not
        ''' know are skipped. Fields are assigned directly, so no change notification is raised.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            Me.owningCalendarInfo = Nothing
            Me.owningAppointment = Nothing

            Me.Reset()

            Dim member As SerializationEntry

            Dim enumerator As SerializationInfoEnumerator = info.GetEnumerator()

            While enumerator.MoveNext

                member = enumerator.Current

                Select Case member.Name

                    Case "Command"
                        ' The current field value is passed along with the entry and the target
                        ' type. Each case name must match exactly the name GetObjectData uses for
                        ' that value.
                        Me.commandValue = DirectCast(Utils.DeserializeProperty(member, GetType(String), Me.commandValue), String)

                    Case "Enabled"
                        Me.enabledValue = DirectCast(Utils.DeserializeProperty(member, GetType(Boolean), Me.enabledValue), Boolean)

                    Case "Parameters"
                        Me.parametersValue = DirectCast(Utils.DeserializeProperty(member, GetType(String), Me.parametersValue), String)

                    Case TagSerializationName
                        ' Tag uses the base class's serialization name and is taken as the raw
                        ' entry value with no type conversion.
                        Me.Tag = member.Value

                    Case "Type"
                        Me.typeValue = DirectCast(Utils.DeserializeProperty(member, GetType(AppointmentActionType), Me.typeValue), AppointmentActionType)

                End Select

            End While
        End Sub

#End Region ' Constructor for deserialization

#Region "Methods for serialization"

        ' 5/17/02 UWC90
        ' Changed the method to sub.
        ' Save the state of the object to the specified SerializationInfo object.
        '
        Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData

            ' Only non-default values are written, so the deserialization constructor falls back
            ' to defaults for the rest. VB treats Nothing as equal to an empty string, so a
            ' Nothing command counts as the default and is not written.
            If Me.ShouldSerializeCommand() Then
                Utils.SerializeProperty(info, "Command", Me.commandValue)
            End If
            If Me.ShouldSerializeEnabled() Then
                Utils.SerializeProperty(info, "Enabled", Me.enabledValue)
            End If
            If Me.ShouldSerializeParameters() Then
                Utils.SerializeProperty(info, "Parameters", Me.parametersValue)
            End If
            ' Tag is handed to the base class helper instead of being checked by a ShouldSerialize
            ' call here.
            Me.SerializeTag(info)
            If Me.ShouldSerializeType() Then
                Utils.SerializeProperty(info, "Type", Me.typeValue)
            End If

        End Sub

        ''' <summary>
        ''' Returns True when any property, Tag included, differs from its default; for example,
        ''' with only Enabled set to False the result is True.
        ''' </summary>
        Friend Function ShouldSerialize() As Boolean
            Return Me.ShouldSerializeCommand() OrElse _
                    Me.ShouldSerializeEnabled() OrElse _
                    Me.ShouldSerializeParameters() OrElse _
                    Me.ShouldSerializeTag() OrElse _
                    Me.ShouldSerializeType()
        End Function

#End Region ' Methods for serialization

#End Region ' Serialization

#Region "InitCalendarInfo"

        ' 2/19/04 WTB852
        Friend Sub InitCalendarInfo(ByVal owningCalendarInfo As UltraCalendarInfo, ByVal owningAppointment As Appointment)
            ' Unlike the owner constructor, this attaches owners without resetting, so an action
            ' that was deserialized keeps the values it read. From then on its getters resolve
            ' through the appointment.
            Me.owningCalendarInfo = owningCalendarInfo
            Me.owningAppointment = owningAppointment
        End Sub

#End Region ' InitCalendarInfo

#Region "CalendarInfo"

        ''' <summary>
        ''' Hidden from the property grid, from IntelliSense and from designer code, so it is never
        ''' persisted with the action.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Public ReadOnly Property CalendarInfo() As UltraCalendarInfo
            Get
                Return Me.owningCalendarInfo
            End Get
        End Property

#End Region ' CalendarInfo

#Region "Appointment"

        ''' <summary>
        ''' Not persisted by the designer; the value comes only from the owner constructor or from
        ''' InitCalendarInfo.
        ''' </summary>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property Appointment() As Appointment
            Get
                Return Me.owningAppointment
            End Get
        End Property

#End Region ' Appointment

#Region "Command"

        <LocalizedDescription("LD_AppointmentAction_P_Command")> _
        <LocalizedCategory("LC_Behavior")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property Command() As String
            Get
                ' A detached action, an appointment without a recurring root, or a disposed
                ' appointment answers from the local field.
                Dim appt As Appointment = Me.Appointment
                If appt Is Nothing Then
                    Return Me.commandValue
                End If

                '2/21/06 BR10072 - This fix relates to BR09457 - If the IsRecurringAppointmentRoot is True,
                'there is no need to create the occurrence because the root has the variance.
                If appt.RecurringAppointmentRoot Is Nothing OrElse appt.Disposed Then
                    Return Me.commandValue
                End If

                ' For an occurrence, a variance whose Action_Command flag is dirty wins. If that
                ' variance is the appointment itself, its value lives in this action's own field.
                Dim variance As Appointment = appt.Variance
                If variance IsNot Nothing AndAlso variance.IsPropertyValueDirty(AppointmentPropIds.Action_Command) Then

                    If variance IsNot appt Then
                        Return variance.Action.Command
                    End If

                    Return Me.commandValue
                End If

                ' Otherwise the occurrence inherits the root's command, so a change on the root
                ' shows on every occurrence that has no variance for this sub-property.
                Return appt.RecurringAppointmentRoot.Action.Command
            End Get
            Set(ByVal value As String)
                ' The comparison is against the resolved value, so assigning the command an
                ' occurrence already inherits creates no variance. VB string comparison also
                ' treats Nothing and an empty string as equal here.
                If value <> Me.Command Then
                    Dim dirtyAppt As Boolean = True
                    Dim appt As Appointment = Me.Appointment

                    If appt Is Nothing Then
                        Me.commandValue = value
                        Me.NotifyPropChange(PropertyIds.Command)
                    Else
                        ' A root or a non-recurring appointment owns its value, so the value is
                        ' stored here and the notification is raised below.
                        If appt.IsRecurringAppointmentRoot OrElse appt.RecurringAppointmentRoot Is Nothing Then
                            Me.commandValue = value
                        Else
                            ' The variance is created first so that appt.Variance below can return
                            ' it.
                            appt.MakeVarianceHelper()

                            Dim varianceAppt As Appointment

                            ' 4/19/07 
                            ' Use the variance of the appt so all of the root 
                            ' variances are configured correctly either way.
                            ' Moved here.
                            ' Don't variance the Action property if one of the sub-properties is already varianced.
                            varianceAppt = appt.Variance
                            ' When the variance is a separate object, the value is assigned
                            ' through its Action, whose own setter raises the notification. This
                            ' action therefore stays silent so the change is not reported twice.
                            If varianceAppt IsNot Nothing AndAlso Not Object.ReferenceEquals(varianceAppt, appt) Then
                                varianceAppt.Action.Command = value

                                dirtyAppt = False
                            Else
                                Me.commandValue = value
                            End If

                            ' Marks the sub-property dirty on the occurrence, so from now on the
                            ' getter reads the variance's value instead of the root's.
                            appt.DirtyPropertyValue(AppointmentPropIds.Action_Command)
                        End If

                        If dirtyAppt Then
                            Me.NotifyPropChange(PropertyIds.Command)
                        End If
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Compares the raw field, so an occurrence that only inherits a command from its root
        ''' reports nothing to serialize.
        ''' </summary>
        Protected Function ShouldSerializeCommand() As Boolean
            Return Not (Me.commandValue = AppointmentAction.commandDefault)
        End Function

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetCommand()
            ' Goes through the setter, so the same root, variance and notification rules apply to
            ' a reset.
            Me.Command = AppointmentAction.commandDefault
        End Sub

#End Region ' Command

#Region "Enabled"

        <LocalizedDescription("LD_AppointmentAction_P_Enabled")> _
        <LocalizedCategory("LC_Behavior")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property Enabled() As Boolean
            Get
                Dim appt As Appointment = Me.Appointment
                If appt Is Nothing Then
                    Return Me.enabledValue
                End If

                '2/21/06 BR10072 - This fix relates to BR09457 - If the IsRecurringAppointmentRoot is True,
                'there is no need to create the occurrence because the root has the variance.
                If appt.RecurringAppointmentRoot Is Nothing OrElse appt.Disposed Then
                    Return Me.enabledValue
                End If

                Dim variance As Appointment = appt.Variance
                ' Resolves the same way as Command, keyed on the Action_Enabled dirty flag.
                If variance IsNot Nothing AndAlso variance.IsPropertyValueDirty(AppointmentPropIds.Action_Enabled) Then

                    If variance IsNot appt Then
                        Return variance.Action.Enabled
                    End If

                    Return Me.enabledValue
                End If

                Return appt.RecurringAppointmentRoot.Action.Enabled
            End Get
            Set(ByVal value As Boolean)
                ' Compared against the resolved value; for example, on an occurrence whose root is
                ' disabled, assigning False does nothing at all.
                If Me.Enabled <> value Then
                    Dim dirtyAppt As Boolean = True
                    Dim appt As Appointment = Me.Appointment

                    If appt Is Nothing Then
                        Me.enabledValue = value
                        Me.NotifyPropChange(PropertyIds.Enabled)
                    Else

                        If appt.IsRecurringAppointmentRoot OrElse appt.RecurringAppointmentRoot Is Nothing Then
                            Me.enabledValue = value
                        Else

                            appt.MakeVarianceHelper()

                            Dim varianceAppt As Appointment

                            ' 4/19/07 
                            ' Use the variance of the appt so all of the root 
                            ' variances are configured correctly either way.
                            ' Moved here.
                            ' Don't variance the Action property if one of the sub-properties is already varianced.
                            varianceAppt = appt.Variance
                            If varianceAppt IsNot Nothing AndAlso Not Object.ReferenceEquals(varianceAppt, appt) Then
                                ' The variance's Action raises the notification, so dirtyAppt is
                                ' cleared to suppress a second one here.
                                varianceAppt.Action.Enabled = value

                                dirtyAppt = False
                            Else
                                Me.enabledValue = value
                            End If

                            ' After this, the getter takes Enabled from the variance instead of
                            ' the root.
                            appt.DirtyPropertyValue(AppointmentPropIds.Action_Enabled)
                        End If

                        If dirtyAppt Then
                            Me.NotifyPropChange(PropertyIds.Enabled)
                        End If
                    End If
                End If
            End Set
        End Property

        Protected Function ShouldSerializeEnabled() As Boolean
            ' The default is True, so only a False field is serialized.
            Return Not (Me.enabledValue = AppointmentAction.enabledDefault)
        End Function

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetEnabled()
            Me.Enabled = AppointmentAction.enabledDefault
        End Sub

#End Region ' Enabled

#Region "Parameters"

        <LocalizedDescription("LD_AppointmentAction_P_Parameters")> _
        <LocalizedCategory("LC_Behavior")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property Parameters() As String
            Get
                Dim appt As Appointment = Me.Appointment
                If appt Is Nothing Then
                    Return Me.parametersValue
                End If

                '2/21/06 BR10072 - This fix relates to BR09457 - If the IsRecurringAppointmentRoot is True,
                'there is no need to create the occurrence because the root has the variance.
                If appt.RecurringAppointmentRoot Is Nothing OrElse appt.Disposed Then
                    Return Me.parametersValue
                End If

                Dim variance As Appointment = appt.Variance
                ' Resolves the same way as Command, keyed on the Action_Parameters dirty flag.
                If variance IsNot Nothing AndAlso variance.IsPropertyValueDirty(AppointmentPropIds.Action_Parameters) Then

                    If variance IsNot appt Then
                        Return variance.Action.Parameters
                    End If

                    Return Me.parametersValue
                End If

                Return appt.RecurringAppointmentRoot.Action.Parameters
            End Get
            Set(ByVal value As String)
                ' As with Command, an assignment equal to the inherited or variance value is
                ' ignored, and Nothing equals an empty string.
                If value <> Me.Parameters Then
                    Dim dirtyAppt As Boolean = True
                    Dim appt As Appointment = Me.Appointment

                    If appt Is Nothing Then
                        Me.parametersValue = value
                        Me.NotifyPropChange(PropertyIds.Parameters)
                    Else
                        If appt.IsRecurringAppointmentRoot OrElse appt.RecurringAppointmentRoot Is Nothing Then
                            Me.parametersValue = value
                        Else
                            appt.MakeVarianceHelper()

                            Dim varianceAppt As Appointment

                            ' 4/19/07 
                            ' Use the variance of the appt so all of the root 
                            ' variances are configured correctly either way.
                            ' Moved here.
                            ' Don't variance the Action property if one of the sub-properties is already varianced.
                            varianceAppt = appt.Variance
                            If varianceAppt IsNot Nothing AndAlso Not Object.ReferenceEquals(varianceAppt, appt) Then
                                varianceAppt.Action.Parameters = value

                                dirtyAppt = False
                            Else
                                Me.parametersValue = value
                            End If

                            ' After this, the getter takes Parameters from the variance instead of
                            ' the root.
                            appt.DirtyPropertyValue(AppointmentPropIds.Action_Parameters)
                        End If

                        If dirtyAppt Then
                            Me.NotifyPropChange(PropertyIds.Parameters)
                        End If
                    End If
                End If
            End Set
        End Property

        Protected Function ShouldSerializeParameters() As Boolean
            ' Compares the raw field, so parameters inherited from a root are not serialized by an
            ' occurrence's action.
            Return Not (Me.parametersValue = AppointmentAction.parametersDefault)
        End Function

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetParameters()
            Me.Parameters = AppointmentAction.parametersDefault
        End Sub

#End Region ' Parameters

#Region "Type"

        <LocalizedDescription("LD_AppointmentAction_P_Type")> _
        <LocalizedCategory("LC_Behavior")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property Type() As AppointmentActionType
            Get
                Dim appt As Appointment = Me.Appointment
                If appt Is Nothing Then
                    Return Me.typeValue
                End If

                '2/21/06 BR10072 - This fix relates to BR09457 - If the IsRecurringAppointmentRoot is True,
                'there is no need to create the occurrence because the root has the variance.
                If appt.RecurringAppointmentRoot Is Nothing OrElse appt.Disposed Then
                    Return Me.typeValue
                End If

                Dim variance As Appointment = appt.Variance
                ' Resolves the same way as Command, keyed on the Action_Type dirty flag.
                If variance IsNot Nothing AndAlso variance.IsPropertyValueDirty(AppointmentPropIds.Action_Type) Then

                    If variance IsNot appt Then
                        Return variance.Action.Type
                    End If

                    Return Me.typeValue
                End If

                Return appt.RecurringAppointmentRoot.Action.Type
            End Get
            Set(ByVal value As AppointmentActionType)
                ' An assignment equal to the resolved type is ignored, so no variance or
                ' notification results from it.
                If value <> Me.Type Then
                    Dim dirtyAppt As Boolean = True
                    Dim appt As Appointment = Me.Appointment

                    If appt Is Nothing Then
                        Me.typeValue = value
                        Me.NotifyPropChange(PropertyIds.Type)
                    Else
                        If appt.IsRecurringAppointmentRoot OrElse appt.RecurringAppointmentRoot Is Nothing Then
                            Me.typeValue = value
                        Else

                            appt.MakeVarianceHelper()

                            Dim varianceAppt As Appointment
                            ' 4/19/07 
                            ' Use the variance of the appt so all of the root 
                            ' variances are configured correctly either way.
                            ' Moved here.
                            ' Don't variance the Action property if one of the sub-properties is already varianced.
                            varianceAppt = appt.Variance
                            If varianceAppt IsNot Nothing AndAlso Not Object.ReferenceEquals(varianceAppt, appt) Then
                                varianceAppt.Action.Type = value

                                dirtyAppt = False
                            Else
                                Me.typeValue = value
                            End If

                            ' After this, the getter takes Type from the variance instead of the
                            ' root.
                            appt.DirtyPropertyValue(AppointmentPropIds.Action_Type)
                        End If

                        If dirtyAppt Then
                            Me.NotifyPropChange(PropertyIds.Type)
                        End If
                    End If
                End If
            End Set
        End Property

        Protected Function ShouldSerializeType() As Boolean
            ' Only a type other than ExecuteProgram is serialized.
            Return Not (Me.typeValue = AppointmentAction.typeDefault)
        End Function

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetType()
            Me.Type = AppointmentAction.typeDefault
        End Sub

#End Region ' Type

#Region "Invoke"

        ' 5/26/05 - NAS 5.2 Extender Provider
        '
        Public Function Invoke() As Process
            ' Starts the command with a normal window style.
            Return Me.Invoke(ProcessWindowStyle.Normal)
        End Function

        ''' <summary>
        ''' Runs the resolved Command with Parameters as its argument string, wrapped between the
        ''' calendar's before and after events.
        ''' </summary>
        Public Function Invoke(ByVal windowStyle As ProcessWindowStyle) As Process
            ' 5/26/05 - NAS 5.2 Extender Provider
            ' Make sure the command is not null before hitting the end result
            ' of a null exception when running in the designer.
            '
            ' v5.3.06 - DNF274
            ' Check also for the null string, which would occur when the absence of a 
            ' command has been serialized     
            If Me.Command Is Nothing OrElse Me.Command.Length = 0 Then
                ' An unset or empty command returns Nothing before any event fires.
                Return Nothing
            End If

            ' From here an owning appointment with a calendar info is required. If a before-event
            ' handler cancels, the method returns Nothing and the after event is not raised.
            Dim e As New CancelableAppointmentEventArgs(Me.owningAppointment)
            Me.owningAppointment.CalendarInfo.FireBeforeInvokeAppointmentAction(e)

            If e.Cancel Then
                Return Nothing
            End If

            ' 9/16/2008 - BR35849
            Dim filePath As String = If(Me.Command Is Nothing, Nothing, Me.Command.Trim())

            ' The trimmed command becomes the file name, and Parameters is passed unchanged as the
            ' argument string.
            Dim pinfo As New ProcessStartInfo(filePath, Me.Parameters)
            pinfo.WindowStyle = windowStyle

            Dim startedProcess As Process = Nothing
            Try
                ' Any failure to start is swallowed and leaves Nothing as the result.
                ' Process.Start can also return Nothing when no new process is started, for
                ' example when an existing process opens a document.
                startedProcess = Process.Start(pinfo)
            Catch
            End Try

            ' Raised whether or not the process started, so handlers must check the returned
            ' process to know the outcome.
            Me.owningAppointment.CalendarInfo.FireAfterInvokeAppointmentAction( _
                New AppointmentEventArgs(Me.owningAppointment))

            Return startedProcess
        End Function

#End Region ' Invoke

#Region "Clone"

        ' 3/9/04 Fixing undo
        ' 
        Friend Function Clone() As AppointmentAction
            ' The copy shares the same owners. Its fields receive values read through the getters,
            ' which for an occurrence means the root or variance values, and writing the fields
            ' directly skips the setters' variance handling and notifications.
            Dim info As New AppointmentAction(Me.owningCalendarInfo, Me.owningAppointment)
            info.commandValue = Me.Command
            info.parametersValue = Me.Parameters
            info.enabledValue = Me.Enabled
            info.typeValue = Me.Type
            info.tagValue = Me.Tag
            Return info
        End Function

#End Region ' Clone

#Region "AppointmentActionTypeConverter Class"

        ''' <summary>
        ''' Lets designer code generation express an action as a call to its parameterless
        ''' constructor.
        ''' </summary>
        Public NotInheritable Class AppointmentActionTypeConverter
            Inherits TypeConverter

#Region "CanConvertTo"

            Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean

                ' InstanceDescriptor is reported as a supported target so the designer asks
                ' ConvertTo for one.
                If destinationType Is GetType(InstanceDescriptor) Then
                    Return True
                End If

                Return MyBase.CanConvertTo(context, destinationType)

            End Function

#End Region ' CanConvertTo

#Region "ConvertTo"

            Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object

                If destinationType Is Nothing Then
                    ' A missing destination type throws before any conversion is tried.
                    Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_28"))
                End If

                If destinationType Is GetType(InstanceDescriptor) Then

                    Dim action As AppointmentAction = Nothing

                    If TypeOf value Is AppointmentAction Then
                        action = DirectCast(value, AppointmentAction)

                        ' 5/22/09 TFS14005
                        ' Serialize using the no arg constructor so that the default
                        ' values are not serialized.
                        '
                        Dim actionType As System.Type = GetType(AppointmentAction)
                        Dim ctor As ConstructorInfo
                        ' An empty type array selects the public parameterless constructor. With
                        ' no arguments and isComplete set to False, the serializer treats the
                        ' instance as not fully described, so it then writes the visible
                        ' properties one by one. It finds the ShouldSerialize methods by naming
                        ' convention and skips properties still at their defaults.
                        ctor = actionType.GetConstructor(New System.Type(-1) {})
                        If ctor IsNot Nothing Then
                            Return New InstanceDescriptor(ctor, New Object(-1) {}, False)
                        End If
                    End If

                End If

                ' Any other value or destination type falls back to the base converter.
                Return MyBase.ConvertTo(context, culture, value, destinationType)

            End Function

#End Region ' ConvertTo

        End Class ' AppointmentActionTypeConverter Class

#End Region ' AppointmentActionTypeConverter Class

    End Class

End Namespace
