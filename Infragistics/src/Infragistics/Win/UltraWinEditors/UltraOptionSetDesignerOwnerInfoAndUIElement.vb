' These classes connect an option-set control to the embeddable editor framework. The designer
' adds one item when the control is first placed and has no items. The owner-info class answers
' the editor's questions about value, value list, appearance, focus and mnemonics by reading the
' control passed to its constructor. The main UI element hosts one option-set editor element,
' sizes it to the area inside the border, and puts the editor in edit mode both during layout and
' on mouse-down. GetValue reads the editor's value while it is editing and the value list's
' selection otherwise.
Namespace Infragistics.Win.UltraWinEditors
#Region "UltraOptionSetControlDesigner"
    ''' <summary>
    ''' This is the designer for the UltraOptionSet control.
    ''' </summary>
    Public Class UltraOptionSetControlDesigner
        Inherits Infragistics.Win.UltraControlDesigner

#Region "OnSetComponentDefaults"
        '
        ''' <summary>
        ''' This function is called when the control is first placed on the form.  Initialize defaults.
        ''' </summary>
        Public Overrides Sub OnSetComponentDefaults()

            ' now initialize
            '
            Dim uos As UltraOptionSet = TryCast(Me.Control, UltraOptionSet)

            ' Only an empty list gets the placeholder item, so a control that already has items
            ' keeps them unchanged.
            If (uos.Items.Count = 0) Then
                uos.Items.Add("Default Item")
            End If
        End Sub
#End Region ' OnSetComponentDefaults

    End Class
#End Region ' UltraOptionSetControlDesigner

