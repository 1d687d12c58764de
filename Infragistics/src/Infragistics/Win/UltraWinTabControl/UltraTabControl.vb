#Region "Using directives"
Imports System
Imports System.Drawing
Imports System.Data
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization


Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTabs
Imports Infragistics.Shared.Serialization

#End Region

Namespace Infragistics.Win.UltraWinTabControl

#Region "UltraTabControl Class"

	''' <summary>
	''' A multiple page container for other controls.
	''' </summary>
    <ToolboxBitmapAttribute(GetType(UltraTabControl))> _
    <System.ComponentModel.Design.Serialization.DesignerSerializer(GetType(UltraCodeDomSerializer), GetType(CodeDomSerializer))> _
    Public Class UltraTabControl
        Inherits UltraTabControlBase
		Implements IUltraLicensedComponent, ICodeDomSerializableEX

#Region "Constructors and Destructors"

		''' <summary>
		''' Initializes a new instance of the UltraTabControl class.
		''' </summary>
        Public Sub New()
            MyBase.New()

			' Only FileNotFoundException is swallowed, which leaves _license as Nothing. Any other
			' exception from Validate propagates out of the constructor.
			Try
				' TryCast yields Nothing when the returned license is not an UltraLicense, so
				' _license can be Nothing even after validation succeeds.
				Me._license = TryCast(LicenseManager.Validate(GetType(UltraTabControl), Me), UltraLicense)
			Catch ex As System.IO.FileNotFoundException
				' fail silently
			End Try

        End Sub

#End Region 'Constructors and Destructors

		''' <summary>
		''' Free any resources being used by this instance, then call the base class's Dispose() method.
		''' </summary>
		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			' The license is disposed only on an explicit Dispose, not on the finalizer path.
			If disposing Then
				If Not (Me._license Is Nothing) Then
					Me._license.Dispose()
					' Clearing the field means a second Dispose call finds Nothing at the check
					' above and skips the license.
					Me._license = Nothing
				End If
			End If

			' The base is always called, whether or not disposing.
			MyBase.Dispose(disposing)
		End Sub

#Region "ICodeDomSerialization implementation"

		''' <summary>
		''' Called before serialization has occured
		''' </summary>
		''' <param name="serializationInfo">Provides access to the state of the serialization process.</param>
		Private Sub ICodeDomSerializable_BeforeSerialize(ByVal serializationInfo As CodeDomSerializationInfo) Implements ICodeDomSerializable.BeforeSerialize
			' The flag is set before the reparent, so Serializing already reads True while the
			' shared controls are given no tab.
			Me._serializing = True
			Me.ReparentSharedControlsToTab(Nothing)

		End Sub

		''' <summary>
		''' Called after the component had been completly serialized
		''' </summary>
		''' <param name="serializationInfo">Provides access to the state of the serialization process.</param>
		Private Sub ICodeDomSerializable_AfterSerialize(ByVal serializationInfo As CodeDomSerializationInfo) Implements ICodeDomSerializable.AfterSerialize
			' This only clears the flag. The shared controls are handed back to a tab only in
			' AfterSerializationCompleted.
			Me._serializing = False
		End Sub

		''' <summary>
		''' This method is called after deserialization is completed.
		''' </summary>
		''' <param name="manager">The active DeserializationManager.</param>        
		''' <remarks>
		''' <p class="body">This method is provided for classes that need
		''' to do some cleanup after their component usage is deserialized.</p>
		''' </remarks>
		Private Sub ICodeDomSerializable_AfterDeserialize(ByVal manager As System.ComponentModel.Design.Serialization.IDesignerSerializationManager) Implements Infragistics.Shared.Serialization.ICodeDomSerializable.AfterDeserialize
			' When serializing, don't call any method that modifies the code statements.
			' The shared controls are reparented in AfterSerializationCompleted instead.
		End Sub

		Private Sub AfterSerializationCompleted(ByVal manager As System.ComponentModel.Design.Serialization.IDesignerSerializationManager) Implements Infragistics.Shared.Serialization.ICodeDomSerializableEX.AfterSerializationCompleted
			' When no tab is selected this passes Nothing, the same as BeforeSerialize, so the
			' shared controls stay without a tab.
			Me.ReparentSharedControlsToTab(Me.SelectedTab)
		End Sub

		''' <summary>
		''' This method is called after deserialization is completed.
		''' </summary>
		''' <param name="manager">The active DeserializationManager.</param>        
		''' <remarks>
		''' <p class="body">This method is provided for classes that need
		''' to do some cleanup after their component usage is deserialized.</p>
		''' </remarks>
		Private Sub AfterDeserializationCompleted(ByVal manager As System.ComponentModel.Design.Serialization.IDesignerSerializationManager) Implements Infragistics.Shared.Serialization.ICodeDomSerializableEX.AfterDeserializationCompleted

		End Sub

#End Region 'ICodeDomSerialization implementation

#Region "About"

		''' <summary>
		''' Displays information about the control in the Properties window.
		''' </summary>
		<LocalizedDescription("LD_UltraTabControl_P_About")> _
		<LocalizedCategory("LC_Design")> _
		<EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
		<DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
		<ParenthesizePropertyName(True)> _
		<Editor(GetType(AboutDialogEditor), GetType(System.Drawing.Design.UITypeEditor))> _
		<DesignOnly(True)> _
		Public ReadOnly Property About() As Object
            Get
                ' Always Nothing. The property exists only to host AboutDialogEditor in the
                ' Properties window.
                Return Nothing
            End Get
        End Property

