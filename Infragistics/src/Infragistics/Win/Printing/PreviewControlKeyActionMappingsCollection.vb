' Supplies the print preview control's default key bindings and action-state rules to the
' KeyActionMappingsBase machinery, and types the list to PreviewControlKeyActionMapping. The base
' VerifyMappingsAreLoaded runs LoadDefaultMappings lazily. CreateActionStateMappingsCollection
' runs when the base first needs the rules and is then cached. The typed indexer, enumerator and
' CopyTo each trigger the default load before touching the list. The IsActionAllowed overload
' converts the control's action and state enums into the System.Enum and Long form the base
' expects.
Imports Infragistics.Win

Namespace Infragistics.Win.Printing

    ''' <summary>
    ''' A collection class that wraps and manages a set of <see cref="PreviewControlKeyActionMapping"/> instances.
    ''' </summary>
    ''' <seealso cref="PreviewControlKeyActionMapping"/>
    ''' <seealso cref="KeyActionMappingsBase"/>
    Public Class PreviewControlKeyActionMappingsCollection
        Inherits KeyActionMappingsBase

#Region "Class Code"

        Public Sub New()
            ' The default set below has 15 entries, more than this initial capacity of 10.
            MyBase.New(10)
        End Sub

        ''' <summary>
        ''' Entries are added in array order, which is the order GetActionMappings scans them.
        ''' PageUp, PageDown, Up and Down each appear twice: one entry passes SpecialKeys.All then
        ''' zero, and the other passes zero then ShiftCtrl. The modifier state given to
        ''' DoesMappingApply therefore selects between them, for example ScrollPageUp or ScrollToTop
        ''' for PageUp. Space is the only entry whose state argument combines two flags, Pages Or
        ''' MouseActionHand, and Add and Subtract pass SpecialKeys.Ctrl last.
        ''' </summary>
        Public Overrides Sub LoadDefaultMappings()
            Dim mappings As PreviewControlKeyActionMapping() = New PreviewControlKeyActionMapping() { _
                    New PreviewControlKeyActionMapping(Keys.PageUp, UltraPrintPreviewControlAction.ScrollPageUp, _
                                                CType(0, UltraPrintPreviewControlStates), UltraPrintPreviewControlStates.Pages, _
                                                SpecialKeys.All, CType(0, SpecialKeys)), _
                    New PreviewControlKeyActionMapping(Keys.PageUp, UltraPrintPreviewControlAction.ScrollToTop, _
                                                CType(0, UltraPrintPreviewControlStates), UltraPrintPreviewControlStates.Pages, _
                                                CType(0, SpecialKeys), SpecialKeys.ShiftCtrl), _
                    New PreviewControlKeyActionMapping(Keys.PageDown, UltraPrintPreviewControlAction.ScrollPageDown, _
                                                CType(0, UltraPrintPreviewControlStates), UltraPrintPreviewControlStates.Pages, _
                                                SpecialKeys.All, CType(0, SpecialKeys)), _
                    New PreviewControlKeyActionMapping(Keys.PageDown, UltraPrintPreviewControlAction.ScrollToBottom, _
                                                CType(0, UltraPrintPreviewControlStates), UltraPrintPreviewControlStates.Pages, _
                                                CType(0, SpecialKeys), SpecialKeys.ShiftCtrl), _
                    New PreviewControlKeyActionMapping(Keys.Home, UltraPrintPreviewControlAction.ScrollToTop, _
                                                CType(0, UltraPrintPreviewControlStates), UltraPrintPreviewControlStates.Pages, _
                                                CType(0, SpecialKeys), CType(0, SpecialKeys)), _
                    New PreviewControlKeyActionMapping(Keys.End, UltraPrintPreviewControlAction.ScrollToBottom, _
                                                CType(0, UltraPrintPreviewControlStates), UltraPrintPreviewControlStates.Pages, _
                                                CType(0, SpecialKeys), CType(0, SpecialKeys)), _
                    New PreviewControlKeyActionMapping(Keys.Up, UltraPrintPreviewControlAction.ScrollUp, _
                                                CType(0, UltraPrintPreviewControlStates), UltraPrintPreviewControlStates.Pages, _
                                                SpecialKeys.All, CType(0, SpecialKeys)), _
                    New PreviewControlKeyActionMapping(Keys.Up, UltraPrintPreviewControlAction.ScrollToTop, _
                                                CType(0, UltraPrintPreviewControlStates), UltraPrintPreviewControlStates.Pages, _
                                                CType(0, SpecialKeys), SpecialKeys.ShiftCtrl), _
                    New PreviewControlKeyActionMapping(Keys.Down, UltraPrintPreviewControlAction.ScrollDown, _
                                                CType(0, UltraPrintPreviewControlStates), UltraPrintPreviewControlStates.Pages, _
                                                SpecialKeys.All, CType(0, SpecialKeys)), _
                    New PreviewControlKeyActionMapping(Keys.Down, UltraPrintPreviewControlAction.ScrollToBottom, _
                                                CType(0, UltraPrintPreviewControlStates), UltraPrintPreviewControlStates.Pages, _
                                                CType(0, SpecialKeys), SpecialKeys.ShiftCtrl), _
                    New PreviewControlKeyActionMapping(Keys.Add, UltraPrintPreviewControlAction.ZoomIn, _
                                                CType(0, UltraPrintPreviewControlStates), UltraPrintPreviewControlStates.Pages, _
                                                CType(0, SpecialKeys), SpecialKeys.Ctrl), _
                    New PreviewControlKeyActionMapping(Keys.Subtract, UltraPrintPreviewControlAction.ZoomOut, _
                                                CType(0, UltraPrintPreviewControlStates), UltraPrintPreviewControlStates.Pages, _
                                                CType(0, SpecialKeys), SpecialKeys.Ctrl), _
                    New PreviewControlKeyActionMapping(Keys.Space, UltraPrintPreviewControlAction.ScrollPageDown, _
                                                CType(0, UltraPrintPreviewControlStates), UltraPrintPreviewControlStates.Pages Or UltraPrintPreviewControlStates.MouseActionHand, _
                                                 SpecialKeys.All, CType(0, SpecialKeys)), _
                    New PreviewControlKeyActionMapping(Keys.Left, UltraPrintPreviewControlAction.ScrollToPreviousPage, _
                                                CType(0, UltraPrintPreviewControlStates), UltraPrintPreviewControlStates.Pages, _
                                                SpecialKeys.All, CType(0, SpecialKeys)), _
                    New PreviewControlKeyActionMapping(Keys.Right, UltraPrintPreviewControlAction.ScrollToNextPage, _
                                                CType(0, UltraPrintPreviewControlStates), UltraPrintPreviewControlStates.Pages, _
                                                SpecialKeys.All, CType(0, SpecialKeys)) _
               }

            ' When this runs from VerifyMappingsAreLoaded the flag is already True, so each Add
            ' goes straight to the list without starting another load.
            For Each mapping As PreviewControlKeyActionMapping In mappings
                Me.Add(mapping)
            Next
        End Sub

        Default Public Shadows Property Item(ByVal index As Integer) As PreviewControlKeyActionMapping
            Get
                ' Loading first means index 0 on a fresh collection is the first default mapping.
                ' DirectCast throws InvalidCastException if the stored item is some other type.
                Me.VerifyMappingsAreLoaded()
                Return DirectCast(MyBase.GetItem(index), PreviewControlKeyActionMapping)
            End Get
            Set(ByVal Value As PreviewControlKeyActionMapping)
                Me.VerifyMappingsAreLoaded()
                MyBase.List(index) = Value
            End Set
        End Property

        Public Shadows Function GetEnumerator() As PreviewControlKeyActionMappingEnumerator
            ' Loads the defaults before creating the enumerator, so a For Each over a fresh
            ' collection yields them as PreviewControlKeyActionMapping values.
            Me.VerifyMappingsAreLoaded()
            Return New PreviewControlKeyActionMappingEnumerator(Me)
        End Function

        Public Overloads Function IsActionAllowed(ByVal actionCode As UltraPrintPreviewControlAction, ByVal currentState As UltraPrintPreviewControlStates) As Boolean
            ' The state enum goes through CInt and then widens to Long, and the action enum is
            ' passed as System.Enum for the base lookup.
            Return MyBase.IsActionAllowed(actionCode, CInt(currentState))
        End Function

        Public Overloads Sub CopyTo(ByVal array As PreviewControlKeyActionMapping(), ByVal index As Integer)
            ' Without this load, copying a fresh collection would copy no mappings.
            Me.VerifyMappingsAreLoaded()

            MyBase.CopyTo(array, index)
        End Sub

        ''' <summary>
        ''' Every rule disallows nothing and requires bit 1, and some rules also require one more
        ''' bit. For example, 129 is 128 plus 1, 513 is 512 plus 1, and 1025 is 1024 plus 1.
        ''' ScrollToFirstPage and ScrollToPreviousPage share 513, so state 1 refuses them because 1
        ''' And 513 is 1, while state 513 allows them. Actions not listed here are never allowed.
        ''' </summary>
        Protected Overrides Function CreateActionStateMappingsCollection() As KeyActionMappingsBase.ActionStateMappingsCollection
            Dim actionStateMappings As KeyActionMappingsBase.ActionStateMapping() = New KeyActionMappingsBase.ActionStateMapping() { _
                New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewControlAction.ScrollPageUp, 0L, 1L), _
                New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewControlAction.ScrollPageDown, 0L, 1L), _
                New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewControlAction.ScrollToTop, 0L, 1L), _
                New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewControlAction.ScrollToBottom, 0L, 1L), _
                New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewControlAction.ScrollUp, 0L, 1L), _
                New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewControlAction.ScrollDown, 0L, 1L), _
                New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewControlAction.ScrollPageLeft, 0L, 1L), _
                New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewControlAction.ScrollPageRight, 0L, 1L), _
                New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewControlAction.ScrollToLeft, 0L, 1L), _
                New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewControlAction.ScrollToRight, 0L, 1L), _
                New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewControlAction.ScrollLeft, 0L, 1L), _
                New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewControlAction.ScrollRight, 0L, 1L), _
                New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewControlAction.ZoomIn, 0L, 1L), _
                New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewControlAction.ZoomOut, 0L, 1L), _
                New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewControlAction.PreviousView, 0L, 129L), _
                New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewControlAction.NextView, 0L, 257L), _
                New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewControlAction.ClearViewHistory, 0L, 1L), _
                New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewControlAction.ScrollToFirstPage, 0L, 513L), _
                New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewControlAction.ScrollToLastPage, 0L, 1025L), _
                New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewControlAction.ScrollToPreviousPage, 0L, 513L), _
                New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewControlAction.ScrollToNextPage, 0L, 1025L) _
           }

            Return New KeyActionMappingsBase.ActionStateMappingsCollection(actionStateMappings)
        End Function

#Region "PreviewControlKeyActionMappingEnumerator Class"

        ''' <summary>
        ''' Typed wrapper over the base enumerator. It loads nothing itself, because the
        ''' collection's GetEnumerator has already loaded the defaults.
        ''' </summary>
        Public Class PreviewControlKeyActionMappingEnumerator
            Inherits Infragistics.Shared.DisposableObjectEnumeratorBase

            Public Sub New(ByVal mappings As PreviewControlKeyActionMappingsCollection)
                MyBase.New(mappings)

            End Sub

#Region "Base Class Overrides"

            Public Shadows ReadOnly Property Current() As PreviewControlKeyActionMapping
                Get
                    ' The cast fails if an item of another type was stored in the list.
                    Return CType(MyBase.Current, PreviewControlKeyActionMapping)
                End Get
            End Property

#End Region ' Base Class Overrides

        End Class

#End Region ' PreviewControlKeyActionMappingEnumerator Class

#End Region ' Class Code

    End Class

End Namespace