#Region "UltraOptionSetControlOwnerInfo"
    Public Class UltraOptionSetControlOwnerInfo
        Inherits EmbeddableEditorOwnerBase

        ''' <summary>
        ''' Every override reads the control through the private UltraOptionSet property, so this
        ''' field must be set by the constructor before any call.
        ''' </summary>
        Private optionSetControl As UltraOptionSet = Nothing

        Public Sub New(ByVal optionSet As UltraOptionSet)
            Me.optionSetControl = optionSet
        End Sub

        Public Overrides ReadOnly Property DesignMode() As Boolean
            Get
                Return Me.UltraOptionSet.IsDesignMode
            End Get
        End Property

        Public Overrides Function GetValueList(ByVal ownerContext As Object) As IValueList
            Return Me.UltraOptionSet.ValueList
        End Function

        Public Overrides Function [GetControl](ByVal ownerContext As Object) As System.Windows.Forms.Control
            Return Me.UltraOptionSet
        End Function

        ''' <summary>
        ''' Reports Object as the data type, so the owner imposes no specific type on item
        ''' DataValues.
        ''' </summary>
        Public Overrides Function GetDataType(ByVal ownerContext As Object) As System.Type
            Return GetType(Object)
        End Function

        Public Overrides Sub GetFormatInfo(ByVal ownerContext As Object, ByRef format As String, ByRef provider As System.IFormatProvider)
            'return null instead of Empty
            format = Nothing
            ' Both outputs are cleared, so the editor receives neither a format string nor a
            ' format provider.
            provider = Nothing
        End Sub

        ''' <summary>
        ''' Outside edit mode the value comes from the value list's selection: SelectedIndex -1
        ''' yields Nothing, and index 2 yields the DataValue of the third item. In edit mode the
        ''' editor's own Value is returned.
        ''' </summary>
        Public Overrides Function GetValue(ByVal ownerContext As Object) As Object
            If (Not Me.UltraOptionSet.OptionSetEditor.IsInEditMode) Then
                Dim selectedIndex As Integer = Me.UltraOptionSet.ValueList.SelectedIndex
                If selectedIndex = -1 Then
                    Return Nothing
                End If
                Return Me.UltraOptionSet.ValueList.ValueListItems(selectedIndex).DataValue
            End If

            Return Me.UltraOptionSet.OptionSetEditor.Value
        End Function

        Public Overrides Function IsEnabled(ByVal ownerContext As Object) As Boolean
            Return Me.UltraOptionSet.Enabled
        End Function

        Public Overrides Function ResolveAppearance(ByVal ownerContext As Object, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal area As EmbeddableEditorArea, ByVal hotTracking As Boolean, ByVal customArea As String) As Boolean
            ' Only the Custom area named "ItemAppearance" resolves item appearance. Every other
            ' area, including Custom with any other name, gets the control's general appearance.
            If (EmbeddableEditorArea.Custom = area) AndAlso customArea = "ItemAppearance" Then
                Me.UltraOptionSet.ResolveItemAppearance(appearance, requestedProps)
            Else
                Me.UltraOptionSet.ResolveAppearance(appearance, requestedProps)
            End If

            ' Returns True whichever branch ran.
            Return True
        End Function

        Public Overrides Function ShouldDrawFocus(ByVal ownerContext As Object) As Boolean
            ' GetControl ignores the context and returns the wrapped control, so focus is drawn
            ' only while that control itself is focused.
            Return Me.GetControl(ownerContext).Focused
        End Function

        ''' <summary>
        ''' Always nullable, which matches GetValue returning Nothing when no item is selected.
        ''' </summary>
        Public Overrides Function IsNullable(ByVal ownerContext As Object) As Boolean
            Return True
        End Function


        Public Overrides Function ShowHotkeyPrefix(ByVal ownerContext As Object) As Boolean
            Return Me.UltraOptionSet.UseMnemonics
        End Function

        Private ReadOnly Property UltraOptionSet() As Infragistics.Win.UltraWinEditors.UltraOptionSet
            Get
                Return optionSetControl
            End Get
        End Property

        Public Overrides Function GetEditor(ByVal ownerContext As Object) As EmbeddableEditorBase
            Return Me.UltraOptionSet.Editor
        End Function

        Public Overrides Function GetImageTransparentColor(ByVal ownerContext As Object) As Color
            Return Me.UltraOptionSet.ImageTransparentColor
        End Function

        Public Overrides Function GetEditorElement(ByVal ownerContext As Object) As EmbeddableUIElementBase
            ' Returns Nothing until the control has a main element. After that, it returns the
            ' first EmbeddableUIElementBase found among that element's descendants.
            Dim mainElement As UIElement = CType(optionSetControl, IUltraControlElement).MainUIElement
            If mainElement Is Nothing Then
                Return Nothing
            End If

            Return TryCast(mainElement.GetDescendant(GetType(Infragistics.Win.EmbeddableUIElementBase)), Infragistics.Win.EmbeddableUIElementBase)
        End Function

        Public Overrides Sub AccessibilityNotifyClients(ByVal ownerContext As Object, ByVal eventId As AccessibleEvents)
            ' Editor accessibility events are handed to the control's own handler with the same
            ' event id.
            Me.optionSetControl.OnEditorAccessibleEventOccurred(eventId)
        End Sub


    End Class
#End Region ' UltraOptionSetControlOwnerInfo

