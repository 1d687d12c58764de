' Supplies the preview thumbnail's default key bindings and action-state rules to
' KeyActionMappingsBase, and types the list to PreviewThumbnailKeyActionMapping. Defaults are
' added lazily through the base VerifyMappingsAreLoaded. The rules are built when the base first
' checks an action. The typed indexer, enumerator and CopyTo load the defaults before using the
' list. The IsActionAllowed overload turns the thumbnail's action and state enums into the base's
' System.Enum and Long form.
Imports Infragistics.Win

Namespace Infragistics.Win.Printing

    ''' <summary>
    ''' A collection class that wraps and manages a set of <see cref="PreviewThumbnailKeyActionMapping"/> instances.
    ''' </summary>
    ''' <seealso cref="PreviewThumbnailKeyActionMapping"/>
    ''' <seealso cref="KeyActionMappingsBase"/>
    Public Class PreviewThumbnailKeyActionMappingsCollection
        Inherits KeyActionMappingsBase

#Region "Class Code"

        Public Sub New()
            ' The default set below has 12 entries, more than this initial capacity of 10.
            MyBase.New(10)
        End Sub

        ''' <summary>
        ''' Follows the preview control's scheme but has no zoom or Space keys. PageUp, PageDown, Up
        ''' and Down each appear twice: one entry passes SpecialKeys.All then zero, and the other
        ''' passes zero then ShiftCtrl, so modifiers choose between a step scroll and a jump to the
        ''' top or bottom. Home and End pass zero for both SpecialKeys arguments. Left and Right map
        ''' to the previous and next page. Matches come back in this array order.
        ''' </summary>
        Public Overrides Sub LoadDefaultMappings()
            Dim mappings As PreviewThumbnailKeyActionMapping() = New PreviewThumbnailKeyActionMapping() { _
                    New PreviewThumbnailKeyActionMapping(Keys.PageUp, UltraPrintPreviewThumbnailAction.ScrollPageUp, _
                                                CType(0, UltraPrintPreviewThumbnailStates), UltraPrintPreviewThumbnailStates.Pages, _
                                                SpecialKeys.All, CType(0, SpecialKeys)), _
                    New PreviewThumbnailKeyActionMapping(Keys.PageUp, UltraPrintPreviewThumbnailAction.ScrollToTop, _
                                                CType(0, UltraPrintPreviewThumbnailStates), UltraPrintPreviewThumbnailStates.Pages, _
                                                CType(0, SpecialKeys), SpecialKeys.ShiftCtrl), _
                    New PreviewThumbnailKeyActionMapping(Keys.PageDown, UltraPrintPreviewThumbnailAction.ScrollPageDown, _
                                                CType(0, UltraPrintPreviewThumbnailStates), UltraPrintPreviewThumbnailStates.Pages, _
                                                SpecialKeys.All, CType(0, SpecialKeys)), _
                    New PreviewThumbnailKeyActionMapping(Keys.PageDown, UltraPrintPreviewThumbnailAction.ScrollToBottom, _
                                                CType(0, UltraPrintPreviewThumbnailStates), UltraPrintPreviewThumbnailStates.Pages, _
                                                CType(0, SpecialKeys), SpecialKeys.ShiftCtrl), _
                    New PreviewThumbnailKeyActionMapping(Keys.Home, UltraPrintPreviewThumbnailAction.ScrollToTop, _
                                                CType(0, UltraPrintPreviewThumbnailStates), UltraPrintPreviewThumbnailStates.Pages, _
                                                CType(0, SpecialKeys), CType(0, SpecialKeys)), _
                    New PreviewThumbnailKeyActionMapping(Keys.End, UltraPrintPreviewThumbnailAction.ScrollToBottom, _
                                                CType(0, UltraPrintPreviewThumbnailStates), UltraPrintPreviewThumbnailStates.Pages, _
                                                CType(0, SpecialKeys), CType(0, SpecialKeys)), _
                    New PreviewThumbnailKeyActionMapping(Keys.Up, UltraPrintPreviewThumbnailAction.ScrollUp, _
                                                CType(0, UltraPrintPreviewThumbnailStates), UltraPrintPreviewThumbnailStates.Pages, _
                                                SpecialKeys.All, CType(0, SpecialKeys)), _
                    New PreviewThumbnailKeyActionMapping(Keys.Up, UltraPrintPreviewThumbnailAction.ScrollToTop, _
                                                CType(0, UltraPrintPreviewThumbnailStates), UltraPrintPreviewThumbnailStates.Pages, _
                                                CType(0, SpecialKeys), SpecialKeys.ShiftCtrl), _
                    New PreviewThumbnailKeyActionMapping(Keys.Down, UltraPrintPreviewThumbnailAction.ScrollDown, _
                                                CType(0, UltraPrintPreviewThumbnailStates), UltraPrintPreviewThumbnailStates.Pages, _
                                                SpecialKeys.All, CType(0, SpecialKeys)), _
                    New PreviewThumbnailKeyActionMapping(Keys.Down, UltraPrintPreviewThumbnailAction.ScrollToBottom, _
                                                CType(0, UltraPrintPreviewThumbnailStates), UltraPrintPreviewThumbnailStates.Pages, _
                                                CType(0, SpecialKeys), SpecialKeys.ShiftCtrl), _
                    New PreviewThumbnailKeyActionMapping(Keys.Left, UltraPrintPreviewThumbnailAction.ScrollToPreviousPage, _
                                                CType(0, UltraPrintPreviewThumbnailStates), UltraPrintPreviewThumbnailStates.Pages, _
                                                SpecialKeys.All, CType(0, SpecialKeys)), _
                    New PreviewThumbnailKeyActionMapping(Keys.Right, UltraPrintPreviewThumbnailAction.ScrollToNextPage, _
                                                CType(0, UltraPrintPreviewThumbnailStates), UltraPrintPreviewThumbnailStates.Pages, _
                                                SpecialKeys.All, CType(0, SpecialKeys)) _
               }

            ' During the lazy load the flag is already True, so these calls to Add do not start a
            ' second load.
            For Each mapping As PreviewThumbnailKeyActionMapping In mappings
                Me.Add(mapping)
            Next
        End Sub

        Default Public Shadows Property Item(ByVal index As Integer) As PreviewThumbnailKeyActionMapping
            Get
                ' Loading first makes index positions refer to the defaults on a fresh collection.
                ' DirectCast throws InvalidCastException for an item of another type.
                Me.VerifyMappingsAreLoaded()
                Return DirectCast(MyBase.GetItem(index), PreviewThumbnailKeyActionMapping)
            End Get
            Set(ByVal Value As PreviewThumbnailKeyActionMapping)
                Me.VerifyMappingsAreLoaded()
                MyBase.List(index) = Value
            End Set
        End Property

        Public Shadows Function GetEnumerator() As PreviewThumbnailKeyActionMappingEnumerator
            ' A For Each over a fresh collection sees the defaults because they are loaded here,
            ' before the enumerator is built.
            Me.VerifyMappingsAreLoaded()
            Return New PreviewThumbnailKeyActionMappingEnumerator(Me)
        End Function

        Public Overloads Function IsActionAllowed(ByVal actionCode As UltraPrintPreviewThumbnailAction, ByVal currentState As UltraPrintPreviewThumbnailStates) As Boolean
            ' CInt converts the state enum, which then widens to the Long the base expects.
            Return MyBase.IsActionAllowed(actionCode, CInt(currentState))
        End Function

        Public Overloads Sub CopyTo(ByVal array As PreviewThumbnailKeyActionMapping(), ByVal index As Integer)
            ' Without this load, copying a fresh collection would copy no mappings.
            Me.VerifyMappingsAreLoaded()

            MyBase.CopyTo(array, index)
        End Sub

        ''' <summary>
        ''' Every rule disallows nothing and requires bit 1. ScrollToFirstPage and
        ''' ScrollToPreviousPage require 3, which is 2 plus 1, and ScrollToLastPage and
        ''' ScrollToNextPage require 5, which is 4 plus 1. State 3 allows ScrollToPreviousPage
        ''' because 3 And 3 is 3, but refuses ScrollToNextPage because 3 And 5 is 1. State 7 allows
        ''' both.
        ''' </summary>
        Protected Overrides Function CreateActionStateMappingsCollection() As KeyActionMappingsBase.ActionStateMappingsCollection
            Dim actionStateMappings As KeyActionMappingsBase.ActionStateMapping() = New KeyActionMappingsBase.ActionStateMapping() { _
                        New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewThumbnailAction.ScrollPageUp, 0L, 1L), _
                        New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewThumbnailAction.ScrollPageDown, 0L, 1L), _
                        New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewThumbnailAction.ScrollToTop, 0L, 1L), _
                        New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewThumbnailAction.ScrollToBottom, 0L, 1L), _
                        New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewThumbnailAction.ScrollUp, 0L, 1L), _
                        New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewThumbnailAction.ScrollDown, 0L, 1L), _
                        New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewThumbnailAction.ScrollPageLeft, 0L, 1L), _
                        New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewThumbnailAction.ScrollPageRight, 0L, 1L), _
                        New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewThumbnailAction.ScrollToLeft, 0L, 1L), _
                        New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewThumbnailAction.ScrollToRight, 0L, 1L), _
                        New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewThumbnailAction.ScrollLeft, 0L, 1L), _
                        New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewThumbnailAction.ScrollRight, 0L, 1L), _
                        New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewThumbnailAction.ScrollToFirstPage, 0L, 3L), _
                        New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewThumbnailAction.ScrollToLastPage, 0L, 5L), _
                        New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewThumbnailAction.ScrollToPreviousPage, 0L, 3L), _
                        New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewThumbnailAction.ScrollToNextPage, 0L, 5L), _
                        New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewThumbnailAction.ZoomIn, 0L, 1L), _
                        New KeyActionMappingsBase.ActionStateMapping(UltraPrintPreviewThumbnailAction.ZoomOut, 0L, 1L) _
                   }

            Return New KeyActionMappingsBase.ActionStateMappingsCollection(actionStateMappings)
        End Function

#Region "PreviewThumbnailKeyActionMappingEnumerator Class"

        ''' <summary>
        ''' Typed enumerator over the collection. Loading is left to the collection's GetEnumerator,
        ''' which runs before this constructor.
        ''' </summary>
        Public Class PreviewThumbnailKeyActionMappingEnumerator
            Inherits Infragistics.Shared.DisposableObjectEnumeratorBase

            Public Sub New(ByVal mappings As PreviewThumbnailKeyActionMappingsCollection)
                MyBase.New(mappings)

            End Sub

#Region "Base Class Overrides"

            Public Shadows ReadOnly Property Current() As PreviewThumbnailKeyActionMapping
                Get
                    ' Casts the base enumerator's current item to the thumbnail mapping type.
                    Return CType(MyBase.Current, PreviewThumbnailKeyActionMapping)
                End Get
            End Property

#End Region ' Base Class Overrides

        End Class

#End Region ' PreviewThumbnailKeyActionMappingEnumerator Class

#End Region ' Class Code

    End Class

End Namespace
