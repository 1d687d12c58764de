' Keeps an ordered list of key-to-action mappings that fills itself with a subclass's default
' mappings when it is first read or changed while empty. It also reports which mappings apply to a
' key, modifier and state combination. Most members call VerifyMappingsAreLoaded first, and that
' method calls the abstract LoadDefaultMappings. The mappingsAlreadyLoaded flag is the state they
' share: Clear and Reset set it either to keep the list empty or to bring the defaults back. A
' separate read-only list of action-state rules, built lazily by the abstract
' CreateActionStateMappingsCollection, decides whether an action is permitted for a given state
' bit mask.
#Region "Imports"

Imports System.Windows.Forms
Imports Infragistics.Win

Imports System.Collections

#End Region ' Imports

Namespace Infragistics.Win

    ''' <summary>
    ''' A base class that wraps and manages a set of <b>KeyActionMapping</b> instances.
    ''' </summary>
    Public MustInherit Class KeyActionMappingsBase
        Inherits Infragistics.Shared.DisposableObjectCollectionBase

#Region "Private Class Variables"

        ' The initial capacity of the underlying collection
        '
        Private initialCapacityValue As Integer

        ' An instance of a class that is used to determine if the correct mapping
        ' should be applied given the specified action and UI element state
        '
        Private actionStateMappingsCollectionValue As ActionStateMappingsCollection = Nothing

        ' An indicator used to monitor the re/set state of this collection
        '
        Private mappingsAlreadyLoaded As Boolean = False

#End Region ' Private Class Variables

#Region "Constructor"

        ''' <summary>
        ''' Only stores the capacity that InitialCapacity later reports. No mappings exist until the
        ''' first member that calls VerifyMappingsAreLoaded.
        ''' </summary>
        Protected Sub New(ByVal initialCapacity As Integer)
            Me.initialCapacityValue = initialCapacity
        End Sub

#End Region ' Constructor

#Region "Class Code"

#Region "Public Class Properties"

        ''' <summary>
        ''' Returns the number of <b>KeyActionMapping</b> instances in the current collection.
        ''' </summary>
        Public Overrides ReadOnly Property Count() As Integer
            Get
                ' Reading Count on a fresh collection triggers the default load, so it does not
                ' report zero merely because the defaults have not been added yet. After Clear it
                ' can return zero.
                Me.VerifyMappingsAreLoaded()

                Return MyBase.Count
            End Get
        End Property

#End Region ' Public Class Properties

#End Region ' Class Code

#Region "Base Class Overrides"

        Protected Overrides ReadOnly Property InitialCapacity() As Integer
            Get
                Return Me.initialCapacityValue
            End Get
        End Property

        Public Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                Return False
            End Get
        End Property

#End Region ' Base Class Overrides

#Region " KeyActionMappingsBase Implementation "

#Region "Private Class Properties"

        ''' <summary>
        ''' Built on first use and cached. If the subclass factory returns Nothing, the field stays
        ''' Nothing and the factory is asked again on the next read.
        ''' </summary>
        Protected ReadOnly Property ActionStateMappings() As ActionStateMappingsCollection
            Get
                If Me.actionStateMappingsCollectionValue Is Nothing Then
                    Me.actionStateMappingsCollectionValue = Me.CreateActionStateMappingsCollection
                End If

                Return Me.actionStateMappingsCollectionValue
            End Get
        End Property

#End Region

#Region "Protected Class Methods"

        Public Function IsActionAllowed(ByVal actionCode As System.Enum, ByVal currentState As Long) As Boolean
            ' Returns False when the subclass supplied no rule collection. Otherwise the rule
            ' search below decides.
            Return Not Me.ActionStateMappings Is Nothing AndAlso Me.ActionStateMappings.IsActionAllowed(actionCode, currentState)
        End Function

#End Region ' Protected Class Methods

#End Region ' KeyActionMappingsBase Implementation

#Region "IList Interface Implementation"

