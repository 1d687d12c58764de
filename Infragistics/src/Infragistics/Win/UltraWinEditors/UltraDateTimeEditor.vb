#Region "Imports statements"
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.ComponentModel.Design.Serialization
Imports System.CodeDom
Imports System.Resources
Imports Infragistics.Shared

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolTip
#End Region

Namespace Infragistics.Win.UltraWinEditors

#Region "DateTimeEditorOwner Class"

    ''' <summary>
    ''' Implementation of <see cref="EmbeddableEditorOwnerBase"/> that allows a <see cref="UltraDateTimeEditor"/> to host an embeddable editor.
    ''' </summary>
    ''' <seealso cref="EmbeddableEditorBase"/> 
    ''' <seealso cref="EmbeddableEditorOwnerBase"/> 
    ''' <seealso cref="ValueEditorBase"/> 
    ''' <seealso cref="TextEditorBase"/> 
    Public Class DateTimeEditorOwner
        Inherits EditorButtonControlBase.EditorButtonOwnerInfo

#Region "Member Variables"

        ''' <summary>
        ''' Both fields are assigned only in the constructor, after the null check, so every
        ''' override reads from the same control for the owner's lifetime.
        ''' </summary>
        Private control As UltraDateTimeEditor = Nothing
        Private embeddableEditor As DateTimeEditor = Nothing

#End Region 'Member Variables

#Region "Constructor"
        ''' <summary>
        ''' Creates a <see cref="DateTimeEditorOwner"/> for the specified <paramref name="control"/>
        ''' </summary>
        ''' <param name="control">Control to own the editor.</param>
        Public Sub New(ByVal control As UltraDateTimeEditor)
            ' Visual Basic requires the base constructor call to be the first statement, so the
            ' null check can only run after the base class has already received the argument.
            MyBase.New(control)

            If control Is Nothing Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_3"))
            End If

            Me.control = control
            Me.embeddableEditor = control.DateTimeEditor
        End Sub


#End Region 'Constructor

#Region "Base Class Overrides (override data events and properties)"

        ''' <summary>
        ''' Gets the base data type of the values that this owner's control. Returns <b>System.DateTime</b>.
        ''' </summary>
        ''' <param name="ownerContext">Context in which the control is being used (frequently a column reference)</param>
        Public Overrides Function GetDataType(ByVal ownerContext As Object) As Type
            ' The type is fixed whatever the context; empty values are governed by Nullable and
            ' NullText instead.
            Return GetType(System.DateTime)
        End Function

        ''' <summary>
        ''' Gets the format of the <see cref="EmbeddableEditorBase"/> and the format provider for culture dependent formatting operations.
        ''' </summary>
        ''' <param name="ownerContext">The context in which the owner is being used (frequently a column)</param>
        ''' <param name="format">Format specifier for the <see cref="EmbeddableEditorBase"/></param>
        ''' <param name="provider">The format provider used by the <see cref="EmbeddableEditorBase"/></param>
        ''' <remarks>
        '''     <p class="body">In most cases the format string specified  would be appropriate for display in the <see cref="EmbeddableEditorBase"/>. Format strings used for display
        '''     are culture dependent in that the culture of the application used to generate the formatted text will influence the resulting string returned 
        '''     (e.g. the thousands separator is different depending on culture). The format provider used will either be the <see cref="IFormattable.ToString"/>
        '''     property of a particular field (column) in the case of bound data OR the thread-bound culture of the application.</p>
        ''' </remarks>
        ''' <seealso cref="EmbeddableEditorOwnerBase.GetMaskInfo"/>
        ''' <seealso cref="UltraDateTimeEditor.FormatString"/>
        ''' <seealso cref="ValueEditorBase.InputFormat"/>
        ''' <seealso cref="ValueEditorBase.OutputFormat"/>
        Public Overrides Sub GetFormatInfo(ByVal ownerContext As Object, ByRef format As String, ByRef provider As IFormatProvider)
            ' Format and provider come from the control, not from ownerContext, so every context
            ' shares the control's formatting.
            format = Me.control.FormatString
            provider = Me.control.FormatProvider
        End Sub

        ''' <summary>
        ''' Gets the <see cref="UltraDateTimeEditor.Value"/> for this embeddable owner.
        ''' </summary>
        ''' <param name="ownerContext">Context in which the owner is being used (frequently a column)</param>
        ''' <remarks>
        '''     <p class="body">This method returns the underlying <b>UltraDateTimeEditor.Value</b> property  
        '''     of the <see cref="EmbeddableEditorBase"/> owner which in the case of a <see cref="EmbeddableEditorBase"/> is useful to maintain synchronization with
        '''     the underlying value of the control.</p>
        ''' </remarks>
        ''' <seealso cref="GetMaskInfo"/>
        Public Overrides Function GetValue(ByVal ownerContext As Object) As Object
            Return Me.control.Value
        End Function

#End Region 'Base Class Overrides (override data events and properties)

#Region "Base Class Overrides (override user interface properties and methods)"

        ''' <summary>
        ''' Provides appearance information for a specific embeddable editor area.
        ''' </summary>
        ''' <param name="ownerContext">The context in which the owner is being used.</param>
        ''' <param name="appearance">The appearance to resolve.</param>
        ''' <param name="requestedProps">The properties to resolve.</param>
        ''' <param name="area">The area for which the appearance is needed.</param>
        ''' <param name="hotTracking">Whether the area is currently being hot tracked.</param>
        ''' <param name="customArea">Not used.</param>
        Public Overrides Function ResolveAppearance(ByVal ownerContext As Object, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal area As EmbeddableEditorArea, ByVal hotTracking As Boolean, ByVal customArea As String) As Boolean
            ' Only the drop-down, button and value areas are resolved by the control. Any other
            ' area returns False and this method leaves the appearance untouched.
            Dim resolved As Boolean = False

            If area = EmbeddableEditorArea.DropDown Then
                Me.control.ResolveDropDownAppearance(appearance, requestedProps)
                resolved = True
            ElseIf area = EmbeddableEditorArea.Button Then
                Me.control.ResolveButtonAppearance(appearance, requestedProps)
                resolved = True
            ElseIf area = EmbeddableEditorArea.Value Then 'may need to use control so we handle selection rendering if inplace
                Me.control.ResolveAppearance(appearance, requestedProps)
                resolved = True
            End If

            Return resolved
        End Function

        ''' <summary>
        ''' Gets a value indicating whether the <see cref="EmbeddableEditorBase"/> should draw focus indicators. Returns <b>false</b>.
        ''' </summary>
        ''' <param name="ownerContext">Context in which the control is being used (frequently a column reference)</param>
        ''' <remarks>
        ''' <p class="body">
        ''' This method allows the owner to specify whether UI elements representing the embedded <see cref="EmbeddableEditorBase"/> should draw a focus rectangle to indicate that the 
        ''' control has input focus (e.g. keystrokes are being redirected to the control to be processed). By default, this method always returns
        ''' <b>false</b>.
        ''' </p>
        ''' </remarks>
        Public Overrides Function ShouldDrawFocus(ByVal ownerContext As Object) As Boolean
            Return False
        End Function

#End Region 'Base Class Overrides (override user interface properties and methods)

#Region "Base Class Overrides (editor events and properties)"


        ''' <summary>
        ''' Gets the maximum value allowed for the current owner.
        ''' </summary>
        ''' <param name="ownerContext">Context in which the owner is being used (frequently a column)</param>
        Public Overrides Function GetMaxValue(ByVal ownerContext As Object) As Object
            ' MinDate and MaxDate bound the value in every context, since ownerContext is ignored.
            Return Me.control.MaxDate
        End Function

        ''' <summary>
        ''' Gets the minimum value allowed for the current owner.
        ''' </summary>
        ''' <param name="ownerContext">Context in which the owner is being used (frequently a column)</param>
        Public Overrides Function GetMinValue(ByVal ownerContext As Object) As Object
            Return Me.control.MinDate
        End Function

        ''' <summary>
        ''' Gets a value indicating whether the data entry area of a <see cref="EmbeddableEditorBase"/> supports simulating multiline editing.
        ''' </summary>
        ''' <param name="ownerContext">The context in which the owner is being used.</param>
        Public Overrides Function IsMultiLine(ByVal ownerContext As Object) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Gets a value indicating whether the embeddable editor will allow the user to edit the text.
        ''' </summary>
        ''' <param name="ownerContext">The context in which the owner is being used (frequently a column).</param>
        ''' <remarks>
        ''' <p class="body">This method returns the underlying <b>ReadOnly</b> property of the <see cref="EmbeddableEditorBase"/> owner.</p>
        ''' </remarks>
        ''' <returns>Always returns the value of the <b>ReadOnly</b> property of the associated <b>UltraDateTimeEditor</b>.</returns>
        Public Overrides Function IsReadOnly(ByVal ownerContext As Object) As Boolean
            Return Me.control.ReadOnly
        End Function

        ''' <summary>
        ''' Provides the offset information for the DropDownList.Location property.
        ''' </summary>
        ''' <param name="ownerContext">The context in which the owner is being used (frequently a column)</param>
        Public Overrides Function GetDropDownListOffset(ByVal ownerContext As Object) As Size
            ' Only the Standard style gets a border offset; every other style places the list with
            ' no adjustment.
            If Me.control.DisplayStyle <> EmbeddableElementDisplayStyle.Standard Then
                Return Size.Empty
            End If

            ' Example: a left border of 2 and a bottom border of 2 give (-2, 2). The list shifts
            ' left by the border width and down by the bottom width.
            Dim ad As UIElementBorderWidths = DrawUtility.CalculateBorderWidths(Me.control.BorderStyleResolved, Border3DSide.All, control.UIElement)

            ' the addition of  ' ad.Bottom;' is apparently for padding ... we add it in when drawing the valuedisplay(Editor) area and we add it in the
            'DropDownList cooordinates ... but since we don't add it in the calculateRectInsideBorders ... it gets double counted  ... 
            Return New Size(ad.Left * -1, ad.Bottom)
        End Function

        ''' <summary>
        ''' Gets a value indicating whether the default button is always being displayed
        ''' </summary>
        ''' <param name="ownerContext">The <see cref="EmbeddableUIElementBase.Context">Context</see> which is being used.</param>
        Public Overrides Function GetDisplayStyle(ByVal ownerContext As Object) As EmbeddableElementDisplayStyle
            Return DirectCast(Me.control, UltraDateTimeEditor).DisplayStyle
        End Function

        Public Overrides Function GetButtonStyle(ByVal ownerContext As Object, ByRef buttonStyle As UIElementButtonStyle) As Boolean
            buttonStyle = Me.control.ButtonStyleResolved
            Return True
        End Function

        Public Overrides Function GetBorderStyle(ByVal ownerContext As Object, ByRef borderStyle As UIElementBorderStyle) As Boolean
            borderStyle = Me.control.BorderStyleResolved
            Return True
        End Function

        ''' <summary>
        ''' The order of the checks sets their priority. Design mode wins over everything, a
        ''' disabled control wins over an open drop-down, and the mouse-over and form-activation
        ''' rules win over edit mode. Default leaves the choice to the editor.
        ''' </summary>
        Public Overrides Function DrawAsActive(ByVal ownerContext As Object) As DefaultableBoolean
            If Me.DesignMode Then
                ' Whether the textbox is active or not, draw it as active in design mode.
                Return DefaultableBoolean.True
            End If

            If Me.control.Enabled = False Then
                Return DefaultableBoolean.False
            End If

            If Me.control.DateTimeEditor.IsDroppedDown = True Then
                Return DefaultableBoolean.True
            End If

            ' With AlwaysInEditMode, OnLeaveEditor does not exit edit mode, so edit mode says
            ' nothing about activity here. Focus or the mouse decides instead.
            If Me.control.AlwaysInEditMode AndAlso Me.control.DisplayStyle <> EmbeddableElementDisplayStyle.Standard Then

                If Me.control.ContainsFocus Then
                    Return DefaultableBoolean.True
                End If

                Dim element As UltraDateTimeEditorUIElement = Me.control.UIElement
                ' Before the UI element exists, the remaining checks below decide.
                If (element IsNot Nothing) Then

                    If element.IsMouseOverElement Then
                        Return DefaultableBoolean.True
                    Else
                        Return DefaultableBoolean.False
                    End If

                End If

            End If

            Dim parentForm As Form = TextEditorControlBase.GetParentForm(Me.control)
            ' For non-standard styles this runs before the edit-mode check, so an inactive form
            ' suppresses the active look even while editing.
            If Me.control.DisplayStyle <> EmbeddableElementDisplayStyle.Standard Then
                ' do not display active appearance if window is deactivated
                If Utilities.IsControlOnActiveForm(Me.control) = False Then
                    Return DefaultableBoolean.False
                End If
            End If

            If Me.control.DateTimeEditor.IsInEditMode Then
                Return DefaultableBoolean.True
            End If

            Return DefaultableBoolean.Default

        End Function

        ''' <summary>
        ''' Gets mask and mask constraint information for the <see cref="EmbeddableEditorBase"/>.
        ''' </summary>
        ''' <param name="ownerContext"><p class="body">Context in which the control is being used (frequently a column reference).</p></param>
        ''' <param name="mask"><p class="body">A <see cref="string"/> value containing the editing input mask used to constrain the input</p></param>
        ''' <param name="dataMode"><p class="body">Returns a <see cref="MaskMode"/> enumeration value that controls whether the <see cref="string"/> returned
        ''' by <see cref="EmbeddableEditorBase.Value"/> contains only valid data, or includes the literals specified in the mask.</p></param>
        ''' <param name="displayMode"><p class="body">Returns a <see cref="MaskMode"/> enumeration value that controls whether the <see cref="string"/> displayed
        ''' by <see cref="EmbeddableEditorBase.Value"/> contains only valid data, or includes the literals specified in the mask.</p></param>
        ''' <param name="clipMode"><p class="body">Not supported, this parameter is ignored.</p></param>
        Public Overrides Function GetMaskInfo(ByVal ownerContext As Object, ByRef mask As String, ByRef dataMode As UltraWinMaskedEdit.MaskMode, ByRef displayMode As UltraWinMaskedEdit.MaskMode, ByRef clipMode As UltraWinMaskedEdit.MaskMode) As Boolean
            mask = Me.control.MaskInput
            dataMode = Me.control.MaskDataMode
            displayMode = Me.control.MaskDisplayMode
            clipMode = Me.control.MaskClipMode
            Return True
        End Function

        ''' <summary>
        ''' Called when the <see cref="EmbeddableEditorBase"/> is entered and puts the <see cref="UltraDateTimeEditor"/> into 
        ''' edit mode if necessary.
        ''' </summary>
        ''' <param name="editor"><see cref="EmbeddableEditorBase"/> being entered.</param>
        Public Overrides Sub OnEnterEditor(ByVal editor As Infragistics.Win.EmbeddableEditorBase)
            ' Children are dirtied even when no editor element is found yet. ShouldDisplayDropdown
            ' and ShouldDisplaySpinButtons depend on IsInEditMode, so the buttons must be laid out
            ' again.
            If Not Me.control.DateTimeEditor.IsInEditMode Then
                Dim descendent As DateTimeEditorUIElement = TryCast(Me.control.UIElement.GetDescendant(GetType(DateTimeEditorUIElement)), DateTimeEditorUIElement)
                If Not descendent Is Nothing Then
                    Me.control.DateTimeEditor.EnterEditMode(descendent)
                End If
                Me.control.UIElement.DirtyChildElements(True)
            End If
        End Sub

        ''' <summary>
        ''' Called when the <see cref="EmbeddableEditorBase"/> is left and exits edit mode on the <see cref="UltraDateTimeEditor"/> if appropriate.
        ''' </summary>
        ''' <param name="editor"><see cref="EmbeddableEditorBase"/> instance that is being left.</param>
        Public Overrides Sub OnLeaveEditor(ByVal editor As EmbeddableEditorBase)
            ' With AlwaysInEditMode the editor stays in edit mode after focus leaves. Otherwise
            ' the re-layout lets OnMouseEnter-style buttons hide again once edit mode ends.
            If Me.control.DateTimeEditor.IsInEditMode AndAlso Not Me.control.AlwaysInEditMode Then

                Me.control.DateTimeEditor.ExitEditMode(True, True)
                Me.control.UIElement.DirtyChildElements(True)
            End If
        End Sub

        ''' <summary>
        ''' Given keystroke and information about the element in focus, indicates whether the key is mapped in the owner to perform an action or operation.
        ''' </summary>
        ''' <param name="keyData"><see cref="Keys"/> being pressed by the user.</param>
        ''' <param name="element"><see cref="EmbeddableUIElementBase"/> that currently has input focus</param>
        ''' <returns>A value indicating whether the owner maps the specified key to some action or operation.</returns>
        Public Overrides Function IsKeyMapped(ByVal keyData As Keys, ByVal element As EmbeddableUIElementBase) As Boolean
            ' Key mapping is delegated to the control's own input-key test, so owner and control
            ' agree on which keys they handle.
            Return Me.control.InternalIsInputKey(keyData)
        End Function

        ''' <summary>
        ''' 	<p class="body">Indicates the <see cref="ImageList"/> from which an image is displayed in the <see cref="EmbeddableEditorBase"/>. By default, the ImageList
        ''' is not assigned to a control and must be associated with a control before editing begins.</p>
        ''' </summary>
        Public Overrides Function GetImageList(ByVal ownerContext As Object) As ImageList
            Return MyClass.control.ImageList
        End Function

        Public Overrides Function GetImageTransparentColor(ByVal ownerContext As Object) As Color
            Return MyClass.control.ImageTransparentColor
        End Function

        Public Overrides Function IsNullable(ByVal ownerContext As Object) As Boolean
            Dim editor As UltraDateTimeEditor = Me.control
            If editor Is Nothing Then
                Return MyBase.IsNullable(ownerContext)
            End If

            Return editor.Nullable
        End Function

        Public Overrides Function GetNullText(ByVal ownerContext As Object, ByRef nullText As String) As Boolean
            Dim editor As UltraDateTimeEditor = Me.control
            If editor Is Nothing Then
                Return MyBase.GetNullText(ownerContext, nullText)
            End If

            nullText = editor.NullText
            Return True
        End Function

        Public Overrides Function GetPromptChar(ByVal ownerContext As Object, ByRef promptChar As Char) As Boolean
            promptChar = Me.control.PromptChar
            Return True
        End Function

#End Region 'Base Class Overrides (editor events and properties)

    End Class

#End Region 'DateTimeEditorOwner Class

#Region "UltraDateTimeEditorDesigner Class"

    ''' <summary>
    ''' Designer fo the <see cref="UltraDateTimeEditor"/> control.
    ''' </summary>
    Public Class UltraDateTimeEditorDesigner

        Inherits UltraControlDesigner

        Public Overrides ReadOnly Property SelectionRules() As System.Windows.Forms.Design.SelectionRules
            Get

                ' if AutoSize is enabled disable the vertical sizing handles
                Dim ctl As UltraDateTimeEditor = TryCast(Me.Control, UltraDateTimeEditor)

                If ctl IsNot Nothing AndAlso ctl.AutoSize Then
                    ' AutoSize fixes the height, so only the top and bottom handles are cleared.
                    ' Each And Not removes one flag and keeps the move and left/right sizing
                    ' rules.
                    Return MyBase.SelectionRules And Not System.Windows.Forms.Design.SelectionRules.TopSizeable And Not System.Windows.Forms.Design.SelectionRules.BottomSizeable
                Else
                    Return MyBase.SelectionRules
                End If

            End Get
        End Property

    End Class