#End Region 'About

#Region "IUltraLicensedComponent Members"

		Private _license As UltraLicense = Nothing
		''' <summary>
		''' Returns Nothing when validation failed silently, returned a license of another type, or
		''' after Dispose.
		''' </summary>
		Private ReadOnly Property License() As Infragistics.Shared.UltraLicense Implements Infragistics.Shared.IUltraLicensedComponent.License
			Get
				Return Me._license
			End Get
		End Property

		Private _serializing As Boolean = False
		''' <summary>
		''' True only between BeforeSerialize and AfterSerialize.
		''' </summary>
		Friend ReadOnly Property Serializing() As Boolean
			Get
				Return Me._serializing
			End Get
		End Property
#End Region

    End Class

#End Region

#Region "UltraTabControlKeyActionMapping Class"

    ''' <summary>
    ''' A UltraTabControlKeyActionMapping object is a structure encapsulating the criteria necessary 
    ''' for the performing an action in response to a key action by the user. When used in conjunction
    ''' with UltraTabControlKeyActionMappings collection object, the developer can extend the key mapping
    ''' capabilities of the UltraTabControl. Likewise, the developer can override the built-in key 
    ''' mapping capabilities of the control by utilizing this object and its companion collection object.
    ''' </summary>
    ''' <remarks>
    ''' <para clas="note"><b>Note:</b> Key action mappings specify the action that will be performed when 
    ''' a specific <see cref="System.Windows.Forms.Keys"/> are pressed and specific 
    ''' <see cref="SpecialKeys"/> are held down while the control has focus. </para>
    ''' <seealso cref="UltraTabControlKeyActionMappingsCollection"/>
    ''' <seealso cref="UltraTabControlBase.KeyActionMappings"/>
    ''' </remarks>
    Public Class UltraTabControlKeyActionMapping
        Inherits KeyActionMappingBase

        ''' <summary>
        ''' Creates a new key action mapping.
        ''' </summary>
        ''' <param name="keyCode">specifies the key being pressed</param>
        ''' <param name="actionCode">specifies the action to be performed when the key is pressed</param>
        ''' <param name="statesDisallowed">defines the state that the control can not be in when this action is to be performed</param>
        ''' <param name="statesRequired">defines the state that the control must be in when this action is to be performed</param>
        ''' <param name="specialKeysDisallowed">specifies special key combinations that must not be pressed when the action is to be performed</param>
        ''' <param name="specialKeysRequired">specifies special key combinations that must be pressed when the action is to be performed</param>
        Public Sub New(ByVal keyCode As System.Windows.Forms.Keys, ByVal actionCode As UltraTabControlAction, ByVal statesDisallowed As UltraTabControlStates, ByVal statesRequired As UltraTabControlStates, ByVal specialKeysDisallowed As SpecialKeys, ByVal specialKeysRequired As SpecialKeys)
            MyBase.New(keyCode, actionCode, statesDisallowed, statesRequired, specialKeysDisallowed, specialKeysRequired)
        End Sub

        ''' <summary>
        ''' Returns or sets the action to be performed if all other conditions are met.
        ''' </summary>
        ''' <value>
        ''' <para class="body">The system will validate that a strongly typed 
        ''' enumeration value is assigned to this property and an ArgumentException 
        ''' will be thrown if the value assigned to this property is not a member 
        ''' of the enumeration.</para>
        ''' </value>
        ''' <exception cref="System.ArgumentException">
        ''' <para>The <b>Value</b> is not a member of UltraTabControlAction enumeration.</para>
        ''' </exception>
        ''' <remarks>
        ''' <para>This property controls the action that is
        ''' performed if the conditions for this key action
        ''' mapping are met.</para>
        ''' </remarks>
        Public Shadows Property ActionCode() As UltraTabControlAction
            Get
                Return CType(MyBase.ActionCode, UltraTabControlAction)
            End Get
            Set(ByVal value As UltraTabControlAction)
                ' Only this setter validates. The constructor passes actionCode to the base
                ' without this check. IsDefined also rejects any value that is not exactly one
                ' defined member.
                If Not System.Enum.IsDefined(GetType(UltraTabControlAction), value) Then
                    Throw New ArgumentException(SR.GetString("LE_V2_Exception_12"))
                End If
                MyBase.ActionCode = value
            End Set
        End Property

        ''' <summary>
        ''' Returns or sets the UI state under which the action specified in this key
        ''' action mapping will not be performed. 
        ''' </summary>
        ''' <remarks>
        ''' <para>This property controls whether the associated action
        ''' is permitted to be performed based on the current UI state of the control.</para>
        ''' </remarks>
        ''' <seealso cref="UltraTabControlBase.CurrentState"/>
        Public Shadows Property StateDisallowed() As UltraTabControlStates
            Get
                Return CType(MyBase.StateDisallowed, UltraTabControlStates)
            End Get
            Set(ByVal value As UltraTabControlStates)
                ' No validation here, unlike ActionCode, so any combination of state bits is
                ' stored.
                MyBase.StateDisallowed = value
            End Set
        End Property

        ''' <summary>
        ''' Returns or sets the UI state under which the action specified in this key
        ''' action mapping will be performed. 
        ''' </summary>
        ''' <remarks>
        ''' <para>This property controls whether the associated action
        ''' is permitted to be performed based on the current UI state of the control.</para>
        ''' </remarks>
        ''' <seealso cref="UltraTabControlBase.CurrentState"/>
        Public Shadows Property StateRequired() As UltraTabControlStates
            Get
                Return CType(MyBase.StateRequired, UltraTabControlStates)
            End Get
            Set(ByVal value As UltraTabControlStates)
                MyBase.StateRequired = value
            End Set
        End Property
    End Class

#End Region

#Region "UltraTabControlKeyActionMappingsCollection Class"

    ''' <summary>
    ''' A UltraTabControlKeyActionMappingsCollection contains a collection of 
    ''' UltraTabControlKeyActionMapping objects that are used to extend the control's built-in
    ''' key mappings capabilities or override its built-in key mapping capabilities altogether.
    ''' Each UltraTabControlKeyActionMapping object contained in the collection object encapsulates 
    ''' the criteria necessary for performing an action in response to a key action by the user.
    ''' </summary>
    ''' <remarks>
    ''' <para class="note"><b>Note:</b> Key action mappings specify the action that will be performed when 
    ''' a specific <see cref="System.Windows.Forms.Keys"/> are pressed and specific 
    ''' <see cref="SpecialKeys"/> are held down while the control has focus. </para>
    ''' <seealso cref="UltraTabControlKeyActionMapping"/>
    ''' <seealso cref="UltraTabControlBase.KeyActionMappings"/>
    ''' </remarks>
    Public Class UltraTabControlKeyActionMappingsCollection
        Inherits KeyActionMappingsBase

        ''' <summary>
        ''' Creates a new UltraTabControlKeyActionMappingsCollection.
        ''' </summary>
        Public Sub New()
            MyBase.New(30)
        End Sub

        ''' <summary>
        ''' Resets the mappings to the built-in mappings.
        ''' </summary>
        Public Overrides Sub LoadDefaultMappings()
            ' The bound 11 is the upper index, giving 12 entries (0 to 11). Adding a default
            ' mapping means raising this bound too.
            Dim defaultMappings As UltraTabControlKeyActionMapping() = New UltraTabControlKeyActionMapping(11) {}
            ' Every default mapping requires TabsDisplayed and is rejected while Alt is held. A
            ' zero disallowed state means no state blocks it.
            defaultMappings(0) = New UltraTabControlKeyActionMapping(Keys.[Up], UltraTabControlAction.NavigateUp, CType(0, UltraTabControlStates), UltraTabControlStates.TabsDisplayed, SpecialKeys.Alt, CType(0, SpecialKeys))
            defaultMappings(1) = New UltraTabControlKeyActionMapping(Keys.Down, UltraTabControlAction.NavigateDown, CType(0, UltraTabControlStates), UltraTabControlStates.TabsDisplayed, SpecialKeys.Alt, CType(0, SpecialKeys))
            defaultMappings(2) = New UltraTabControlKeyActionMapping(Keys.Left, UltraTabControlAction.NavigateLeft, CType(0, UltraTabControlStates), UltraTabControlStates.TabsDisplayed, SpecialKeys.Alt, CType(0, SpecialKeys))
            defaultMappings(3) = New UltraTabControlKeyActionMapping(Keys.Right, UltraTabControlAction.NavigateRight, CType(0, UltraTabControlStates), UltraTabControlStates.TabsDisplayed, SpecialKeys.Alt, CType(0, SpecialKeys))
            defaultMappings(4) = New UltraTabControlKeyActionMapping(Keys.Home, UltraTabControlAction.NavigateToFirstTab, CType(0, UltraTabControlStates), UltraTabControlStates.TabsDisplayed, SpecialKeys.Alt, CType(0, SpecialKeys))
            defaultMappings(5) = New UltraTabControlKeyActionMapping(Keys.[End], UltraTabControlAction.NavigateToLastTab, CType(0, UltraTabControlStates), UltraTabControlStates.TabsDisplayed, SpecialKeys.Alt, CType(0, SpecialKeys))
            defaultMappings(6) = New UltraTabControlKeyActionMapping(Keys.PageUp, UltraTabControlAction.NavigatePageUp, CType(0, UltraTabControlStates), UltraTabControlStates.TabsDisplayed, SpecialKeys.Alt, CType(0, SpecialKeys))
            defaultMappings(7) = New UltraTabControlKeyActionMapping(Keys.PageDown, UltraTabControlAction.NavigatePageDown, CType(0, UltraTabControlStates), UltraTabControlStates.TabsDisplayed, SpecialKeys.Alt, CType(0, SpecialKeys))
            ' Space and Enter select the active tab only when it is not already selected.
            defaultMappings(8) = New UltraTabControlKeyActionMapping(Keys.Space, UltraTabControlAction.SelectActiveTab, UltraTabControlStates.ActiveTabIsSelected, UltraTabControlStates.TabsDisplayed, SpecialKeys.Alt, CType(0, SpecialKeys))
            defaultMappings(9) = New UltraTabControlKeyActionMapping(Keys.[Enter], UltraTabControlAction.SelectActiveTab, UltraTabControlStates.ActiveTabIsSelected, UltraTabControlStates.TabsDisplayed, SpecialKeys.Alt, CType(0, SpecialKeys))

            ' Ctrl+Tab moves to the next tab (Ctrl required; Alt and Shift disallowed).
            ' Ctrl+Shift+Tab moves to the previous one (Shift and Ctrl required; Alt disallowed).
            defaultMappings(10) = New UltraTabControlKeyActionMapping(Keys.Tab, UltraTabControlAction.NavigateNextTab, CType(0, UltraTabControlStates), UltraTabControlStates.TabsDisplayed, SpecialKeys.AltShift, SpecialKeys.Ctrl)
            defaultMappings(11) = New UltraTabControlKeyActionMapping(Keys.Tab, UltraTabControlAction.NavigatePreviousTab, CType(0, UltraTabControlStates), UltraTabControlStates.TabsDisplayed, SpecialKeys.Alt, SpecialKeys.ShiftCtrl)

            For Each mapping As UltraTabControlKeyActionMapping In defaultMappings
                Me.Add(mapping)
            Next
        End Sub

        Protected Overrides Function CreateActionStateMappingsCollection() As KeyActionMappingsBase.ActionStateMappingsCollection
            ' The bound 28 gives 29 entries, one per action listed below.
            Dim asms As KeyActionMappingsBase.ActionStateMapping() = New KeyActionMappingsBase.ActionStateMapping(28) {}
            asms(0) = New KeyActionMappingsBase.ActionStateMapping(UltraTabControlAction.ActivateFirstTab, 0L, 0L)
            asms(1) = New KeyActionMappingsBase.ActionStateMapping(UltraTabControlAction.ActivateLastTab, 0L, 0L)
            asms(2) = New KeyActionMappingsBase.ActionStateMapping(UltraTabControlAction.ActivateNextTab, 0L, 0L)
            asms(3) = New KeyActionMappingsBase.ActionStateMapping(UltraTabControlAction.ActivatePreviousTab, 0L, 0L)
            asms(4) = New KeyActionMappingsBase.ActionStateMapping(UltraTabControlAction.ActivateTabNextPage, 0L, 0L)
            ' Only the NextRow and PreviousRow actions pass 16L as the third argument. All other
            ' actions pass 0.
            asms(5) = New KeyActionMappingsBase.ActionStateMapping(UltraTabControlAction.ActivateTabNextRow, 0L, 16L)
            asms(6) = New KeyActionMappingsBase.ActionStateMapping(UltraTabControlAction.ActivateTabPreviousPage, 0L, 0L)
            asms(7) = New KeyActionMappingsBase.ActionStateMapping(UltraTabControlAction.ActivateTabPreviousRow, 0L, 16L)

            asms(8) = New KeyActionMappingsBase.ActionStateMapping(UltraTabControlAction.NavigateDown, 0L, 0L)
            asms(9) = New KeyActionMappingsBase.ActionStateMapping(UltraTabControlAction.NavigateLeft, 0L, 0L)
            asms(10) = New KeyActionMappingsBase.ActionStateMapping(UltraTabControlAction.NavigateNextRow, 0L, 16L)
            asms(11) = New KeyActionMappingsBase.ActionStateMapping(UltraTabControlAction.NavigateNextTab, 0L, 0L)
            asms(12) = New KeyActionMappingsBase.ActionStateMapping(UltraTabControlAction.NavigatePageDown, 0L, 0L)
            asms(13) = New KeyActionMappingsBase.ActionStateMapping(UltraTabControlAction.NavigatePageUp, 0L, 0L)
            asms(14) = New KeyActionMappingsBase.ActionStateMapping(UltraTabControlAction.NavigatePreviousRow, 0L, 16L)
            asms(15) = New KeyActionMappingsBase.ActionStateMapping(UltraTabControlAction.NavigatePreviousTab, 0L, 0L)
            asms(16) = New KeyActionMappingsBase.ActionStateMapping(UltraTabControlAction.NavigateRight, 0L, 0L)
            asms(17) = New KeyActionMappingsBase.ActionStateMapping(UltraTabControlAction.NavigateToFirstTab, 0L, 0L)
            asms(18) = New KeyActionMappingsBase.ActionStateMapping(UltraTabControlAction.NavigateToLastTab, 0L, 0L)
            asms(19) = New KeyActionMappingsBase.ActionStateMapping(UltraTabControlAction.NavigateUp, 0L, 0L)

            asms(20) = New KeyActionMappingsBase.ActionStateMapping(UltraTabControlAction.SelectActiveTab, 0L, 0L)
            asms(21) = New KeyActionMappingsBase.ActionStateMapping(UltraTabControlAction.SelectFirstTab, 0L, 0L)
            asms(22) = New KeyActionMappingsBase.ActionStateMapping(UltraTabControlAction.SelectLastTab, 0L, 0L)
            asms(23) = New KeyActionMappingsBase.ActionStateMapping(UltraTabControlAction.SelectNextTab, 0L, 0L)
            asms(24) = New KeyActionMappingsBase.ActionStateMapping(UltraTabControlAction.SelectPreviousTab, 0L, 0L)
            asms(25) = New KeyActionMappingsBase.ActionStateMapping(UltraTabControlAction.SelectTabNextPage, 0L, 0L)
            asms(26) = New KeyActionMappingsBase.ActionStateMapping(UltraTabControlAction.SelectTabNextRow, 0L, 16L)
            asms(27) = New KeyActionMappingsBase.ActionStateMapping(UltraTabControlAction.SelectTabPreviousPage, 0L, 0L)
            asms(28) = New KeyActionMappingsBase.ActionStateMapping(UltraTabControlAction.SelectTabPreviousRow, 0L, 16L)

            Return New KeyActionMappingsBase.ActionStateMappingsCollection(asms)
        End Function


        ''' <summary>
        ''' Returns or sets a UltraTabControlKeyActionMapping object contained by the collection.
        ''' </summary>
        ''' <param name="index">Input parameter specifying the desired object</param>
        ''' <value>
        ''' <para> Specifies the object to be set.</para>
        ''' </value>
        ''' <exception cref="System.IndexOutOfRangeException">
        ''' <para><b>invalid index</b> is outside of the bounds of the collection.</para>
        ''' </exception>
        ''' <returns>An UltraTabControlKeyActionMappings object reference containing the information from the specified item.</returns>
        ''' <remarks>
        ''' <para class="note"><b>Note:</b> The Default property is the Item property of 
        ''' the collection. All UltraTabControlKeyActionMapping objects within the collection 
        ''' may be accessed by using code that employs the Default property or by using the 
        ''' code that uses the property name.</para>
        ''' </remarks>
        ''' <seealso cref="UltraTabControlKeyActionMapping"/>
        Default Public Overloads Property Item(ByVal index As Integer) As UltraTabControlKeyActionMapping
            Get
                ' Every public accessor in this class calls VerifyMappingsAreLoaded first, except
                ' IsActionAllowed.
                Me.VerifyMappingsAreLoaded()
                ' DirectCast throws InvalidCastException if the stored item is not an
                ' UltraTabControlKeyActionMapping.
                Return DirectCast(MyBase.GetItem(index), UltraTabControlKeyActionMapping)
            End Get

            Set(ByVal Value As UltraTabControlKeyActionMapping)
                Me.VerifyMappingsAreLoaded()
                MyBase.List(index) = Value
            End Set
        End Property

        ''' <summary>
        ''' Supports the <see cref="System.Collections.IEnumerable"/> interface.
        ''' </summary>
        ''' <returns>
        ''' An <b>UltraTabControlKeyActionMappingEnumerator</b> object that can be used to navigate 
        ''' the children of the item.
        ''' </returns>
        Public Overloads Function GetEnumerator() As UltraTabControlKeyActionMappingEnumerator
            Me.VerifyMappingsAreLoaded()
            Return New UltraTabControlKeyActionMappingEnumerator(Me)
        End Function

        ''' <summary>
        ''' An enumerator for an <b>UltraTabControlKeyActionMappingCollection</b>.
        ''' </summary>
        Public Class UltraTabControlKeyActionMappingEnumerator
            Inherits Infragistics.Shared.DisposableObjectEnumeratorBase

            ''' <summary>
            ''' Creates a new enumerator for an <b>UltraTabControlKeyActionMappingCollection</b>.
            ''' </summary>
            Public Sub New(ByVal mappings As UltraTabControlKeyActionMappingsCollection)
                MyBase.New(mappings)
            End Sub

            ''' <summary>
            ''' Returns the current <b>UltraTabControlKeyActionMapping</b>.
            ''' </summary>
            Public Shadows ReadOnly Property Current() As UltraTabControlKeyActionMapping
                Get
                    ' Reads the non-generic IEnumerator.Current and casts it. An item of another
                    ' type throws InvalidCastException.
                    Return DirectCast(DirectCast(Me, System.Collections.IEnumerator).Current, UltraTabControlKeyActionMapping)
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Returns True if the specified action is permitted based on the specified current
        ''' control state.
        ''' </summary>
        ''' <param name="actionCode">Specifies the action</param>
        ''' <param name="currentState">Specifies the current UI state</param>
        Public Overloads Function IsActionAllowed(ByVal actionCode As UltraTabControlAction, ByVal currentState As UltraTabControlStates) As Boolean
            ' The state enum is passed to the base as an Integer.
            Return MyBase.IsActionAllowed(actionCode, CInt(currentState))
        End Function

        ''' <summary>
        ''' <para class="body">Copies the UltraTabControlKeyActionMapping elements of this collection to an array, starting at a particular index.</para>
        ''' </summary>
        ''' <param name="array">The target array.</param>
        ''' <param name="index">The index in the target array of the item to start copying to.</param>
        ''' <exception cref="System.IndexOutOfRangeException">
        ''' <para>The index is less than zero or greater than or equal to the length of the array.</para>
        ''' </exception>
        Public Overloads Sub CopyTo(ByVal array() As UltraTabControlKeyActionMapping, ByVal index As Integer)
            Me.VerifyMappingsAreLoaded()
            MyBase.CopyTo(array, index)
        End Sub
    End Class

#End Region

#Region "UltraTabControlUIElement Class"

    ''' <summary>
    ''' UI element for the UltraTabControl
    ''' </summary>
    Public Class UltraTabControlUIElement
        Inherits ControlUIElementBase