#Region "Private Class Methods"

        Public Function Add(ByVal mapping As KeyActionMappingBase) As Integer
            ' Loading the defaults before adding means an Add on a fresh, empty collection appends
            ' after the defaults instead of replacing them. Insert behaves the same way.
            Me.VerifyMappingsAreLoaded()

            Return MyBase.List.Add(mapping)
        End Function

        Public Sub Clear()
            MyBase.List.Clear()

            ' Setting the flag after emptying stops VerifyMappingsAreLoaded from refilling the
            ' list, so a cleared collection stays empty. Reset is the way to get the defaults
            ' back.
            Me.mappingsAlreadyLoaded = True

        End Sub

        ''' <summary>
        ''' Scans the mappings in list order and collects each one whose DoesMappingApply accepts
        ''' the key, state and modifiers. It returns Nothing when the collection is empty, but an
        ''' empty array when mappings exist and none match. A match with ByPassTrailingActions set
        ''' ends the scan after itself. For example, if the second of three matches has that flag,
        ''' only the first two are returned.
        ''' </summary>
        Public Function GetActionMappings(ByVal keyCode As Keys, ByVal state As Long, ByVal specialKeyState As SpecialKeys) As KeyActionMappingBase()
            Me.VerifyMappingsAreLoaded()

            If Me.Count < 1 Then
                Return Nothing
            End If

            Dim mappingsList As New ArrayList(3)
            For Each currentMapping As KeyActionMappingBase In Me
                If currentMapping.DoesMappingApply(keyCode, state, specialKeyState) Then
                    mappingsList.Add(currentMapping)

                    If currentMapping.ByPassTrailingActions Then
                        Exit For
                    End If

                End If
            Next

            Return DirectCast(mappingsList.ToArray(GetType(KeyActionMappingBase)), KeyActionMappingBase())
        End Function

        ''' <summary>
        ''' Translates the live Control.ModifierKeys into SpecialKeys flags. Holding Ctrl and Shift
        ''' gives Shift Or Ctrl, and holding no modifiers gives zero.
        ''' </summary>
        Public Shared Function GetCurrentSpecialKeyState() As SpecialKeys
            Dim keyState As Keys = Control.ModifierKeys
            Dim specialKeys As SpecialKeys = CType(0, SpecialKeys)

            If (keyState And Keys.Shift) <> 0 Then
                specialKeys = specialKeys Or SpecialKeys.Shift
            End If

            If (keyState And Keys.Control) <> 0 Then
                specialKeys = specialKeys Or SpecialKeys.Ctrl
            End If

            If (keyState And Keys.Alt) <> 0 Then
                specialKeys = specialKeys Or SpecialKeys.Alt
            End If

            Return specialKeys
        End Function


        Public Sub Insert(ByVal index As Integer, ByVal mapping As KeyActionMappingBase)
            Me.VerifyMappingsAreLoaded()

            MyBase.List.Insert(index, mapping)
        End Sub

        ''' <summary>
        ''' Takes key data with the modifier bits folded in. Each modifier bit is stripped from
        ''' keyData and moved into a SpecialKeys value, so Keys.Add Or Keys.Control is tested as
        ''' Keys.Add with SpecialKeys.Ctrl. It returns True at the first mapping that applies,
        ''' regardless of ByPassTrailingActions.
        ''' </summary>
        Public Function IsKeyMapped(ByVal keyData As Keys, ByVal state As Long) As Boolean
            Me.VerifyMappingsAreLoaded()

            If Me.Count < 1 Then
                Return False
            End If

            Dim stateSpecialKey As SpecialKeys = CType(0, SpecialKeys)
            If (keyData And Keys.Control) = Keys.Control Then
                keyData = keyData And Not Keys.Control
                stateSpecialKey = stateSpecialKey Or SpecialKeys.Ctrl
            End If

            If (keyData And Keys.Shift) = Keys.Shift Then
                keyData = keyData And Not Keys.Shift
                stateSpecialKey = stateSpecialKey Or SpecialKeys.Shift
            End If

            If (keyData And Keys.Alt) = Keys.Alt Then
                keyData = keyData And Not Keys.Alt
                stateSpecialKey = stateSpecialKey Or SpecialKeys.Alt
            End If

            For Each currentMapping As KeyActionMappingBase In Me
                If currentMapping.DoesMappingApply(keyData, state, stateSpecialKey) Then
                    Return True
                End If
            Next

            Return False
        End Function

        Public Sub Remove(ByVal mapping As KeyActionMappingBase)
            MyBase.List.Remove(mapping)
        End Sub

        Public Sub Remove(ByVal index As Integer)
            Me.VerifyMappingsAreLoaded()

            MyBase.List.RemoveAt(index)
        End Sub

        Public Sub RemoveRange(ByVal index As Integer, ByVal count As Integer)
            Me.VerifyMappingsAreLoaded()

            MyBase.List.RemoveRange(index, count)
        End Sub

        Public Sub Reset()
            Me.Clear()
            ' Clear sets the flag to True, so the flag must be reset to False afterwards. The next
            ' member that calls VerifyMappingsAreLoaded then finds the list empty and reloads the
            ' defaults.
            Me.mappingsAlreadyLoaded = False
        End Sub

        ''' <summary>
        ''' The flag is set before LoadDefaultMappings runs because subclasses load through Add,
        ''' which calls back into this method while the list is still empty. If the flag were still
        ''' False, that call would start the load again without end. When the list already holds
        ''' items, nothing is loaded and the flag is left unchanged.
        ''' </summary>
        Protected Sub VerifyMappingsAreLoaded()
            If Me.mappingsAlreadyLoaded Then Exit Sub

            If MyBase.Count < 1 Then
                Me.mappingsAlreadyLoaded = True

                Me.LoadDefaultMappings()
            End If
        End Sub

#End Region ' Private Class Methods

#End Region ' IList Interface Implementation

#Region "Abstract Class Members"

        Protected MustOverride Function CreateActionStateMappingsCollection() As ActionStateMappingsCollection
        ''' <summary>
        ''' Expected to fill the list through Add, and it runs with mappingsAlreadyLoaded already
        ''' True. Because it is Public, a direct call appends another set of defaults to the
        ''' existing entries.
        ''' </summary>
        Public MustOverride Sub LoadDefaultMappings()