#End Region 'UltraDateTimeEditorDesigner Class

#Region "UltraDateTimeEditorUIElement Class"
    ''' <summary>
    ''' UIElement for the <see cref="UltraDateTimeEditor"/>.
    ''' </summary>
    Public Class UltraDateTimeEditorUIElement

        Inherits ControlUIElementBase
        ''' <summary>
        ''' Fallback hover state, read by IsMouseOverElement only while no embeddable descendant
        ''' exists.
        ''' </summary>
        Dim mouseOver As Boolean = False

#Region "Constructor"

        Public Sub New(ByVal ultraDateTimeEditor As UltraDateTimeEditor)
            MyBase.New(ultraDateTimeEditor, ultraDateTimeEditor)
        End Sub

#End Region 'Constructor

#Region "Base Class Overrides"

        ''' <summary>
        ''' Existing children are detached first. The old DateTimeEditorUIElement is pulled out and
        ''' handed to GetEmbeddableElement as the existing element, rather than discarded on every
        ''' layout.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            Dim editor As UltraDateTimeEditor = TryCast(Me.Control, UltraDateTimeEditor)

            ' retrieve/extract the child elements of the ui element
            Dim existingElements As UIElementsCollection = Me.childElementsCollection
            If Not Me.childElementsCollection Is Nothing Then
                Me.childElementsCollection = Nothing
            End If

            Dim datetimeEditorUIElement As DateTimeEditorUIElement = DirectCast(UIElement.ExtractExistingElement(existingElements, GetType(DateTimeEditorUIElement), True), DateTimeEditorUIElement)

            Dim element As DateTimeEditorUIElement = TryCast(editor.DateTimeEditor.GetEmbeddableElement( _
                Me, _
                DirectCast(editor.Owner, EmbeddableEditorOwnerBase), _
                editor, _
                True, _
                False, _
                True, _
                datetimeEditorUIElement), DateTimeEditorUIElement)

            ' figure out where in the control the embedded object should go
            element.Rect = MyClass.RectInsideBorders

            ' The editor element was sized to RectInsideBorders, so it never paints over the
            ' control's border.
            Me.ChildElements.Add(element)

        End Sub

        Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
            Dim editor As UltraDateTimeEditor = CType(MyClass.Control, UltraDateTimeEditor)

            editor.ResolveAppearance(appearance, requestedProps)
        End Sub

        ''' <summary>
        ''' A mouse down anywhere on the control enters edit mode before the owner is told.
        ''' OnEnterEditor then finds the editor already in edit mode and skips its own entry and
        ''' re-layout.
        ''' </summary>
        Protected Overrides Function OnPreMouseDown(ByRef msgInfo As Infragistics.Win.MouseMessageInfo) As Boolean
            Dim ctl As UltraDateTimeEditor = TryCast(Me.Control, UltraDateTimeEditor)

            Dim descendent As DateTimeEditorUIElement = TryCast(MyBase.GetDescendant(GetType(DateTimeEditorUIElement)), DateTimeEditorUIElement)
            If Not descendent Is Nothing Then
                If False = descendent.Editor.IsInEditMode Then
                    descendent.Editor.EnterEditMode(descendent)
                    descendent.Owner.OnEnterEditor(descendent.Editor)
                End If
            End If
            Return False
        End Function

        Protected Overrides Sub OnMouseEnter()
            ' The flag is set before dirtying, so a re-layout without an embeddable descendant
            ' sees the new hover state.
            Me.mouseOver = True
            Dim ctl As UltraDateTimeEditor = TryCast(Me.Control, UltraDateTimeEditor)
            ' A re-layout is needed only when button visibility follows the mouse, or when
            ' AlwaysInEditMode makes DrawAsActive depend on hovering.
            If ctl.DropDownButtonDisplayStyle = ButtonDisplayStyle.OnMouseEnter OrElse _
                ctl.SpinButtonDisplayStyle = ButtonDisplayStyle.OnMouseEnter OrElse ctl.AlwaysInEditMode Then
                Me.DirtyChildElements()
            End If

            MyBase.OnMouseEnter()
        End Sub 'OnMouseEnter

        Protected Overrides Sub OnMouseLeave()
            ' The same rule as OnMouseEnter, so buttons shown on hover are hidden again.
            Me.mouseOver = False
            Dim ctl As UltraDateTimeEditor = TryCast(Me.Control, UltraDateTimeEditor)
            If ctl.DropDownButtonDisplayStyle = ButtonDisplayStyle.OnMouseEnter OrElse _
                ctl.SpinButtonDisplayStyle = ButtonDisplayStyle.OnMouseEnter OrElse ctl.AlwaysInEditMode Then
                Me.DirtyChildElements()
            End If

            MyBase.OnMouseLeave()
        End Sub 'OnMouseLeave