#Region "Constructor"

        ''' <summary>
        ''' Constructor for UltraTabControlUIElement.
        ''' </summary>
        ''' <param name="tabControl">The tab control that  the element will represent.</param>
        Public Sub New(ByVal tabControl As UltraTabControlBase)
            MyBase.New(tabControl, tabControl, True)
            Me._tabControl = tabControl
        End Sub

#End Region

#Region "Base Class Overrides"

        ''' <summary>
        ''' Returns the border style of the control.
        ''' </summary>
        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                ' NotePageFlat and every style other than NotePage and VisualStudio2005 fall
                ' through to no border.
                If Me._tabControl.StyleResolved = UltraTabControlStyle.NotePage Then
                    Return UIElementBorderStyle.Raised
                ElseIf Me._tabControl.StyleResolved = UltraTabControlStyle.VisualStudio2005 Then
                    Return UIElementBorderStyle.Solid
                End If

                Return UIElementBorderStyle.None
            End Get
        End Property

        ''' <summary>
        ''' Returns the current state of the UltraTabControl.
        ''' </summary>
        Protected Overrides ReadOnly Property CurrentState() As Long
            Get
                ' CInt narrows the state to Integer before it is widened back to Long.
                Return CInt(Me._tabControl.CurrentState)
            End Get
        End Property

        ''' <summary>
        ''' Draws the background color of the element.
        ''' </summary>
        ''' <param name="drawParams">Structure that provides information about background drawing.</param>
        Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
            ' The back color is left to the page area element when one is present among the
            ' descendants. The control paints its own only when there is none, as with the Wizard
            ' and NotePage styles, whose layout never adds a page area.
            Dim bkgndElem As TabPageAreaUIElement = TryCast(Me.GetDescendant(GetType(TabPageAreaUIElement)), TabPageAreaUIElement)
            If bkgndElem Is Nothing Then
                MyBase.DrawBackColor(drawParams)
            End If
        End Sub

        ''' <summary>
        ''' Draws the background image of the element.
        ''' </summary>
        ''' <param name="drawParams">Structure that provides information about background drawing.</param>
        Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
            ' Same rule as DrawBackColor: the image background is drawn here only when no page
            ' area element exists.
            Dim bkgndElem As TabPageAreaUIElement = TryCast(Me.GetDescendant(GetType(TabPageAreaUIElement)), TabPageAreaUIElement)
            If bkgndElem Is Nothing Then
                MyBase.DrawImageBackground(drawParams)
            End If
        End Sub

        ''' <summary>
        ''' Initializes the appearance structure.
        ''' </summary>
        ''' <param name="appearance">The an AppearanceData structure to be passed in and resolved to reflect the element's current appearance.</param>
        ''' <param name="requestedProps">The AppearancePropFlags enumeration specifying which properties to resolve.</param>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            ' While the control is disposing or disposed, both masks and the client-area
            ' resolution are skipped, and only the base resolves the appearance.
            If (Not Me._tabControl.Disposing AndAlso Not Me._tabControl.IsDisposed) Then
                ' The image is drawn in the background of the control's client area by the page area
                ' using the page image. Only the client area is to be drawn in the back color with the
                ' image over-layed, not the whole tab control, so these flags are reset here.
                '
                requestedProps = requestedProps And CType(-65011721L, AppearancePropFlags)

                requestedProps = requestedProps And CType(-2147483649L, AppearancePropFlags)

                Me._tabControl.ResolveClientAreaAppearance(appearance, requestedProps)
            End If

            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

        ''' <summary>
        ''' The table of mappings of keys to actions for the UltraTabControl.
        ''' </summary>
        Protected Overrides ReadOnly Property KeyActionMappings() As Infragistics.Win.KeyActionMappingsBase
            Get
                Return Me._tabControl.KeyActionMappings
            End Get
        End Property

        ''' <summary>
        ''' Handles pre-processing of mouse down messages (occurs before object has focus).
        ''' </summary>
        ''' <param name="msgInfo">Information about the mouse message</param>
        Protected Overrides Function OnPreMouseDown(ByRef msgInfo As Infragistics.Win.MouseMessageInfo) As Boolean
            Dim element As UIElement = Me.ElementFromPoint(New Point(msgInfo.X, msgInfo.Y))

            ' Right-button presses always pass through untouched, as do clicks outside any
            ' element.
            If Not element Is Nothing AndAlso msgInfo.Buttons <> System.Windows.Forms.MouseButtons.Right Then
                Dim tab As UltraTab = TryCast(element.GetContext(GetType(UltraTab), True), UltraTab)

                ' Focus is only forced for a press inside a tab's context, on an enabled control
                ' that does not yet have focus.
                If Not tab Is Nothing AndAlso Me._tabControl.Enabled AndAlso Not Me._tabControl.Focused Then
                    If Not Me._tabControl.InternalSetFocus() Then
                        ' Returning True here stops the press when focus could not be taken, so
                        ' the tab is not selected.
                        Return True
                    End If

                    ' don't allow tab select if control does not contain focus
                    If Not Me._tabControl.ContainsFocus AndAlso Not Me._tabControl.IsDesignMode Then
                        Return True
                    End If
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' Virtual function to perform an action.
        ''' </summary>
        ''' <param name="actionCode">Enumeration specifying action to perform</param>
        ''' <param name="shiftKeyDown">Indicates if the shift key is down</param>
        ''' <param name="ctlKeyDown">Indicates if any of the ctl keys are down</param>
        ''' <returns>True if action was performed</returns>
        Protected Overrides Function PerformKeyAction(ByVal actionCode As System.Enum, ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean) As Boolean
            ' The shift and ctrl flags are not forwarded. Modified keys are told apart only by
            ' each mapping's SpecialKeys criteria. CType throws if actionCode is not an
            ' UltraTabControlAction.
            Return Me._tabControl.PerformAction(CType(actionCode, UltraTabControlAction))
        End Function


        ''' <summary>
        ''' Positions the child elements of this control.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            ' Layout stops before Clear, so a disposing control keeps whatever child elements it
            ' already had.
            If Me._tabControl.IsDisposed OrElse Me._tabControl.Disposing Then
                Return
            End If
            ' Child elements are rebuilt on every layout pass. The cached elements are re-added,
            ' and are only recreated after they have been disposed.
            Me.ChildElements.Clear()

            Dim selectedTab As UltraTab = Me._tabControl.SelectedTab
            Dim rectInsideBorders As Rectangle = Me.RectInsideBorders
            Dim rectElement As Rectangle = rectInsideBorders

            Select Case Me._tabControl.StyleResolved
                Case UltraTabControlStyle.Wizard
                    If Me._tabControl.IsDesignMode Then
                        ' Design mode only: the element sits at the top right, 15 high. Its width
                        ' is 84 plus both ear mark widths. Example: a 10 pixel ear mark gives 84 +
                        ' 20 = 104.
                        rectElement.Width = 84 + 2 * Me.TabControl.NotePageEarMarkTopRight.Size.Width
                        rectElement.Height = 15
                        rectElement.Y = rectInsideBorders.Y
                        rectElement.X = rectInsideBorders.Right - rectElement.Width

                        Me.WizardUIElement.Rect = rectElement
                        Me.ChildElements.Add(Me.WizardUIElement)
                    End If

                Case UltraTabControlStyle.NotePage, UltraTabControlStyle.NotePageFlat
                    If Me._tabControl.IsDesignMode Then
                        ' Design mode only: 84 by 15, right-aligned at the top of the
                        ' inside-border rectangle.
                        rectElement.Width = 84
                        rectElement.Height = 15
                        rectElement.Y = rectInsideBorders.Y
                        rectElement.X = rectInsideBorders.Right - rectElement.Width

                        Me.PageNumberElement.Rect = rectElement
                        Me.ChildElements.Add(Me.PageNumberElement)
                    End If

                    If Me._tabControl.Tabs.Count > 0 Then
                        ' Together with the check just below, this means the left ear mark is only
                        ' considered when a tab is selected, whether or not in design mode.
                        If Not (selectedTab Is Nothing AndAlso Not Me._tabControl.IsDesignMode) Then
                            If Not (selectedTab Is Nothing) Then
                                ' The left ear mark is shown when the selected tab is not the
                                ' first selectable one. In design mode on an UltraTabControl it is
                                ' shown even on the first tab.
                                If (Me._tabControl.IsDesignMode AndAlso TypeOf Me._tabControl Is UltraTabControl) OrElse _
                                                    selectedTab IsNot Me._tabControl.VisibleTabs.FirstSelectableTab Then
                                    ' Reset from the full inside rectangle, because rectElement
                                    ' may still hold the page number rectangle set above.
                                    rectElement = rectInsideBorders
                                    rectElement.Size = TabControl.NotePageEarMarkTopLeft.Size
                                    Me.LeftEarMarkUIElement.Rect = rectElement
                                    Me.ChildElements.Add(Me.LeftEarMarkUIElement)
                                End If
                            End If

                        End If
                        ' The right ear mark is shown when no tab is selected, or the selected tab
                        ' is not the last selectable one. Unlike the left mark, there is no
                        ' design-mode override.
                        If selectedTab Is Nothing OrElse Not selectedTab Is Me._tabControl.VisibleTabs.LastSelectableTab Then
                            ' rectElement may still hold the left ear mark's rectangle or the page
                            ' number rectangle here, so Y and X are set again below.
                            rectElement.Size = TabControl.NotePageEarMarkTopRight.Size
                            rectElement.Y = rectInsideBorders.Y
                            rectElement.X = rectInsideBorders.Right - rectElement.Width

                            If Me._tabControl.IsDesignMode Then
                                ' In design mode the right ear mark moves 86 pixels left so it
                                ' sits clear of the 84-wide page number element at the right edge,
                                ' with a 2 pixel gap (84 + 2 = 86).
                                rectElement.Offset(-86, 0)
                            End If

                            Me.RightEarMarkUIElement.Rect = rectElement
                            Me.ChildElements.Add(Me.RightEarMarkUIElement)
                        End If
                    End If

                ' Every style other than Wizard, NotePage and NotePageFlat gets a tab area and a
                ' page area.
                Case Else
                    ' Calculate and position tab area and page area uielements
                    '
                    Dim tabRect As Rectangle = Me._tabControl.TabHeaderAreaRect
                    Dim pageRect As Rectangle = rectInsideBorders
                    Dim bordersDrawn As Border3DSide = Me.TabPageAreaUIElement.BorderSides

                    ' Calculate page area rect
                    If Me._tabControl.Tabs.VisibleTabsCount > 0 Then
                        ' The top border width is used as the overlap for every orientation, not
                        ' just the top ones.
                        Dim visAreaBorderThickness As Integer = Me.TabPageAreaUIElement.GetBorderWidths(Me.TabPageAreaUIElement.BorderStyle, Border3DSide.Top).Top
                        Select Case Me._tabControl.TabOrientation
                            Case TabOrientation.BottomLeft, TabOrientation.BottomRight
                                ' The page area shrinks by the tab strip size minus one border
                                ' thickness, so the two overlap by that border. Example: a tab
                                ' strip 24 high with a 1 pixel border makes the page 23 shorter.
                                pageRect.Height -= (tabRect.Height - visAreaBorderThickness)
                            Case TabOrientation.LeftTop, TabOrientation.LeftBottom
                                pageRect.Width -= (tabRect.Width - visAreaBorderThickness)
                                pageRect.X += (tabRect.Width - visAreaBorderThickness)
                            Case TabOrientation.RightTop, TabOrientation.RightBottom
                                pageRect.Width -= (tabRect.Width - visAreaBorderThickness)
                            ' Top orientations also move the page origin down by the same amount.
                            ' Example: 24 - 1 gives Y + 23. Bottom and right orientations only
                            ' shrink the page.
                            Case Else
                                ' TopLeft, TopRight and any other orientation
                                pageRect.Height -= (tabRect.Height - visAreaBorderThickness)
                                pageRect.Y += (tabRect.Height - visAreaBorderThickness)
                        End Select
                    End If

                    ' Set rect for page area ui element and add to child elements.
                    ' 
                    Me.TabPageAreaUIElement.Rect = pageRect
                    Me.ChildElements.Add(Me.TabPageAreaUIElement)

                    ' Set rect for tab area
                    Me.TabAreaUIElement.Rect = tabRect
                    Me.ChildElements.Add(Me.TabAreaUIElement)
            End Select

        End Sub

#End Region ' Base Class Overrides

#Region "UltraTabControl Properties"

        ''' <summary>
        ''' Returns the tab control that instantiated this uielement.
        ''' </summary>
        Public ReadOnly Property TabControl() As UltraTabControlBase
            Get
                Return Me._tabControl
            End Get
        End Property