#End Region ' Abstract Class Members

#Region "ActionStateMappingsCollection Class"
        ''' <summary>
        ''' Read-only list of rules, filled once from the constructor array and searched in order by
        ''' IsActionAllowed.
        ''' </summary>
        Protected Class ActionStateMappingsCollection
            Inherits Infragistics.Shared.DisposableObjectCollectionBase

#Region "Private Class Variables"

            Private initialCapacityValue As Integer

#End Region ' Private Class Variables

#Region "Constructors"

            Public Sub New(ByVal actionStateMappings() As ActionStateMapping)
                Me.initialCapacityValue = actionStateMappings.Length
                MyBase.List.AddRange(actionStateMappings)
            End Sub

#End Region ' Constructors

#Region "Class Code"

#Region "Public Class Methods"

            ''' <summary>
            ''' Allows the action if any rule has an equal action code, has every StateRequired bit
            ''' present in currentState, and shares no bit with StateDisallowed. For example, with
            ''' StateRequired 3, state 7 passes because 7 And 3 is 3, while state 1 fails because 1
            ''' And 3 is 1. An action with no rule is never allowed. Enum.CompareTo throws when the
            ''' enum types differ, so callers must pass the same action enum type the rules use.
            ''' </summary>
            Public Function IsActionAllowed(ByVal actionCode As System.Enum, ByVal currentState As Long) As Boolean
                Dim actionStateMapping As ActionStateMapping
                For index As Integer = 0 To MyBase.Count - 1
                    actionStateMapping = DirectCast(MyBase.List(index), ActionStateMapping)

                    Dim isCorrectAction As Boolean = actionStateMapping.ActionCode.CompareTo(actionCode) = 0
                    Dim isCorrectState As Boolean = (currentState And actionStateMapping.StateRequired) = actionStateMapping.StateRequired
                    Dim isDisallowedState As Boolean = (currentState And actionStateMapping.StateDisallowed) <> 0

                    If isCorrectAction AndAlso isCorrectState AndAlso Not isDisallowedState Then
                        Return True
                    End If
                Next

                Return False
            End Function

#End Region ' Public Class Methods

#End Region ' Class Code

#Region "Base Class Overrides"

            Protected Overrides ReadOnly Property InitialCapacity() As Integer
                Get
                    Return Me.initialCapacityValue
                End Get
            End Property

            Public Overrides ReadOnly Property IsReadOnly() As Boolean
                Get
                    Return True
                End Get
            End Property

#End Region ' Base Class Overrides

        End Class

#End Region ' ActionStateMappingsCollection Class

#Region "ActionStateMapping Class"
        ''' <summary>
        ''' Immutable triple of action code, disallowed state bits and required state bits, all
        ''' fixed in the constructor.
        ''' </summary>
        Protected Class ActionStateMapping

#Region "Private Class Variables"

            ' The action code of the action associated with this mapping
            '
            Private actionCodeValue As System.Enum

            ' A combination of bit flags used to determine if any particular 
            ' state is forbidden to have access to this mapped action
            '
            Private stateDisallowedValue As Long

            ' A combination of bit flags used to determine if the current state
            ' matches the mapping
            '
            Private stateRequiredValue As Long

#End Region ' Private Class Variables

#Region "Constructor"

            Public Sub New(ByVal actionCode As System.Enum, ByVal stateDisallowed As Long, ByVal stateRequired As Long)
                Me.actionCodeValue = actionCode
                Me.stateDisallowedValue = stateDisallowed
                Me.stateRequiredValue = stateRequired
            End Sub

#End Region ' Constructor

#Region "Class Code"

#Region "Public Class Properties"

            Public ReadOnly Property ActionCode() As System.Enum
                Get
                    Return Me.actionCodeValue
                End Get
            End Property

            Public ReadOnly Property StateDisallowed() As Long
                Get
                    Return Me.stateDisallowedValue
                End Get
            End Property

            Public ReadOnly Property StateRequired() As Long
                Get
                    Return Me.stateRequiredValue
                End Get
            End Property

#End Region ' Public Class Properties

#End Region ' Class Code

        End Class

#End Region ' ActionStateMapping Class

    End Class

End Namespace