#Region "UltraOptionSetUIElement"
    ''' <summary>
    ''' Main UI element of the UltraOptionSet control.
    ''' </summary>
    Public Class UltraOptionSetUIElement
        Inherits Infragistics.Win.ControlUIElementBase

        Public Sub New(ByVal control As UltraOptionSet)
            ' The option-set control is passed as both base-constructor arguments.
            MyBase.New(control, control)
        End Sub


        Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
            Get
                Return Me.UltraOptionSetControl.BorderStyleResolved
            End Get
        End Property

        Protected Overrides Sub PositionChildElements()
            ' The old children are held aside and the collection is cleared. The existing
            ' OptionSetEmbeddableUIElement is then pulled out of them, searching nested elements,
            ' and passed to GetEmbeddableElement as the existing element.
            Dim oldChildElementsCollection As UIElementsCollection = Me.childElementsCollection

            If Not Me.childElementsCollection Is Nothing Then
                Me.childElementsCollection = Nothing
            End If

            ' Extract existing element, if any. Pass in true for 'searchNested'
            '
            Dim element As OptionSetEmbeddableUIElement = UIElement.ExtractExistingElement(oldChildElementsCollection, GetType(OptionSetEmbeddableUIElement), True)

            ' The control's OwnerInfo is supplied as the element's owner, with this element as
            ' parent.
            Dim editorElement As EmbeddableUIElementBase = Me.UltraOptionSetControl.OptionSetEditor.GetEmbeddableElement(Me, Me.UltraOptionSetControl.OwnerInfo, Me.UltraOptionSetControl, True, True, False, element)
            ' The editor element fills everything inside this element's borders.
            editorElement.Rect = Me.RectInsideBorders

            ' Make sure that the value in the editor is synchronized with the
            ' element's value.
            '
            If (Not Me.UltraOptionSetControl.OptionSetEditor.IsInEditMode) Then
                ' Enter edit mode directly.
                '
                Me.UltraOptionSetControl.OptionSetEditor.EnterEditMode(editorElement)
            End If

            ' Common child adding.
            Me.ChildElements.Add(editorElement)
        End Sub 'PositionChildElements

        ''' <summary>
        ''' The control's appearance is resolved before the base call, so it is applied first.
        ''' </summary>
        Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
            Me.UltraOptionSetControl.ResolveAppearance(appearance, requestedProps)

            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

        Private ReadOnly Property UltraOptionSetControl() As UltraOptionSet
            Get
                Return TryCast(Me.Control, UltraOptionSet)
            End Get
        End Property

        Protected Overrides Function OnPreMouseDown(ByRef msgInfo As MouseMessageInfo) As Boolean
            ' Right-clicks skip the focus logic and go straight to the edit-mode step.
            If msgInfo.Buttons <> MouseButtons.Right Then
                ' Only an enabled control that does not yet contain focus tries to take it.
                If Me.Control.Enabled AndAlso Me.Control.ContainsFocus = False Then
                    Dim isDesignMode As Boolean = Me.UltraOptionSetControl.IsDesignMode

                    If isDesignMode = False Then
                        Try
                            ' When HasSamePublicKey holds for the control's type, a UI permission
                            ' covering all windows is asserted before calling Focus.
                            If Infragistics.Shared.DisposableObject.HasSamePublicKey(Me.Control.GetType()) Then
                                Dim p As New System.Security.Permissions.UIPermission(System.Security.Permissions.UIPermissionWindow.AllWindows)
                                p.Assert()
                            End If

                            ' Any exception from the assert or from Focus is swallowed. A failed
                            ' attempt is then caught by the focus check that follows.
                            Me.Control.Focus()
                        Catch
                        End Try
                    End If

                    ' Outside design mode, if focus still was not taken, the method returns True
                    ' before the edit-mode step runs.
                    If Me.Control.ContainsFocus = False AndAlso isDesignMode = False Then
                        Return True
                    End If
                End If
            End If

            ' This is reached on right-clicks, when focus was already held or just gained, and in
            ' design mode. An editor not yet editing is put into edit mode on its element, and the
            ' element's owner is told through OnEnterEditor.
            Dim optionSetElement As OptionSetEmbeddableUIElement = TryCast(Me.GetDescendant(GetType(OptionSetEmbeddableUIElement)), OptionSetEmbeddableUIElement)
            If Not optionSetElement Is Nothing Then
                Dim editorBase As EmbeddableEditorBase = optionSetElement.Editor

                If (Not editorBase.IsInEditMode) Then
                    editorBase.EnterEditMode(optionSetElement)
                    optionSetElement.Owner.OnEnterEditor(editorBase)
                End If
            End If

            ' Returns False on every path that gets this far.
            Return False
        End Function 'OnPreMouseDown

    End Class
#End Region
End Namespace