#End Region

#Region "Private/Internal Methods and Properties"

        ''' <summary>
        ''' Assigned only in the constructor.
        ''' </summary>
        Private _tabControl As UltraTabControlBase

        Private _leftEarMarkUIElement As NotePageEarMarkUIElement = Nothing
        Private ReadOnly Property LeftEarMarkUIElement() As NotePageEarMarkUIElement
            Get
                ' Created on first use and recreated only after disposal, so the instance survives
                ' ChildElements.Clear between layouts.
                If Me._leftEarMarkUIElement Is Nothing OrElse Me._leftEarMarkUIElement.Disposed Then
                    ' True builds the left ear mark; the right one below passes False.
                    Me._leftEarMarkUIElement = New NotePageEarMarkUIElement(Me, Me._tabControl, True)
                End If
                Return Me._leftEarMarkUIElement
            End Get
        End Property
        Private _rightEarMarkUIElement As NotePageEarMarkUIElement = Nothing
        Private ReadOnly Property RightEarMarkUIElement() As NotePageEarMarkUIElement
            Get
                If Me._rightEarMarkUIElement Is Nothing OrElse Me._rightEarMarkUIElement.Disposed Then
                    Me._rightEarMarkUIElement = New NotePageEarMarkUIElement(Me, Me._tabControl, False)
                End If
                Return Me._rightEarMarkUIElement
            End Get
        End Property

        Private _wizardUIElement As WizardNavigationUIElement = Nothing
        Private _pageNumberElement As TabPageNumberUIElement = Nothing

        ''' <summary>
        ''' the tab area UI element
        ''' </summary>
        Private _tabAreaUIElement As UIElement = Nothing
        Private ReadOnly Property TabAreaUIElement() As UIElement
            Get
                If Me._tabAreaUIElement Is Nothing OrElse Me._tabAreaUIElement.Disposed Then
                    ' The tab area is built by the TabManager, not constructed here, and is cached
                    ' under the same disposal rule as the other elements.
                    Me._tabAreaUIElement = Me._tabControl.TabManager.CreateTabAreaUIElement(Me)
                End If

                Return Me._tabAreaUIElement

            End Get
        End Property

        ''' <summary>
        ''' The page area ui element
        ''' </summary>
        Private _tabPageAreaUIElement As TabPageAreaUIElement = Nothing
        Private ReadOnly Property TabPageAreaUIElement() As TabPageAreaUIElement
            Get
                If Me._tabPageAreaUIElement Is Nothing OrElse Me._tabPageAreaUIElement.Disposed Then
                    Me._tabPageAreaUIElement = New TabPageAreaUIElement(Me, Me._tabControl)
                End If

                Return Me._tabPageAreaUIElement
            End Get
        End Property

        Private ReadOnly Property PageNumberElement() As TabPageNumberUIElement
            Get
                If (Me._pageNumberElement Is Nothing) OrElse Me._pageNumberElement.Disposed Then
                    Me._pageNumberElement = New TabPageNumberUIElement(Me, Me._tabControl)
                End If

                Return Me._pageNumberElement
            End Get
        End Property

        Private ReadOnly Property WizardUIElement() As WizardNavigationUIElement
            Get
                If Me._wizardUIElement Is Nothing OrElse Me._wizardUIElement.Disposed Then
                    Me._wizardUIElement = New WizardNavigationUIElement(Me, Me._tabControl)
                End If

                Return Me._wizardUIElement
            End Get
        End Property
#End Region

    End Class


#End Region
End Namespace