#End Region 'Base Class Overrides

#Region "Base Class Overrides (Not Used)"

        ''' <summary>
        ''' Not Used (yet), always returns <b>UIElementBorderStyle.None</b>.
        ''' </summary>
        Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
            Get
                Return UIElementBorderStyle.None
            End Get
        End Property

        Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
            Get
                Return Border3DSide.All
            End Get
        End Property

#End Region 'Base Class Overrides (Not Used)

#Region "Internal Properties"
        ''' <summary>
        ''' OnMouseEnter shows the button while hovered, while editing, or at design time so it
        ''' stays visible in the designer. Any other style value yields False.
        ''' </summary>
        Friend ReadOnly Property ShouldDisplayDropdown() As Boolean
            Get
                Dim ctl As UltraDateTimeEditor = TryCast(Me.Control, UltraDateTimeEditor)

                If ctl.DropDownButtonDisplayStyle = ButtonDisplayStyle.Always Then
                    Return True
                ElseIf ctl.DropDownButtonDisplayStyle = ButtonDisplayStyle.Never Then
                    Return False
                ElseIf ctl.DropDownButtonDisplayStyle = ButtonDisplayStyle.OnMouseEnter Then
                    Return Me.IsMouseOverElement OrElse _
                        ctl.DateTimeEditor.IsInEditMode OrElse _
                        ctl.IsDesignMode
                End If

                Return False
            End Get
        End Property

        ''' <summary>
        ''' Same rules as ShouldDisplayDropdown, applied to SpinButtonDisplayStyle.
        ''' </summary>
        Friend ReadOnly Property ShouldDisplaySpinButtons() As Boolean
            Get
                Dim ctl As UltraDateTimeEditor = TryCast(Me.Control, UltraDateTimeEditor)

                If ctl.SpinButtonDisplayStyle = ButtonDisplayStyle.Always Then
                    Return True
                ElseIf ctl.SpinButtonDisplayStyle = ButtonDisplayStyle.Never Then
                    Return False
                ElseIf ctl.SpinButtonDisplayStyle = ButtonDisplayStyle.OnMouseEnter Then
                    Return Me.IsMouseOverElement OrElse _
                        ctl.DateTimeEditor.IsInEditMode OrElse _
                        ctl.IsDesignMode
                End If

                Return False
            End Get
        End Property

        ''' <summary>
        ''' The hosted element's hot-tracking state takes precedence. The local flag only covers the
        ''' time before that element is added.
        ''' </summary>
        Friend ReadOnly Property IsMouseOverElement() As Boolean
            Get
                If Not Me.EmbeddableElement Is Nothing Then
                    Return Me.EmbeddableElement.IsHotTracking
                Else
                    Return Me.mouseOver
                End If
            End Get
        End Property

        ''' <summary>
        ''' Searched on every call; Nothing until PositionChildElements has added the editor
        ''' element.
        ''' </summary>
        Friend ReadOnly Property EmbeddableElement() As EmbeddableUIElementBase
            Get
                Return TryCast(Me.GetDescendant(GetType(EmbeddableUIElementBase)), EmbeddableUIElementBase)
            End Get
        End Property
#End Region ' Internal Properties

    End Class

#End Region 'UltraDateTimeEditorUIElement Class

End Namespace
