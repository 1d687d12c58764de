' Binds the calendar's notes to a data source by supplying the pieces the binding base class
' leaves open. The base class's list-change handling and full synchronization add, remove, clear
' and dirty items only through ItemList, so NotesAdapter turns those calls into NotesCollection
' helper calls on the owner's Notes. DataBoundItemCreator builds one Note per bound row. The
' member-name properties keep stripped field names in the base PropertyNames array, indexed by
' NotesDataBindingPropertyId, then rebuild the descriptors and raise the matching notification
' from notificationMapping. The date format string and provider are used only by
' ConvertDateTimeHelper.
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinSchedule

    ''' <summary>
    '''    Summary of NotesDataBinding.
    ''' </summary>
    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class NotesDataBinding
        Inherits DataBindingsBase

#Region "Notes DataBinding related code"

#Region "Nested class NotesAdapter"

        ''' <summary>
        ''' Presents the owner's NotesCollection as the item list that the base class walks, shifts
        ''' and rebuilds during synchronization. It holds no items of its own, so every count, index
        ''' and enumeration reflects the live collection.
        ''' </summary>
        Private Class NotesAdapter
            Inherits DataBoundItemsBase

            Private notes As NotesCollection

            Public Sub New(ByVal notes As NotesCollection)
                Me.notes = notes
            End Sub

            ''' <summary>
            ''' The base class passes True after the list's property descriptors change and False
            ''' after item-level syncs, so every note is dirtied only on schema changes. The
            ''' collection-changed and Note property notifications are raised in both cases.
            ''' </summary>
            Public Overrides Sub DirtyList(ByVal dirtyEveryItem As Boolean)
                If (dirtyEveryItem) Then
                    Me.notes.DirtyAllNotes()
                End If

                Me.notes.CollectionChanged()

                Me.notes.NotifyPropChange(PropertyIds.Note)
            End Sub

            ''' <summary>
            ''' FullSynchronization calls this after it has cloned each matched note, and then it
            ''' re-adds the clones in bound-list order.
            ''' </summary>
            Public Overrides Sub Clear()
                Me.notes.ClearHelper(False)
            End Sub

            ''' <summary>
            ''' A value that is not a Note becomes Nothing through TryCast and is passed to
            ''' AddNoteHelper unchanged.
            ''' </summary>
            Public Overrides Function Add(ByVal value As Object) As Int32
                Dim item As Note = TryCast(value, Note)
                Return Me.notes.AddNoteHelper(item)
            End Function

            Public Overrides ReadOnly Property Count() As Int32
                Get
                    Return Me.notes.Count
                End Get
            End Property

            ''' <summary>
            ''' Removes by looking up the note at the position first. The base ItemDeleted branch
            ''' relies on positions matching its enumeration order over this adapter.
            ''' </summary>
            Public Overrides Sub RemoveAt(ByVal index As Int32)
                Me.notes.RemoveHelper(Me.notes(index))
            End Sub

            Public Overrides Property Item(ByVal index As Int32) As Object
                Get
                    Return Me.notes(index)
                End Get
                Set(ByVal Value As Object)
                End Set
            End Property

            Public Overrides Function GetEnumerator() As System.Collections.IEnumerator
                Return Me.notes.GetEnumerator()
            End Function
        End Class

#End Region ' Nested class NotesAdapter

#Region "Private Member Variables"
        Private _dateTimeFormatString As String = Nothing
        Private _dateTimeFormatInfo As System.IFormatProvider = Nothing
        Private _notesAdapter As NotesAdapter = Nothing
        Private _allPropertiesMemberSerializationMode As DateSerializationMode = DateSerializationMode.SerializeDatesAsUniversalTime
        Private _dateMembersSerializationMode As DateSerializationMode = DateSerializationMode.SerializeDatesAsLocalTime
#End Region ' Private Member Variables

#Region "Constructor..."
        ''' <summary>
        ''' The base constructor sizes both the PropertyNames and PropertyDescriptors arrays from
        ''' this count. GetPropertyName, SetPropertyName and notificationMapping index by the raw
        ''' enum value, so every member id used here must be below that count.
        ''' </summary>
        Friend Sub New(ByVal ownerCalendarInfo As UltraCalendarInfo)
            ' Pass the current count of the number of columns the Notes can
            ' currently work against to the base class constructor since it allocates
            ' storage based on this value.
            MyBase.New(ownerCalendarInfo, System.Enum.GetNames(GetType(NotesDataBindingPropertyId)).Length - 4)
            ' The owner must already expose its Notes collection. The adapter keeps this reference
            ' for the life of the binding.
            _notesAdapter = New NotesAdapter(Me.OwnerCalendarInfo.Notes)
        End Sub
