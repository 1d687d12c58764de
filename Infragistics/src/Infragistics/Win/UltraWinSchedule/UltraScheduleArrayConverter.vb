#Region " Imports"

Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Shared


#End Region ' Imports

Namespace Infragistics.Win.UltraWinSchedule

#Region "UltraScheduleArrayConverter Class"

    ''' <summary>
    ''' Summary of UltraScheduleArrayConverter.
    ''' </summary>
    Public Class UltraScheduleArrayConverter
        Inherits TypeConverter

        ' Added to accomodate the fact that
        ' the properties are defined by readonly, but we 
        ' still want to be able to see subproperties.

        ''' <summary>
        ''' Controls whether subproperties are displayed. See <see cref="GetProperties"/> for more information.
        ''' </summary>
        Public Overrides Function GetPropertiesSupported(ByVal context As ITypeDescriptorContext) As Boolean
            ' Always True, so the grid can expand each array even though the property holding it
            ' is read-only.
            Return True
        End Function

        ''' <summary>
        ''' Returns property decriptors for a Day, or Week.  See <see cref="DayLook"/>, <see cref="DaysOfYearLookCollection"/>, <see cref="WeeksOfYearLookCollection"/>
        ''' </summary>
        Public Overrides Function GetProperties(ByVal context As ITypeDescriptorContext, _
            ByVal value As Object, ByVal attributes() As Attribute) As PropertyDescriptorCollection

            ' Stays Nothing when value is not a SubObjectsArrayBase or holds no items, so the grid
            ' shows nothing to expand.
            Dim collection As PropertyDescriptorCollection = Nothing
            Dim subObjectsArray As SubObjectsArrayBase = TryCast(value, SubObjectsArrayBase)

            If Not subObjectsArray Is Nothing AndAlso subObjectsArray.Count > 0 Then

                Dim descriptors(subObjectsArray.Count - 1) As PropertyDescriptor

                Dim i As Integer
                ' Every position from 0 to Count - 1 gets a descriptor. GetItem(i) must return an
                ' object here, because ToString and, in the descriptor, GetType are called on it.
                For i = 0 To subObjectsArray.Count - 1
                    Dim subObject As SubObjectBase = subObjectsArray.GetItem(i)

                    ' The entry's ToString becomes both its label in the grid and the descriptor
                    ' name.
                    Dim name As String = CType(subObject, Object).ToString()

                    ' Each descriptor also keeps the array, so reset and serialization checks go
                    ' through the array rather than the item alone.
                    descriptors(i) = New UltraScheduleArrayPropertyDescriptor(subObject, name, subObjectsArray)
                Next i

                collection = New PropertyDescriptorCollection(descriptors)
            End If

            Return collection
        End Function	' GetProperties
    End Class

#End Region ' UltraScheduleArrayConverter Class


#Region "UltraScheduleArrayPropertyDescriptor Class"

    ' Added to accomodate the fact that
    ' the properties are defined by readonly, but we 
    ' still want to be able to see subproperties.

    ''' <summary>
    '''  Summary of UltraScheduleArrayPropertyDescriptor.
    ''' </summary>
    Public Class UltraScheduleArrayPropertyDescriptor
        Inherits PropertyDescriptor
        Private subObject As SubObjectBase
        Private descriptorName As String
        Private objType As Type
        Private subObjects As SubObjectsArrayBase

        ''' <summary>
        ''' The sub object and its type are captured once. GetValue later ignores the component
        ''' passed in and returns this instance.
        ''' </summary>
        Friend Sub New(ByVal subObject As SubObjectBase, ByVal name As String, ByVal subObjects As SubObjectsArrayBase)
            MyBase.New(name, Nothing)

            Me.subObject = subObject
            Me.descriptorName = name
            Me.objType = subObject.GetType()
            Me.subObjects = subObjects
        End Sub	' New

        ''' <summary>
        ''' Returns the name of the sub object's type.
        ''' </summary>
        Public Overrides ReadOnly Property Category() As String
            Get
                ' Using the type name as the category puts all entries of one array under one
                ' heading when the grid is categorized.
                Return Me.objType.Name
            End Get
        End Property

        ''' <summary>
        ''' Returns ComponentType of the sub object.
        ''' </summary>
        Public Overrides ReadOnly Property ComponentType() As Type
            Get
                Return Me.objType
            End Get
        End Property

        ''' <summary>
        ''' Returns True, so value will appear disabled.
        ''' </summary>
        Public Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                ' Read-only stops the entry from being replaced as a whole. Its own properties can
                ' still be reached through the expansion.
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Overridden. Returns Property Type.
        ''' </summary>
        Public Overrides ReadOnly Property PropertyType() As Type
            Get
                Return Me.objType
            End Get
        End Property

        ''' <summary>
        ''' Overridden. Returns True.
        ''' </summary>
        Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
            ' Reset is always offered. ResetValue hands the work to the owning array.
            Return True
        End Function

        ''' <summary>
        ''' Overridden. Returns the sub object.
        ''' </summary>
        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return Me.subObject
        End Function

        ''' <summary>
        ''' Resets the value of the subobject.
        ''' </summary>
        Public Overrides Sub ResetValue(ByVal component As Object)
            Me.subObjects.ResetItem(Me.subObject)
        End Sub

        ''' <summary>
        ''' Overridden. Empty method
        ''' </summary>
        Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
        End Sub

        ''' <summary>
        ''' Overridden. Returns if the sub object should be serialized.
        ''' </summary>
        Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
            ' The grid shows an entry in bold when this returns True, so entries the array would
            ' write out stand out.
            Return Me.subObjects.ShouldSerializeItem(subObject)
        End Function
    End Class

#End Region ' UltraScheduleArrayPropertyDescriptor Class


#Region "UltraScheduleControlBaseEmbeddableEditorOwner Class"

    ''' <summary>
    ''' UltraScheduleControlBaseEmbeddableEditorOwner is the editor owner for cell elements belonging to the UltraWinSchedule (day view) cell element.
    ''' </summary>
    Friend Class UltraScheduleControlBaseEmbeddableEditorOwner
        Inherits EmbeddableEditorOwnerBase
        ' The control with which this activity is associated.
        '
        Private owner As IEmbeddableEditorOwner = Nothing

        ''' <summary>
        ''' Creates a new instance of the UltraScheduleControlBaseEmbeddableEditorOwner class
        ''' </summary>
        ''' <param name="owner">Either an UltraWinSchedule control, or an ActivityConnector.</param>
        ''' <remarks>
        ''' 	<para class="body">The owner is the underlying control that hosts one or more IEmbeddableEditor-s.</para>
        ''' </remarks>
        Public Sub New(ByVal owner As IEmbeddableEditorOwner)
            ' A null owner is refused here, so the other members can use owner without checking
            ' it.
            If owner Is Nothing Then
                Throw New System.ArgumentNullException()
            End If
            Me.owner = owner
        End Sub

        ''' <summary>
        ''' Returns the <see cref="IUltraControl"/> into which embeddable editors are hosted.
        ''' </summary>
        Public Overrides Function GetControl(ByVal ownerContext As Object) As Control
            ' Returns Nothing when the owner is not a Control.
            Return TryCast(Me.owner, Control)
        End Function

        ''' <summary>
        ''' Returns the activity text.
        ''' </summary>
        ''' <param name="ownerContext">The EditableActivity whose text is desired.</param>
        ''' <returns></returns>
        Public Overrides Function GetValue(ByVal ownerContext As Object) As Object
            ' A context that is not an IEditableActivity yields Nothing. Most members below follow
            ' the same pattern with False or Nothing.
            Dim activity As IEditableActivity = TryCast(ownerContext, IEditableActivity)

            If (activity Is Nothing) Then
                Return Nothing
            Else
                Return Me.owner.GetActivityText(activity)
            End If
        End Function

        ''' <summary>
        ''' Returns a boolean indicating whether or not the text will wrap.
        ''' </summary>
        ''' <param name="ownerContext">The EditableActivity that contains the text.</param>
        ''' <returns>True if the text should wrap.</returns>
        Public Overrides Function WrapText(ByVal ownerContext As Object) As Boolean
            Dim activity As IEditableActivity = TryCast(ownerContext, IEditableActivity)

            If (activity Is Nothing) Then
                Return False
            Else
                Return Me.owner.WrapActivityText(activity)
            End If
        End Function

        ''' <summary>
        ''' UltraScheduleControlBaseEmbeddableEditorOwner never returns true for IsNullable.
        ''' </summary>
        ''' <param name="ownerContext">The EditableActivity.</param>
        ''' <returns>Standard value for IsNullable</returns>
        Public Overrides Function IsNullable(ByVal ownerContext As Object) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Returns the appearance data for a given activity.
        ''' </summary>
        ''' <param name="ownerContext">The activity instance requiring resolution.</param>
        ''' <param name="appearance">An appearance object whose values will be filled by the owner context.</param>
        ''' <param name="requestedProps">The properties to be resolved.</param>
        ''' <returns>True if the properties were successfully resolved.</returns>
        Public Overrides Function ResolveAppearance(ByVal ownerContext As Object, ByRef appearance As AppearanceData, _
            ByRef requestedProps As AppearancePropFlags, ByVal area As EmbeddableEditorArea, _
            ByVal hotTracking As Boolean, ByVal customArea As String) As Boolean
            ' Only the Default and Text areas are resolved from the activity, and other areas fall
            ' through to the base. In these two areas, a non-activity context returns False
            ' without asking the base.
            If area = EmbeddableEditorArea.Default OrElse area = EmbeddableEditorArea.Text Then
                Dim activity As IEditableActivity = TryCast(ownerContext, IEditableActivity)

                If (activity Is Nothing) Then
                    Return False
                Else
                    ' The activity fills in its appearance first, and the two overrides below then
                    ' replace what it set.
                    activity.ResolveAppearance(Me.owner, appearance, requestedProps)

                    ' Set the Image to null if the property was resolved from the appearance.
                    '
                    appearance.Image = Nothing
                    ' Clearing the flag takes Image out of the set still to be resolved, so no
                    ' later step puts an image back.
                    requestedProps = requestedProps And Not AppearancePropFlags.Image

                    ' Makes it transparent in non-edit mode.
                    '
                    If Not Me.owner.IsActivityInEditMode(activity) Then
                        appearance.BackColorAlpha = Alpha.Transparent
                        requestedProps = requestedProps And Not AppearancePropFlags.BackColorAlpha
                    End If

                    ' Returns True even if some requested properties were left unresolved.
                    Return True
                End If
            End If

            Return MyBase.ResolveAppearance(ownerContext, appearance, requestedProps, area, hotTracking, customArea)
        End Function

        ''' <summary>
        ''' UltraScheduleControlBaseEmbeddableEditorOwner always returns false for ShouldDrawFocus.
        ''' </summary>
        ''' <param name="ownerContext">The EditableActivity.</param>
        ''' <returns>False.</returns>
        Public Overrides Function ShouldDrawFocus(ByVal ownerContext As Object) As Boolean
            ' No focus rectangle is ever drawn around activity text.
            Return False
        End Function

        ''' <summary>
        ''' Returns the IsMultiLine property from the owner control.
        ''' </summary>
        Public Overrides Function IsMultiLine(ByVal ownerContext As Object) As Boolean
            Dim activity As IEditableActivity = TryCast(ownerContext, IEditableActivity)

            If (activity Is Nothing) Then
                Return False
            Else
                Return Me.owner.IsActivityMultiline(activity)
            End If
        End Function

        ''' <summary>
        ''' Returns the IsReadOnly property from the owner control.
        ''' </summary>
        Public Overrides Function IsReadOnly(ByVal ownerContext As Object) As Boolean
            Dim activity As IEditableActivity = TryCast(ownerContext, IEditableActivity)

            If (activity Is Nothing) Then
                Return False
            Else
                ' Read-only is decided per activity, not by the control.
                Return activity.IsReadOnly
            End If
        End Function

        ''' <summary>
        ''' UltraScheduleControlBaseEmbeddableEditorOwner always returns no border.
        ''' </summary>
        Public Overrides Function GetBorderStyle(ByVal ownerContext As Object, ByRef borderStyle As Infragistics.Win.UIElementBorderStyle) As Boolean
            ' Returning True says the owner supplied the style, which here is no border at all.
            borderStyle = UIElementBorderStyle.None

            Return True
        End Function

        ''' <summary>
        ''' UltraScheduleControlBaseEmbeddableEditorOwner returns false for this.
        ''' </summary>
        Public Overrides Function UseDefaultEditorCursor(ByVal ownerContext As Object) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' UltraScheduleControlBaseEmbeddableEditorOwner returns false for this.
        ''' </summary>
        Public Overrides Function EnterEditModeOnClick(ByVal ownerContext As Object) As Boolean
            ' False because edit mode is started from OnEditorMouseDown instead, where the owner
            ' decides.
            Return False
        End Function

        ''' <summary>
        ''' Called when editor has been de-activated.
        ''' </summary>
        Public Overrides Sub OnLeaveEditor(ByVal editor As Infragistics.Win.EmbeddableEditorBase)
            ' Exit is only requested while the owner is still in edit mode. Leaving an editor
            ' after edit mode has ended does nothing.
            If Me.owner.IsInEditMode Then
                Me.owner.ExitEditMode(True)
            End If
        End Sub

        ''' <summary>
        ''' Called when editor receives mouse down event.
        ''' </summary>
        Public Overrides Sub OnEditorMouseDown(ByVal embeddableElem As Infragistics.Win.EmbeddableUIElementBase, ByVal e As Infragistics.Win.EmbeddableMouseDownEventArgs)
            ' By default the click is passed on to the parent element and not swallowed.
            e.EatMessage = False
            e.NotifyParentElement = True

            If Not embeddableElem Is Nothing Then
                Dim activity As IEditableActivity = TryCast(embeddableElem.OwnerContext, IEditableActivity)

                ' When IsButton is set over an activity not yet being edited, edit mode starts and
                ' the parent is kept from handling the same click.
                If e.IsButton AndAlso Not activity Is Nothing AndAlso Not Me.owner.IsActivityInEditMode(activity) Then
                    Me.owner.EnterEditModeOnActivity(activity, embeddableElem)
                    e.NotifyParentElement = False
                End If
            End If
        End Sub

        ''' <summary>
        ''' Called when an editor is double-clicked.
        ''' </summary>
        ''' <param name="embeddableElem">The EmbeddableUIElement associated with the editor.</param>
        ''' <param name="e">Parameters associated with the mouse event.</param>
        Public Overrides Sub OnEditorDoubleClick(ByVal embeddableElem As EmbeddableUIElementBase, ByVal e As EmbeddableClickEventArgs)
            ' Double clicks on anything but an activity are ignored.
            Dim activity As IEditableActivity = TryCast(embeddableElem.OwnerContext, IEditableActivity)

            If Nothing Is activity Then
                Return
            End If

            Me.owner.OnActivityDoubleClick(activity)
        End Sub	' OnEditorDoubleClick()

        ''' <summary>
        ''' UltraScheduleControlBaseEmbeddableEditorOwner returns false for this.
        ''' </summary>
        Public Overrides Function ShowHotkeyPrefix(ByVal ownerContext As Object) As Boolean
            ' False, so an ampersand in activity text is drawn as is and not as a mnemonic
            ' underline.
            Return False
        End Function

        ''' <summary>
        ''' Called by an Embeddable Element to determine if certain keys should be mapped or not.
        ''' </summary>
        Public Overrides Function IsKeyMapped(ByVal keyData As System.Windows.Forms.Keys, ByVal element As EmbeddableUIElementBase) As Boolean
            ' The owner alone decides, and element is not consulted.
            Return Me.owner.IsKeyMapped(keyData)
        End Function

        ''' <summary>
        ''' Gets an arbitrary object that will be associated with the EmbeddableEditor.
        ''' </summary>
        ''' <param name="ownerContext">Object specifying the associated ownerContext.</param>
        ''' <returns>The EditorContext associated with the object.</returns>
        Public Overrides Function GetEditorContext(ByVal ownerContext As Object) As Object
            Dim activity As IEditableActivity = TryCast(ownerContext, IEditableActivity)

            If (activity Is Nothing) Then
                Return Nothing
            Else
                ' The editor context is stored on the activity itself, so each activity keeps its
                ' own.
                Return activity.EditorContext
            End If
        End Function

        ''' <summary>
        ''' Associates an arbitrary object with the ownerContext.
        ''' </summary>
        ''' <param name="ownerContext">The EditorContext to assign to the ownerContext.</param>
        ''' <param name="editorContext">Object specifying an EditorContext instance.</param>
        Public Overrides Sub SetEditorContext(ByVal ownerContext As Object, ByVal editorContext As Object)
            Dim activity As IEditableActivity = TryCast(ownerContext, IEditableActivity)

            If (activity Is Nothing) Then
                Return
            Else
                activity.EditorContext = editorContext
            End If
        End Sub

        ''' <summary>
        ''' Non-activity elements return False. For activities, the owner decides.
        ''' </summary>
        Public Overloads Overrides Function OnEditorBeforeEnterEditMode(ByVal editor As Infragistics.Win.EmbeddableEditorBase, ByVal element As Infragistics.Win.EmbeddableUIElementBase) As Boolean
            Dim activity As IEditableActivity = TryCast(element.OwnerContext, IEditableActivity)

            If (activity Is Nothing) Then
                Return False
            Else
                Return Me.owner.OnEditorBeforeEnterEditMode(editor, activity)
            End If
        End Function

        ''' <summary>
        ''' Gets an internal control Graphics object.
        ''' </summary>
        ''' <returns>The internal control Graphics object.</returns>
        Public Overrides Function GetCachedGraphics(ByVal ownerContext As Object) As Graphics
            ' While printing, text is measured with the print document's graphics so layout
            ' matches the printed page rather than the screen.
            Dim uwc As UltraScheduleControlBase = TryCast(Me.owner, UltraScheduleControlBase)
            If Not uwc Is Nothing AndAlso uwc.IsPrint Then
                Return uwc.PrintDocument.GetMeasurementGraphics()
            End If
            Return MyBase.GetCachedGraphics(ownerContext)
        End Function ' GetCachedGraphics

        ''' <summary>
        ''' Releases internal control Graphics object.
        ''' </summary>
        Public Overrides Sub ReleaseCachedGraphics(ByVal g As Graphics)
            Dim uwc As UltraScheduleControlBase = TryCast(Me.owner, UltraScheduleControlBase)
            ' This check must mirror GetCachedGraphics. The print measurement graphics did not
            ' come from the base, so it is not released through it.
            If Not uwc Is Nothing AndAlso uwc.IsPrint Then
                Return
            End If
            MyBase.ReleaseCachedGraphics(g)
        End Sub	' ReleaseCachedGraphics

        ''' <summary>
        ''' Returns whether the Design mode of the EmbeddableUIElementBase.GetDesignMode().
        ''' </summary>
        Public Overrides ReadOnly Property DesignMode() As Boolean
            Get
                Dim uwc As UltraScheduleControlBase = TryCast(Me.owner, UltraScheduleControlBase)

                Return Not uwc Is Nothing AndAlso uwc.IsDesignMode
            End Get
        End Property	' DesignMode

        ''' <summary>
        ''' Overridden to return the editor for the specififed activity.
        ''' </summary>
        ''' <param name="ownerContext">The activity for which to return the editor object.</param>
        ''' <returns>The editor object corresponding to the specified activity</returns>
        Public Overrides Function GetEditor(ByVal ownerContext As Object) As EmbeddableEditorBase
            Dim activity As IEditableActivity = TryCast(ownerContext, IEditableActivity)

            If (activity Is Nothing) Then
                Return Nothing
            Else
                Return Me.owner.GetEditor(activity)
            End If
        End Function

        ''' <summary>
        ''' Finds the EmbeddableEditor in the Element tree.
        ''' </summary>
        ''' <param name="ownerContext">The activity for which to find the element.</param>
        ''' <returns>The elemnt for the activity.</returns>
        Public Overrides Function GetEditorElement(ByVal ownerContext As Object) As EmbeddableUIElementBase
            ' Searches the control's main element tree for the embeddable element whose context is
            ' ownerContext.
            Dim ctlUIElem As IUltraControlElement = TryCast(Me.owner, IUltraControlElement)
            If ctlUIElem Is Nothing Then Return Nothing
            Dim vgUiElement As UIElement = ctlUIElem.MainUIElement

            ' Without a main element there is no tree to search.
            If vgUiElement Is Nothing Then
                Return Nothing
            End If
            ' Returns Nothing when no matching element is found.
            Return TryCast(vgUiElement.GetDescendant(GetType(EmbeddableUIElementBase), ownerContext), EmbeddableUIElementBase)
        End Function	' GetEditorElement
    End Class

#End Region ' UltraScheduleControlBaseEmbeddableEditorOwner Class

End Namespace