#End Region ' Constructor...

#Region "Overrides of DataBindingsBase..."

#Region "ItemList"
        '******************** FOR SYNCHRONIZATION IMPLEMENTATION ONLY **********************
        Friend Overrides ReadOnly Property ItemList() As DataBoundItemsBase
            Get
                Return Me._notesAdapter
            End Get
        End Property

        ''' <summary>
        ''' Any call raises an exception carrying the localized CannotBind message. The base
        ''' InitializePropertyDescriptors hands this method to DataBindingUtils.GetItemProperties as
        ''' its creator callback.
        ''' </summary>
        Protected Overrides Function ItemPropertyDescriptorCreator(ByVal type As Type, ByVal name As String) As PropertyDescriptor
            Throw New System.Exception(SR.GetString("LE_AppointmentsDataBinding_CannotBind"))
        End Function
#End Region ' Item List

#End Region ' Protected, virtual or abstract overrides of DataBindingsBase...

#Region "ConvertDateTimeHelper"
        ''' <summary>
        ''' Does the same as the base ConvertHelper, but also passes the configured format string
        ''' and provider along with the invariant culture. The conversion-loss flag is discarded.
        ''' </summary>
        Friend Function ConvertDateTimeHelper(ByVal source As Object, ByVal destinationType As Type) As Object
            Dim conversionLoss As Boolean
            Return DataBindingUtils.DataBindConvert(source, destinationType, System.Globalization.CultureInfo.InvariantCulture, Me._dateTimeFormatString, Me._dateTimeFormatInfo, conversionLoss)
        End Function
#End Region ' ConvertDateTimeHelper

#Region "DataBoundItemCreator"
        ''' <summary>
        ''' The base class calls this for each row without a matching note, both during full
        ''' synchronization and on ItemAdded. It adds the note only when isValidItem is True.
        ''' </summary>
        Friend Overrides Function DataBoundItemCreator(ByVal listIndex As Int32, ByVal listObject As Object, <System.Runtime.InteropServices.Out()> ByRef isValidItem As Boolean) As IDataBoundItem
            Dim newNote As New Note(Me.OwnerCalendarInfo, listIndex, listObject)
            ' The note's DirtyItem(True) result decides whether the row is usable. The note is
            ' still created and returned when it reports False.
            isValidItem = CType(newNote, IDataBoundItem).DirtyItem(True)
            ' Add event handler here
            AddHandler newNote.SubObjectPropChanged, AddressOf newNote.OnThisObjectChanged
            Return newNote
        End Function
#End Region ' DataBoundItemCreator

#Region "Property Interfaces"

#Region "PropertyName Accessors and Setter"
        ''' <summary>
        ''' Returns Nothing for a member that was never assigned, because the base array starts with
        ''' all slots Nothing.
        ''' </summary>
        Private Function GetPropertyName(ByVal currentPropertyId As NotesDataBindingPropertyId) As String
            Return Me.PropertyNames(currentPropertyId)
        End Function

        ''' <summary>
        ''' StripMember normalizes the name before the comparison, so two spellings that strip to
        ''' the same text do not cause a rebuild. The new name is stored before
        ''' InitializePropertyDescriptors runs. That method throws when a non-empty name matches no
        ''' descriptor of the current binding manager, and in that case the stored name stays.
        ''' </summary>
        Private Sub SetPropertyName(ByVal name As String, ByVal currentPropertyId As NotesDataBindingPropertyId)
            Dim tempStr As String = DataBindingUtils.StripMember(name)
            If Not String.Equals(tempStr, Me.PropertyNames(currentPropertyId)) Then
                Me.PropertyNames(currentPropertyId) = tempStr
                InitializePropertyDescriptors()
                ' notificationMapping must list its PropertyIds in the same order as the enum
                ' values of the member ids.
                NotifyPropChange(NotesDataBinding.notificationMapping(currentPropertyId))
            End If
        End Sub

#End Region ' PropertyName Accessors and Setter

        <LocalizedCategory("LC_Data")> _
        <LocalizedDescription("NotesDataBinding_P_DateMember")> _
        <DefaultValue(CType(Nothing, String)), Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing")> _
        Public Property DateMember() As String
            Get
                Return Me.GetPropertyName(NotesDataBindingPropertyId.DateMember)
            End Get
            Set(ByVal Value As String)
                Me.SetPropertyName(Value, NotesDataBindingPropertyId.DateMember)
            End Set
        End Property

        <LocalizedCategory("LC_Data")> _
        <LocalizedDescription("NotesDataBinding_P_DescriptionMember")> _
         <DefaultValue(CType(Nothing, String)), Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing")> _
        Public Property DescriptionMember() As String
            Get
                Return Me.GetPropertyName(NotesDataBindingPropertyId.DescriptionMember)
            End Get
            Set(ByVal Value As String)
                Me.SetPropertyName(Value, NotesDataBindingPropertyId.DescriptionMember)
            End Set
        End Property

        <LocalizedCategory("LC_Data")> _
        <LocalizedDescription("NotesDataBinding_P_OwnerKeyMember")> _
         <DefaultValue(CType(Nothing, String)), Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing")> _
        Public Property OwnerKeyMember() As String
            Get
                Return Me.GetPropertyName(NotesDataBindingPropertyId.OwnerKeyMember)
            End Get
            Set(ByVal Value As String)
                Me.SetPropertyName(Value, NotesDataBindingPropertyId.OwnerKeyMember)
            End Set
        End Property

        <LocalizedCategory("LC_Data")> _
            <LocalizedDescription("NotesDataBinding_P_DataKeyMember")> _
        <DefaultValue(CType(Nothing, String)), Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing")> _
        Public Property DataKeyMember() As String
            Get
                Return Me.GetPropertyName(NotesDataBindingPropertyId.DataKeyMember)
            End Get
            Set(ByVal Value As String)
                Me.SetPropertyName(Value, NotesDataBindingPropertyId.DataKeyMember)
            End Set
        End Property

        <LocalizedCategory("LC_Data")> _
        <LocalizedDescription("NotesDataBinding_P_AllPropertiesMember")> _
        <DefaultValue(CType(Nothing, String)), Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing")> _
        Public Property AllPropertiesMember() As String
            Get
                Return Me.GetPropertyName(NotesDataBindingPropertyId.AllPropertiesMember)
            End Get
            Set(ByVal Value As String)
                Me.SetPropertyName(Value, NotesDataBindingPropertyId.AllPropertiesMember)
            End Set
        End Property

        <LocalizedCategory("LC_Data")> _
            <LocalizedDescription("NotesDataBinding_P_DateTimeFormatString")> _
        <DefaultValue(CType(Nothing, String))> _
        Public Property DateTimeFormatString() As String
            Get
                Return Me._dateTimeFormatString
            End Get
            Set(ByVal Value As String)
                ' String.Equals treats Nothing and Nothing as equal but Nothing and an empty
                ' string as different. Switching between those two values therefore still raises a
                ' notification.
                If Not String.Equals(Value, _dateTimeFormatString) Then
                    _dateTimeFormatString = Value

                    NotifyPropChange(PropertyIds.DateTimeFormatString)
                End If
            End Set
        End Property

        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_DataBinding_P_FormatProvider"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
        Editor(GetType(Infragistics.Win.FormatProviderEditor), GetType(System.Drawing.Design.UITypeEditor)), _
        TypeConverter(GetType(Infragistics.Win.FormatProviderTypeConverter))> _
        Public Property DateTimeFormatInfo() As System.IFormatProvider
            Get
                Return Me._dateTimeFormatInfo
            End Get
            Set(ByVal Value As System.IFormatProvider)
                ' Compares references, so assigning a different provider instance with equal
                ' settings still counts as a change.
                If Not Value Is Me._dateTimeFormatInfo Then
                    Me._dateTimeFormatInfo = Value
                    Me.NotifyPropChange(PropertyIds.DateTimeFormatInfo)
                End If
            End Set
        End Property

        ''' <summary>
        ''' The designer uses this to serialize the provider only when one has been assigned.
        ''' </summary>
        Protected Function ShouldSerializeDateTimeFormatInfo() As Boolean
            Return Not Me._dateTimeFormatInfo Is Nothing
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetDateTimeFormatInfo()
            Me.DateTimeFormatInfo = Nothing
        End Sub

        <LocalizedCategory("LC_Data")> _
            <LocalizedDescription("NotesDataBinding_P_AllPropertiesMemberSerializationMode")> _
            <DefaultValue(DateSerializationMode.SerializeDatesAsUniversalTime)> _
        Public Property AllPropertiesMemberSerializationMode() As DateSerializationMode
            Get
                Return Me._allPropertiesMemberSerializationMode
            End Get
            Set(ByVal Value As DateSerializationMode)
                ' Both serialization-mode setters notify on every assignment, even when the value
                ' is unchanged.
                Me._allPropertiesMemberSerializationMode = Value
                Me.NotifyPropChange(PropertyIds.AllPropertiesMemberSerializationMode)
            End Set
        End Property

        <LocalizedCategory("LC_Data")> _
        <LocalizedDescription("NotesDataBinding_P_DateMembersSerializationMode")> _
        <DefaultValue(DateSerializationMode.SerializeDatesAsLocalTime)> _
        Public Property DateMembersSerializationMode() As DateSerializationMode
            Get
                Return Me._dateMembersSerializationMode
            End Get
            Set(ByVal Value As DateSerializationMode)
                Me._dateMembersSerializationMode = Value
                Me.NotifyPropChange(PropertyIds.DateMembersSerializationMode)
            End Set
        End Property
#End Region ' NotesDataBindingProperties....

#Region "Serialization..."
        ''' <summary>
        ''' Returns True when any member name or the format string is not Nothing, when the
        ''' all-properties mode differs from its universal-time default, when the date-members mode
        ''' is nonzero, or when the base binding state needs serializing.
        ''' </summary>
        Public Overloads Function ShouldSerialize() As Boolean
            Return Me.DateMember IsNot Nothing _
                OrElse Me.DescriptionMember IsNot Nothing _
                OrElse Me.OwnerKeyMember IsNot Nothing _
                OrElse Me.DataKeyMember IsNot Nothing _
                OrElse Me.AllPropertiesMember IsNot Nothing _
                OrElse Me.DateTimeFormatString IsNot Nothing _
                OrElse Me._allPropertiesMemberSerializationMode <> DateSerializationMode.SerializeDatesAsUniversalTime _
                OrElse CInt(Me._dateMembersSerializationMode) <> 0 _
                OrElse MyBase.ShouldSerialize()
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Overrides Sub Reset()
            ' The member names are cleared while the data source is still bound, so each
            ' InitializePropertyDescriptors call runs against the current binding manager.
            ' MyBase.Reset then clears the binding context, control, data member and data source,
            ' and each of those setters rebinds through SetDataBindingHelper.
            Me.AllPropertiesMember = String.Empty
            Me.AllPropertiesMemberSerializationMode = DateSerializationMode.SerializeDatesAsUniversalTime
            Me.DataKeyMember = String.Empty
            Me.DateMember = String.Empty
            Me.DateMembersSerializationMode = DateSerializationMode.SerializeDatesAsLocalTime
            Me.DateTimeFormatInfo = Nothing
            Me.DateTimeFormatString = Nothing
            Me.DescriptionMember = String.Empty
            Me.OwnerKeyMember = String.Empty
            MyBase.Reset()
        End Sub
#End Region ' Serialization...

#End Region ' NotesDataBinding code

#Region "Member Variables"
        ' A mapping of classes with their notificaiton constants
        Private Shared notificationMapping() As PropertyIds = {PropertyIds.AllPropertiesMember, _
        PropertyIds.DateMember, _
        PropertyIds.DescriptionMember, _
        PropertyIds.OwnerKeyMember, _
        PropertyIds.DataKeyMember}
#End Region ' Member Variables

    End Class
End Namespace
