' Defines the header object for a grid band and the UI element that lays out a band's header area.
' BandHeader answers size, visibility, activation and keyboard-navigation queries for one band,
' mostly by delegating to its UltraGridBand. Its nested accessible object finds the header's
' on-screen element among the parent element's children. BandHeadersUIElement rebuilds its
' children on each PositionChildElements pass, reusing elements from the previous child
' collection. It places an optional special row separator at the bottom and the band header on
' top, then either a row-layout container or the group and column headers taken from the column
' scroll region's visible headers, and finally a separate row selector header. Header rectangles
' are shifted for left alignment, merged borders, row selector extent and fixed headers, whose
' accumulated right edge clips scrolling headers that pass behind them.
#Region "Uses"
Option Strict On

Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Shared
Imports Infragistics.Win
#End Region ' Uses

Namespace Infragistics.Win.UltraWinGrid

#Region "BandHeader Class"

    ''' <summary>
    ''' Object that represents the header of an <see cref="UltraGridBand"/>.
    ''' </summary>
    ''' <seealso cref="HeaderBase"/>
    ''' <seealso cref="UltraGridBand.Header"/>
    <Serializable()> _
    Public NotInheritable Class BandHeader

        Inherits HeaderBase
        Implements System.Runtime.Serialization.ISerializable

        ''' <summary>
        ''' Stores the owning band only; unlike InitBand, it does not create the appearance holder.
        ''' </summary>
        Friend Sub New(ByVal band As UltraGridBand)
            Me.bandValue = band
        End Sub

        ''' <summary>
        ''' Deserialization constructor. visiblePos is reset to -1 before the saved values are
        ''' restored. This constructor never assigns bandValue; InitBand supplies the band
        ''' afterwards, and Band returns Nothing until then.
        ''' </summary>
        Private Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
                                        ByVal context As System.Runtime.Serialization.StreamingContext)
            Me.visiblePos = -1
            Me.DeserializeHelper(info, context)
        End Sub ' New


        ''' <summary>
        ''' Attaches the owning band after construction. It also makes sure an appearance holder
        ''' exists so that ResolveAppearance in GetBandHeaderHeight has something to resolve
        ''' against.
        ''' </summary>
        Friend Sub InitBand(ByVal band As UltraGridBand)
            Me.bandValue = band
            ' Make sure the appearance holder exists, so the font height can be calculated.
            Me.InitAppearanceHolder()
        End Sub

        ''' <summary>
        ''' The band this header belongs to. Every size, visibility and navigation member reads
        ''' through it, so it must be set before any of them is used.
        ''' </summary>
        Private bandValue As UltraGridBand = Nothing

        ''' <summary>
        ''' Explicit ISerializable implementation that forwards to GetObjectData, so the serializer
        ''' writes the same data as that method.
        ''' </summary>
        Private Sub Runtime_Serialization_ISerializable_GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
            Me.GetObjectData(info, context)
        End Sub

        ''' <summary>
        ''' The band's Key serves as the default caption text.
        ''' </summary>
        Friend Overrides ReadOnly Property DefaultHeaderCaption() As String
            Get
                Return Me.Band.Key
            End Get
        End Property

        ''' <summary>
        ''' The header spans the band's extent measured from the row selector origin, so it includes
        ''' the row selectors.
        ''' </summary>
        Friend Overrides ReadOnly Property Extent() As Integer
            Get
                Return Me.Band.GetExtent(BandOrigin.RowSelector)
            End Get
        End Property


        ''' <summary>
        ''' When the column scroll region passed in has an exclusive region, the width comes from
        ''' that region's view of the band, minus the pre-row area. For example, a region band
        ''' extent of 300 with a 20-pixel pre-row area gives 280. A Nothing region, or one without
        ''' an exclusive region, falls back to Extent.
        ''' </summary>
        Friend Function GetExtent(ByVal csr As ColScrollRegion) As Integer
            If Not csr Is Nothing AndAlso Not csr.ExclusiveColScrollRegion Is Nothing Then
                ' Subtract the extent of the pre-row area (i.e. expando button area) from the 
                ' band extent, because it will be subtracted in the BandOrigin.RowSelector
                ' calculation.
                Return csr.GetBandExtent(Me.Band) - Me.Band.PreRowAreaExtent
            End If

            Return Me.Extent
        End Function ' GetExtent

        ''' <summary>
        ''' When this header is the first item, the requested width is reduced by the row selector
        ''' extent before it is applied. For example, a requested 200 with 15-pixel row selectors
        ''' sets the column to 185.
        ''' </summary>
        Friend Overrides Sub InternalSetWidth(ByVal newWidth As Integer, ByVal autofit As Boolean)
            If Me.FirstItem Then
                ' The band extent includes the row selectors, so the first item
                ' is narrowed by their extent.
                newWidth -= Me.RowSelectorExtent
            End If
            Me.Column.SetWidth(newWidth, True, True, True, True, True)
        End Sub

        ''' <summary>
        ''' Hidden from the property browser; returns the band stored by the constructor or by
        ''' InitBand.
        ''' </summary>
        <Browsable(False)> _
        Public Overrides ReadOnly Property Band() As UltraGridBand
            Get
                Return Me.bandValue
            End Get
        End Property

        ''' <summary>
        ''' The actual width is whatever the band reports; the dragging flag is passed through
        ''' unchanged.
        ''' </summary>
        Friend Overrides Function GetActualWidth(ByVal ignoreDraggingWidth As Boolean) As Integer
            Return Me.Band.GetActualWidth(ignoreDraggingWidth)
        End Function

        ''' <summary>
        ''' Returns the height of the band's header.
        ''' </summary>
        Public Overrides ReadOnly Property Height() As Integer
            Get
                ' Passes True so that the public Height reports the measured height even when the
                ' band header is not visible.
                Return Me.GetBandHeaderHeight(True)
            End Get
        End Property

        ''' <summary>
        ''' This overload does respect visibility and returns 0 when the band header is hidden.
        ''' PositionChildElements and GetRowLayoutAreaRect use it to offset the group, column and
        ''' row-layout areas below the header.
        ''' </summary>
        Friend Function GetBandHeaderHeight() As Integer
            Return Me.GetBandHeaderHeight(False)
        End Function
        ''' <summary>
        ''' Height is the larger of the resolved font height and the resolved image height, plus the
        ''' top and bottom border, plus 4 pixels of padding. For example, a 13-pixel font, a
        ''' 16-pixel image and a 1-pixel border give 16 + 2 + 4 = 22.
        ''' </summary>
        Friend Function GetBandHeaderHeight(ByVal ignoreHidden As Boolean) As Integer
            If Not ignoreHidden AndAlso _
                Not Me.Band.HeaderVisible Then
                Return 0
            End If

            ' Band header is based on the band's font; different bands could therefore
            ' have different band header heights
            Dim headerHeight As Integer = 0
            Dim fontHeight As Integer = 0

            ' Only the font and image properties are resolved, because they are the only
            ' appearance values that affect the height.
            Dim appData As New AppearanceData()
            Dim flags As AppearancePropFlags = AppearancePropFlags.FontName Or _
                AppearancePropFlags.Image Or AppearancePropFlags.FontBold Or _
                AppearancePropFlags.FontItalic Or AppearancePropFlags.FontUnderline Or _
                AppearancePropFlags.FontStrikeout Or AppearancePropFlags.FontSize

            Me.ResolveAppearance(appData, flags)

            ' The layout converts the resolved font settings into a pixel height, so two bands
            ' with different header fonts get different header heights.
            fontHeight = Me.Band.Layout.CalculateFontHeight( _
                appData)

            Dim picSize As Size = Size.Empty

            ' The image is looked up through the grid's ImageList. If there is no image, or it
            ' cannot be resolved, picSize stays empty and only the font height counts.
            If Not appData.Image Is Nothing Then
                Dim img As System.Drawing.Image = appData.GetImage(Me.Band.Layout.Grid.ImageList)
                If Not img Is Nothing Then
                    picSize = img.Size
                End If
            End If

            ' Adds 2 * HeaderBorderThickness for the borders above and below, then a fixed 4
            ' pixels of padding.
            headerHeight = System.Math.Max(fontHeight, picSize.Height)
            headerHeight += 2 * Me.Band.HeaderBorderThickness
            headerHeight += 4

            Return headerHeight
        End Function

        ''' <summary>
        ''' Returns or sets the position of the band's <i>BandHeader</i> object within the VisibleHeaders collection.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overrides Property VisiblePosition() As Integer
            Get
                ' The value can be read, but the setter always throws: a band header's position is
                ' not user-settable.
                Return MyBase.VisiblePosition
            End Get
            Set(ByVal Value As Integer)
                Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_21"))
            End Set
        End Property

        ''' <summary>
        ''' Always False, so the designer never persists a visible position for band headers.
        ''' </summary>
        Protected Overrides Function ShouldSerializeVisiblePosition() As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Selecting this header reports a band-level selection change.
        ''' </summary>
        Friend Overrides ReadOnly Property SelectChangeType() As SelectChange
            Get
                Return SelectChange.Band
            End Get
        End Property

        ''' <summary>
        ''' A band header counts as hidden exactly when the band's HeaderVisible is False.
        ''' </summary>
        Friend Overrides ReadOnly Property Hidden() As Boolean
            Get
                Return Not Me.Band.HeaderVisible
            End Get
        End Property

        ''' <summary>
        ''' A band header never pivots on a row scroll region.
        ''' </summary>
        Friend Overrides ReadOnly Property PivotOnRowScrollRegion() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' A band header never pivots on a column scroll region.
        ''' </summary>
        Friend Overrides ReadOnly Property PivotOnColScrollRegion() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Finds the column that keyboard navigation should move to from the given column. Vertical
        ''' moves are handed to the column's group header, or to the column's own header when it has
        ''' no group. Horizontal moves walk the band's ordered headers, looking only at visible
        ''' headers in the same exclusive column scroll region. Returns Nothing when the band has no
        ''' ordered headers or no suitable column exists.
        ''' </summary>
        Friend Overrides Function GetRelatedVisibleCol(ByVal column As UltraGridColumn, ByVal navType As NavigateType, ByVal includeNonActivateable As Boolean) As UltraGridColumn
            Dim headers As HeadersCollection = Me.Band.OrderedHeaders

            If headers Is Nothing Then
                Return Nothing
            End If

            Dim group As UltraGridGroup = column.Group
            Dim ret As UltraGridColumn = Nothing
            ' The region is compared by reference below, so a column with no exclusive region
            ' matches only headers that also have none.
            Dim csr As ColScrollRegion = column.Header.ExclusiveColScrollRegion

            Dim pastOurGroup As Boolean = False

            ' Above, Below, Topmost and Bottommost are handled within the column's group or column
            ' header, never across headers.
            If NavigateType.Above = navType OrElse _
                NavigateType.Below = navType OrElse _
                NavigateType.Topmost = navType OrElse _
                NavigateType.Bottommost = navType Then
                If Not group Is Nothing Then
                    Return group.Header.GetRelatedVisibleCol(column, navType, includeNonActivateable)
                Else
                    Return column.Header.GetRelatedVisibleCol(column, navType, includeNonActivateable)
                End If
            Else

                ' For Prev and Last, ret is refreshed with the last visible column of each
                ' qualifying header, so it always holds the latest candidate seen. For example,
                ' with headers A, B and C and the current column first in B, Prev finds no
                ' previous column inside B and returns the last visible column of A.
                For Each header As HeaderBase In headers
                    ' Only look at headers in the same ColScrollRegion.
                    If Not header.Hidden AndAlso header.ExclusiveColScrollRegion Is csr Then
                        ' First returns the first visible column of the earliest header that has
                        ' one; headers outside the region yield Nothing and are passed over.
                        If navType = NavigateType.First Then
                            ' GetFirstVisibleCol returns Nothing for any header that 
                            ' does not intersect the ColScrollRegion. Loop
                            ' back around instead of exiting the loop if the ret is 
                            ' Nothing. 
                            ret = header.GetFirstVisibleCol(includeNonActivateable)
                            If ret Is Nothing Then
                                Continue For
                            End If

                            Exit For
                        End If

                        ' we've found our band already, so look at the next item
                        '
                        If navType = NavigateType.Next Then
                            ' pastOurGroup is only set after the current column's header has been
                            ' visited. So the check only fires for headers that follow it, and
                            ' Next returns the first visible column of the next header that has
                            ' one.
                            If pastOurGroup Then
                                ret = header.GetFirstVisibleCol(includeNonActivateable)
                                If Not ret Is Nothing Then
                                    Exit For
                                End If
                            End If
                        End If

                        ' AndAlso binds tighter than OrElse, so the match is either the column's
                        ' group header or, when there is no group match, the column's own header.
                        If Not group Is Nothing AndAlso group.Header Is header OrElse _
                          column.Header Is header Then

                            ' we've found it!!
                            pastOurGroup = True

                            If navType = NavigateType.Next Then

                                ' If there is no next column inside this header, the loop
                                ' continues, and the pastOurGroup check above then picks the first
                                ' column of a later header.
                                ret = header.GetNextVisibleCol(column, includeNonActivateable)
                                If ret Is Nothing Then
                                    Continue For
                                End If

                                Exit For
                            ElseIf navType = NavigateType.Prev Then

                                ' If no previous column exists inside this header, the loop exits
                                ' and ret keeps the last visible column collected from an earlier
                                ' header, or Nothing if there was none.
                                Dim prevCol As UltraGridColumn = header.GetPrevVisibleCol(column, includeNonActivateable)
                                If prevCol Is Nothing Then
                                    Exit For
                                End If

                                ret = prevCol
                                Exit For
                            End If
                        End If

                        ' For Last, this block runs for every qualifying header including the
                        ' current one, so the final value is the last visible column of the last
                        ' header that has one.
                        If navType = NavigateType.Last OrElse _
                          navType = NavigateType.Prev Then

                            ' try to get the last, and keep trying because we want
                            ' the last column in the last band that has a visible
                            ' column
                            '
                            Dim tempRet As UltraGridColumn = header.GetLastVisibleCol(includeNonActivateable)

                            If Not tempRet Is Nothing Then
                                ret = tempRet
                            End If
                        End If
                    End If
                Next

            End If

            Return ret
        End Function

        ''' <summary>
        ''' Makes a shallow memberwise copy, so the copy shares the same band and any other
        ''' referenced objects with the original.
        ''' </summary>
        Friend Function Clone() As BandHeader
            Dim copy As BandHeader = DirectCast(Me.MemberwiseClone(), BandHeader)

            If copy Is Nothing Then
                Return Nothing
            End If

            Return copy
        End Function

        ''' <summary>
        ''' The header can only be activated, never edited. It is disabled when the band has no
        ''' header object or that header is not enabled.
        ''' </summary>
        Friend Overrides ReadOnly Property ActivationResolved() As Activation
            Get
                ' If the band's header doesn't exist, then activation 
                ' is disabled. 
                '
                If Me.Band.Header Is Nothing OrElse Not Me.Band.Header.Enabled Then
                    Return Activation.Disabled
                Else
                    Return Activation.ActivateOnly
                End If
            End Get
        End Property

        ''' <summary>
        ''' Band headers supply no default selection strategy.
        ''' </summary>
        Friend Overrides ReadOnly Property SelectionStrategyDefault() As ISelectionStrategy
            Get
                Return Nothing
            End Get
        End Property

        Friend Overrides Function IsValidDropArea(ByVal dropLocationInfo As DropLocationInfo, ByVal point As Point) As Boolean
            ' Band headers don't receive drops of any sort.
            '
            Return False
        End Function

        Friend Overrides Sub CalcSelectionRange(ByVal newSelection As Selected, ByVal clearExistingSelection As Boolean, ByVal [select] As Boolean, ByVal initialSelection As Selected)

        End Sub

        ''' <summary>
        ''' Returns the size of the band header object.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overrides ReadOnly Property SizeResolved() As Size
            Get
                ' Width is the band extent from the row selector origin. Height is Height, which
                ' ignores header visibility. With no band the size is empty.
                Dim band As UltraGridBand = Me.Band
                If band Is Nothing Then
                    Return Size.Empty
                End If
                Return New Size(band.GetExtent(BandOrigin.RowSelector), Me.Height)
            End Get
        End Property

#Region "BandHeaderAccessibleObject Class"

        ''' <summary>
        ''' An <b>AccessibleObject</b> used for allowing UltraGridBand objects to be exposed to accessibility apps.
        ''' </summary>
        Public Class BandHeaderAccessibleObject
            Inherits HeaderBase.HeaderAccessibleObjectBase


            ''' <summary>
            ''' Creates a new instance of a <b>BandHeaderAccessibleObject</b>.
            ''' </summary>
            ''' <param name="bandHeader">The <b>BandHeader</b> that this <b>AccessibleObject</b> is providing accessibilty for.</param>
            ''' <param name="parent">The <b>HeaderAccessibleObject</b> that is containing this object.</param>
            Public Sub New(ByVal bandHeader As BandHeader, ByVal parent As HeadersCollection.HeadersAccessibleObject)
                ' All state lives in the base class; this constructor only passes the header and
                ' its parent headers accessible object along.
                MyBase.New(bandHeader, parent)
            End Sub


            ''' <summary>
            ''' Overridden. Returns the bounding rectangle of the object.
            ''' </summary>
            Public Overrides ReadOnly Property Bounds() As Rectangle
                Get
                    ' Bounds starts from the parent's UI element. It looks for the first direct
                    ' child that is not itself a BandHeadersUIElement and whose own context,
                    ' without checking parents, is this header. That child's clip rectangle is
                    ' converted to screen coordinates. If there is no parent element, no matching
                    ' child or no hosting control, Rectangle.Empty is returned.
                    Dim element As UIElement = Me.ParentInternal.UIElement
                    If element Is Nothing Then
                        Return Rectangle.Empty
                    End If

                    Dim foundChild As Boolean = False

                    ' Look for a child element that isn't a BandHeadersUIElement
                    ' and references this header. If that is found, return the Rect of that child
                    For Each child As UIElement In element.ChildElements
                        If child IsNot Nothing Then
                            If child.GetType() IsNot GetType(BandHeadersUIElement) Then

                                If child.HasContext(Me.Header, False) Then
                                    element = child
                                    foundChild = True

                                    Exit For
                                End If
                            End If
                        End If
                    Next

                    If foundChild = False OrElse element Is Nothing Then
                        Return Rectangle.Empty
                    End If

                    Dim ctrl As Control = element.Control
                    If ctrl Is Nothing Then
                        Return Rectangle.Empty
                    End If

                    ' ClipRect is used rather than Rect, so a header partly hidden behind fixed
                    ' headers reports only its visible part.
                    Return ctrl.RectangleToScreen(element.ClipRect)
                End Get
            End Property


            ''' <summary>
            ''' Overridden. Navigates to another object.
            ''' </summary>
            Public Overrides Function Navigate(ByVal navdir As System.Windows.Forms.AccessibleNavigation) As System.Windows.Forms.AccessibleObject
                ' A band header has no accessible children, so FirstChild and LastChild give
                ' Nothing.
                Select Case navdir

                    Case AccessibleNavigation.FirstChild
                        Return Nothing

                    Case AccessibleNavigation.LastChild
                        Return Nothing

                End Select

                ' Down and Next move to the band's first visible column header. In row layout mode
                ' that comes from the layout-ordered column headers, otherwise from the ordered
                ' headers. Every other direction returns Nothing.
                If navdir = AccessibleNavigation.Down OrElse navdir = AccessibleNavigation.Next Then
                    If Me.Band.UseRowLayoutResolved Then
                        Return Me.ParentInternal.GetAccessibleObjectFor(Me.Band.LayoutOrderedVisibleColumnHeaders.FirstVisibleHeader)
                    Else
                        Return Me.ParentInternal.GetAccessibleObjectFor(Me.Band.OrderedHeaders.FirstVisibleHeader)
                    End If
                Else

                    Return Nothing
                End If
            End Function


            ''' <summary>
            ''' Overridden. Returns <b>AccessibleRole.StaticText.</b>
            ''' </summary>
            Public Overrides ReadOnly Property Role() As AccessibleRole
                Get

                    ' Exposed as static text, because the band header is a label that cannot be
                    ' edited.
                    Return AccessibleRole.StaticText
                End Get
            End Property


            ''' <summary>
            ''' Overridden. Returns the state of the object.
            ''' </summary>
            Public Overrides ReadOnly Property State() As System.Windows.Forms.AccessibleStates
                Get
                    ' A hidden header is reported as Invisible only; a visible one is ReadOnly.
                    If Me.HiddenResolved Then
                        Return AccessibleStates.Invisible

                    End If

                    Return AccessibleStates.[ReadOnly]
                End Get
            End Property

            ''' <summary>
            ''' Convenience accessor that casts the base Header back to BandHeader to reach its
            ''' band.
            ''' </summary>
            Public ReadOnly Property Band() As UltraGridBand
                Get
                    Return (CType(Me.Header, BandHeader)).Band
                End Get
            End Property


        End Class

#End Region ' BandHeaderAccessibleObject Class

    End Class

#End Region ' BandHeader Class

    ''' <summary>
    ''' Represents a band's headers area
    ''' </summary>
    Public Class BandHeadersUIElement
        Inherits UIElement

        ''' <summary>
        ''' Returned by GetContext for RowsCollection queries. It is also used in
        ''' ContinueDescendantSearch to tell this element's own rows collection apart from others.
        ''' </summary>
        Private rowsContext As RowsCollection = Nothing
        ''' <summary>
        ''' Returned by GetContext for UltraGridRow queries; Nothing when the element was built with
        ''' the four-argument constructor.
        ''' </summary>
        Private rowContext As UltraGridRow = Nothing

        ' this flag when true indicates that column headers should be aligned
        ' starting from the left edge of the grid, instead of the left edge of the 
        ' band or the row selectors.
        Private forceAlignLeft As Boolean = False

        ' When the headers are fixed, then the headers area is clipped but the individual
        ' headers can still have obscured portions for fixed headers on screen. So this
        ' flag when set to true indicates that there are fixed headers. This flag is set
        ' in the PositionChildElements() method
        Friend usingFixedHeaders As Boolean = False

        ''' <summary>
        ''' Refreshed from the band on every PositionChildElements pass. It decides whether adjacent
        ''' header rectangles are grown by a pixel so that their borders merge.
        ''' </summary>
        Friend headerBorderStyle As UIElementBorderStyle = UIElementBorderStyle.None

        ''' <summary>
        ''' Bare constructor. InitializeBand must run before Band, ClipChildren or
        ''' PositionChildElements are used, since they all read the band through PrimaryContext.
        ''' </summary>
        Friend Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        ''' <summary>
        ''' Creates the element for a band without a row context.
        ''' </summary>
        Public Sub New(ByVal parent As UIElement, ByVal band As UltraGridBand, _
                                ByVal forceAlignLeft As Boolean, ByVal rowsContext As RowsCollection)
            Me.New(parent)
            Me.InitializeBand(band, forceAlignLeft, rowsContext, Nothing)
        End Sub
        ''' <summary>
        ''' Creates the element for a band within a specific row, which GetContext then exposes.
        ''' </summary>
        Public Sub New(ByVal parent As UIElement, ByVal band As UltraGridBand, _
                                ByVal forceAlignLeft As Boolean, ByVal rowsContext As RowsCollection, _
                                ByVal rowContext As UltraGridRow)
            Me.New(parent)
            Me.InitializeBand(band, forceAlignLeft, rowsContext, rowContext)
        End Sub

        ''' <summary>
        ''' The band header becomes the primary context, and Band later reads the band back through
        ''' it. It can be called again to repoint an existing element at another band.
        ''' </summary>
        Friend Sub InitializeBand(ByVal band As UltraGridBand, _
                        ByVal forceAlignLeft As Boolean, ByVal rowsContext As RowsCollection, _
                        ByVal rowContext As UltraGridRow)
            Me.PrimaryContext = band.Header
            Me.forceAlignLeft = forceAlignLeft
            Me.rowsContext = rowsContext
            Me.rowContext = rowContext
        End Sub

        ' Children are always clipped when the band uses fixed headers.
        '
        Protected Overrides ReadOnly Property ClipChildren() As Boolean
            Get
                If Me.Band.UseFixedHeaders() Then
                    Return True
                Else
                    Return MyBase.ClipChildren
                End If
            End Get
        End Property

        ' Overrode GetContext to return the rows collection, row and band
        ' this element represents.
        '
        Public Overrides Function GetContext(ByVal type As System.Type, ByVal checkParentElementContexts As Boolean) As Object

            ' A Nothing type, or a type this element does not hold, falls through to the base
            ' lookup. A held context is returned first, even when checkParentElementContexts is
            ' False.
            If Not type Is Nothing Then

                If ( _
                    Not Me.rowsContext Is Nothing AndAlso _
                    type Is GetType(RowsCollection)) Then
                    Return Me.rowsContext
                End If

                If ( _
                    Not Me.rowContext Is Nothing AndAlso _
                    type Is GetType(UltraGridRow)) Then
                    Return Me.rowContext
                End If

                If ( _
                    Not Band Is Nothing AndAlso _
                    type Is GetType(UltraGridBand)) Then
                    Return Band
                End If

            End If

            ' Any other type, or a requested context that is Nothing here, is resolved by the base
            ' class.
            Return MyBase.GetContext(type, checkParentElementContexts)

        End Function ' GetContext

        Protected Overrides Function ContinueDescendantSearch(ByVal type As System.Type, ByVal contexts() As Object) As Boolean
            ' Stop the search when any row or cell objects, another object of the
            ' primary context's type or another rows collection are found in the contexts.
            ' 

            If Not contexts Is Nothing Then


                ' primaryContextType stays Nothing when there is no primary context, so the
                ' same-type check below can never match in that case.
                Dim primary As Object = Me.PrimaryContext

                Dim primaryContextType As System.Type = Nothing

                If primary IsNot Nothing Then
                    primaryContextType = primary.GetType()
                End If

                For Each obj As Object In contexts
                    If Not obj Is Nothing Then
                        If TypeOf obj Is UltraGridRow OrElse _
                           TypeOf obj Is UltraGridCell Then
                            Return False
                        End If

                        Dim objType As System.Type = obj.GetType()
                        ' Another BandHeader, which belongs to a different band, stops the search.
                        ' This element's own header does not.
                        If primaryContextType Is objType AndAlso _
                            Me.PrimaryContext IsNot obj Then
                            Return False
                        End If

                        ' Only a rows collection other than the one this element was created for
                        ' ends the search.
                        If objType Is GetType(RowsCollection) AndAlso _
                            Me.rowsContext IsNot obj Then
                            Return False
                        End If
                    End If
                Next
            End If

            Return True
        End Function

        ''' <summary>
        ''' Requires PrimaryContext to be a BandHeader, as InitializeBand sets it.
        ''' </summary>
        Public ReadOnly Property Band() As UltraGridBand
            Get
                Return DirectCast(Me.PrimaryContext, BandHeader).Band
            End Get
        End Property

        ' Determines if the header element is within a RowLayoutDesigner object.
        '
        Private ReadOnly Property RowLayoutDesignerElement() As Boolean
            Get
                ' True only when a DataAreaUIElement ancestor exists and reports that it is a row
                ' layout designer element.
                Dim dataAreaElem As DataAreaUIElement = DirectCast(Me.GetAncestor(GetType(DataAreaUIElement)), DataAreaUIElement)

                Return Not dataAreaElem Is Nothing AndAlso dataAreaElem.RowLayoutDesignerElement
            End Get
        End Property

        ''' <summary>
        ''' Rebuilds all child elements for the current band, column scroll region and layout
        ''' options. The order is: special row separator, band header, then either the row-layout
        ''' container or the group and column headers, and finally the separate row selector header.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()

            ' The element must sit under a RowColRegionIntersectionUIElement. That ancestor's
            ' ColScrollRegion may still be Nothing, which the early returns below handle.
            Dim csr As ColScrollRegion = DirectCast(Me.GetAncestor(GetType(RowColRegionIntersectionUIElement)), RowColRegionIntersectionUIElement).ColScrollRegion

            Dim band As Infragistics.Win.UltraWinGrid.UltraGridBand = Me.Band

            Dim rect As System.Drawing.Rectangle = Me.Rect

            ' The previous children are kept so that existing elements can be pulled out and
            ' reused instead of being recreated.
            Dim oldChildElements As UIElementsCollection = Me.ChildElements

            ' Nested elements added using InternalAdd are never removed from
            ' Me.ChildElements, so start a new collection.
            ' 
            Me.childElementsCollection = Nothing

            ' Adjust rect based on the special row separator
            If band.HasSpecialRowSeparatorAfterHeaders Then
                ' The separator is taken from the bottom of the rect, capped at the rect's height.
                ' For example, a 60-pixel rect with a 5-pixel separator puts the separator at
                ' Bottom - 5 and leaves 55 pixels for headers.
                Dim rcSpecialRowSeparator As Rectangle = rect

                rcSpecialRowSeparator.Height = Math.Min(rect.Height, band.SpecialRowSeparatorHeightResolved)
                rcSpecialRowSeparator.Y = rect.Bottom - rcSpecialRowSeparator.Height
                rect.Height -= rcSpecialRowSeparator.Height

                If rcSpecialRowSeparator.Height > 0 Then
                    Dim specialRowSeparator As SpecialRowSeparatorUIElement = DirectCast( _
                        GridUtils.ExtractExistingElement(oldChildElements, GetType(SpecialRowSeparatorUIElement), True), SpecialRowSeparatorUIElement)

                    If specialRowSeparator Is Nothing Then
                        specialRowSeparator = New SpecialRowSeparatorUIElement(Me)
                    End If

                    ' A reused separator is re-initialized with this element's rows collection on
                    ' every pass.
                    specialRowSeparator.Initialize(Me.rowsContext)

                    specialRowSeparator.Rect = rcSpecialRowSeparator

                    Me.ChildElements.Add(specialRowSeparator)
                End If
            End If

            ' The row selector rectangle uses the rect after the separator has been removed, so it
            ' never overlaps the separator.
            Dim rowSelectorExtent As Integer = band.RowSelectorExtent

            Dim rcRowSelector As Rectangle = New Rectangle(rect.Left, rect.Top, rowSelectorExtent, rect.Height)
            'Note that rcRowSelector is the full height of the rect.
            Dim selectorHeaderStyle As RowSelectorHeaderStyle = band.RowSelectorHeaderStyleResolved

            ' Cached for this pass; it controls clipping of scrolling headers and the ClipChildren
            ' override.
            usingFixedHeaders = band.UseFixedHeaders

            Me.headerBorderStyle = band.BorderStyleHeaderResolved

            ' Outside the row layout designer nothing else can be positioned without a column
            ' scroll region. The separator added above is kept.
            If Not Me.RowLayoutDesignerElement AndAlso csr Is Nothing Then
                Return
            End If

            ' Rectangle to position header elements
            '
            Dim rectHeader As Rectangle = New Rectangle(0, 0, 0, 0)

            ' Becomes True at the first visible header of this band, so the loop below can stop at
            ' the next header of another band.
            Dim alreadyFoundHeaderFromBand As Boolean = False
            ' Set only for the first item when the band has a pre-row area and no visible band
            ' header; later cleared so that only one header receives it.
            Dim needToDrawHeaderCut As Boolean = False

            Dim groupHeadersVisible As Boolean

            ' Header elements are not positioned in a RowLayoutDesigner element.
            '
            Dim bandHeaderHeight As Integer = 0
            ' In the row layout designer the band header takes no space, so everything below
            ' starts at the top of the rect.
            If Not Me.RowLayoutDesignerElement Then
                bandHeaderHeight = band.Header.GetBandHeaderHeight()
            End If

            ' Same ancestor as the one that supplied csr; its region provides the band origin for
            ' left alignment.
            Dim rowColElem As RowColRegionIntersectionUIElement = DirectCast(Me.GetAncestor(GetType(RowColRegionIntersectionUIElement)), RowColRegionIntersectionUIElement)
            Dim originDelta As Integer = 0
            If Not Me.RowLayoutDesignerElement Then
                If forceAlignLeft Then
                    ' originDelta is the band's origin in the region. The first header is moved
                    ' left by it and widened by it, so it starts at the grid's left edge while its
                    ' right edge stays put. For example, an origin of 40 moves X from 60 to 20 and
                    ' adds 40 to the width.
                    originDelta = rowColElem.ColScrollRegion.GetBandOrigin(band)

                    ' If we are grouping by a column, then the band origin 
                    ' may already include the pre-row area extent, so we 
                    ' need to account for that. 
                    '
                    Dim rowsColl As RowsCollection = band.Layout.Rows
                    ' Group-by rows add the pre-row area to the shift.
                    If rowsColl.IsGroupByRows Then
                        originDelta += band.PreRowAreaExtent
                    End If
                End If

                If band.HeaderVisible Then

                    ' In card view the band header fills the whole rect, and no group or column
                    ' headers are placed after it.
                    If band.CardView Then
                        rectHeader = rect
                    Else
                        rectHeader.Y = rect.Top
                        ' The header starts at the band's on-screen origin in this region,
                        ' including row selectors when the band has them.
                        rectHeader.X = band.Header.GetOnScreenOrigin(csr, band.HasRowSelectors)
                        rectHeader.Height = bandHeaderHeight
                        rectHeader.Width = band.Header.GetExtent(csr)

                        If forceAlignLeft Then
                            ' This applies to the band header width as well...
                            rectHeader.X -= originDelta
                            rectHeader.Width += originDelta
                        End If

                        ' The header is stretched to the element's right edge. For example, a
                        ' header ending at 400 in a rect ending at 450 gains 50 pixels.
                        If rectHeader.Right < rect.Right Then
                            rectHeader.Width += rect.Right - rectHeader.Right
                        End If

                        ' If the header has scrolled past the left edge and its caption is left
                        ' aligned, the hidden part is cut off so the caption stays visible. For
                        ' example, with X of -30, a width of 300 and rect.Left of 0, it becomes X
                        ' 0 with a width of 270. Other alignments keep the scrolled rectangle.
                        If rectHeader.Left < rect.Left Then
                            Dim appData As New AppearanceData
                            Dim flags As AppearancePropFlags = AppearancePropFlags.TextHAlign
                            band.Header.ResolveAppearance(appData, flags)
                            If HAlign.Left = appData.TextHAlign Then
                                rectHeader.Width -= (rect.Left - rectHeader.Left)
                                rectHeader.X = rect.Left
                            End If
                        End If

                        ' Adjacent headers are drawn adjacent to each other.
                        ' 
                        If band.Layout.CanMergeAdjacentBorders(Me.headerBorderStyle) Then
                            ' there will be an overlap with the outer border of the 
                            ' band area, so grow the rectangle by one pixel on the top and left
                            '
                            If Me.Parent.Rect.Top = rect.Top AndAlso band.Layout.IsDisplayLayout Then
                                rectHeader.Y -= 1
                                rectHeader.Height += 1
                            End If

                            ' One extra pixel of height lets the band header's bottom border
                            ' overlap the top border of the column or group headers beneath it.
                            If band.ColHeadersVisibleResolved OrElse _
                                (band.GroupsDisplayed AndAlso band.GroupHeadersVisibleResolved) Then
                                rectHeader.Height += 1
                            End If

                            ' The left edge is only extended when this element is flush with its
                            ' parent's left edge, so the borders overlap there.
                            If Me.Parent.Rect.Left = rect.Left Then
                                rectHeader.X -= 1
                                rectHeader.Width += 1
                            End If
                            ' Likewise the right edge gains a pixel when it is flush with the
                            ' parent's right edge.
                            If Me.Parent.Rect.Right = rect.Right Then
                                rectHeader.Width += 1
                            End If
                        End If
                    End If

                    ' AddElementHelper returns Nothing when the rectangle lies entirely outside
                    ' this element.
                    Dim headerElem As HeaderUIElement = DirectCast(Me.AddElementHelper(oldChildElements, GetType(HeaderUIElement), rectHeader, band.Header, True), HeaderUIElement)
                    If headerElem IsNot Nothing Then
                        ' The band header is given an empty clip rectangle, the same value used
                        ' for headers that are not partly hidden behind fixed headers.
                        headerElem.InternalSetClipSelfRegion(System.Drawing.Rectangle.Empty)
                    End If
                End If
            End If

            If band.CardView Then
                Return
            End If

            ' If UseRowLayoutResolved is true, then add the LayoutContainerHeaderArea
            ' container instead of positioning the child elements based on visible headers.
            '
            If band.UseRowLayoutResolved Then
                ' Row layout mode: the area below the band header is handed to the band's header
                ' layout manager instead of being laid out from the visible headers, and the
                ' method returns when done.
                rectHeader = rect
                rectHeader.Y += bandHeaderHeight
                rectHeader.Height = rect.Bottom - rectHeader.Y

                ' Support for fixed headers. 
                If band.UseFixedHeaders() AndAlso Not csr Is Nothing Then
                    ' With fixed headers the container is shifted left by the band's fixed-header
                    ' origin delta and widened by the same amount.
                    Dim originDelta2 As Integer = band.GetFixedHeaders_OriginDelta(csr)

                    rectHeader.X -= originDelta2
                    rectHeader.Width += originDelta2
                End If

                ' The band's cached container receives the old children so that its header
                ' elements can be reused too.
                Dim lcha As LayoutContainerHeaderArea = band.GetCachedLayoutContainerHeaderArea()
                lcha.Initialize(band, rectHeader, Me, oldChildElements)

                band.HeaderLayoutManager.LayoutContainer(lcha, Nothing)

                If selectorHeaderStyle = RowSelectorHeaderStyle.SeparateElement Then
                    Me.AddRowSelectorHeaderElement(oldChildElements, rcRowSelector)
                End If

                Return
            End If

            ' Also stops here in the row layout designer when there is no column scroll region.
            If csr Is Nothing Then
                Return
            End If

            ' The accumulated extent of the fixed headers is used to clip on-screen
            ' elements that are partially hidden behind fixed headers.
            Dim accumulatedExtent As Integer = 0

            Dim headerElement As HeaderUIElement = Nothing

            Dim fixedHeader As Boolean

            Dim vh As VisibleHeader
            Dim k As Integer
            ' The region's visible headers list all bands in order. Headers of other bands are
            ' skipped until this band's first header, and the loop ends at the first header of
            ' another band after that. This relies on a band's headers being contiguous.
            For k = 0 To csr.VisibleHeaders.Count - 1

                vh = csr.VisibleHeaders(k)
                If vh.Header Is Nothing Then
                    Continue For
                End If

                If vh.Header.Band IsNot band Then
                    ' must appear at the same indentation level
                    If alreadyFoundHeaderFromBand Then
                        ' we've passed the last header for our band
                        '
                        Exit For
                    Else
                        ' we haven't arrived at the right indentation level yet.
                        ' Keep looking...
                        '
                        Continue For
                    End If
                End If

                alreadyFoundHeaderFromBand = True

                Dim firstInGroup As Boolean = False

                Dim firstInBand As Boolean = False

                ' A group header occupies the row under the band header. A column header takes the
                ' remaining height under both the band header and group header rows. For example,
                ' with top 0, height 60, band header 20 and group header height 18, a group is at
                ' Y 20 with height 18 and a column at Y 38 with height 22.
                If vh.Header.IsGroup Then
                    firstInGroup = True
                Else
                    firstInBand = True
                End If

                If firstInGroup Then
                    rectHeader.Y = rect.Top + bandHeaderHeight
                    rectHeader.Height = band.GroupHeaderHeight
                End If

                If firstInBand Then
                    rectHeader.Y = rect.Top + bandHeaderHeight + band.GroupHeaderHeight
                    rectHeader.Height = rect.Height - (bandHeaderHeight + band.GroupHeaderHeight)
                End If

                ' The on-screen origin includes row selectors; for the first item they are removed
                ' again further down when the selector header style requires it.
                rectHeader.X = vh.Header.GetOnScreenOrigin(csr, True)
                rectHeader.Width = vh.Header.Extent

                ' With AutoFitExtendLastColumn, the last header is stretched to the element's
                ' right edge.
                If vh.Header.LastItem AndAlso band.Layout.AutoFitExtendLastColumn AndAlso rectHeader.Right < rect.Right Then
                    rectHeader.Width += rect.Right - rectHeader.Right
                End If

                needToDrawHeaderCut = False

                If vh.Header.FirstItem Then
                    If forceAlignLeft Then
                        ' This applies to the band header width as well...
                        rectHeader.X -= originDelta
                        rectHeader.Width += originDelta
                    End If

                    ' The header cut is requested only for the first item, when the band has a
                    ' pre-row area but no band header above it.
                    If band.PreRowAreaExtent > 0 AndAlso _
                        Not band.HeaderVisible Then
                        needToDrawHeaderCut = True
                    End If
                End If

                ' Check the visibility of the group or column headers when
                ' determining the header borders.
                '
                If vh.Header.IsGroup Then
                    groupHeadersVisible = band.GroupHeadersVisibleResolved
                Else
                    groupHeadersVisible = band.ColHeadersVisibleResolved
                End If

                ' The border and clipping logic only runs when the relevant header row is visible.
                ' Group members below are handled separately.
                If groupHeadersVisible Then
                    ' Adjacent headers are drawn adjacent to each other.
                    ' 
                    If band.Layout.CanMergeAdjacentBorders(Me.headerBorderStyle) Then

                        ' there will be an overlap with the outer border of the 
                        ' band area, so grow the rectangle by one pixel on the top and left
                        '
                        If Not vh.Header.FirstItem OrElse _
                            (Me.Parent.Rect.Left = rect.Left AndAlso _
                                band.Layout.IsDisplayLayout) Then
                            rectHeader.X -= 1
                            rectHeader.Width += 1

                        End If

                        ' Headers on the parent's top edge grow upwards by a pixel when this is
                        ' the display layout or the band header is shown.
                        If Me.Parent.Rect.Top = rect.Top Then
                            If band.Layout.IsDisplayLayout OrElse _
                                band.HeaderVisible = True Then

                                rectHeader.Y -= 1
                                rectHeader.Height += 1

                            End If
                        End If
                    End If

                    fixedHeader = False

                    ' A non-fixed header whose right edge is at or left of the fixed headers'
                    ' right edge is fully covered and gets no element. For example, with fixed
                    ' headers ending at 150, a header spanning 80 to 140 is skipped.
                    If usingFixedHeaders Then
                        fixedHeader = band.IsHeaderFixed(csr, vh.Header)

                        If Not fixedHeader AndAlso _
                            rectHeader.Right <= accumulatedExtent Then
                            Continue For
                        End If
                    End If

                    ' When using RowSelectorHeaderStyle.None
                    ' or RowSelectorHeaderStyle.SeparateElement, the  
                    ' FirstItem should be offset by the extent of the
                    ' rowSelector.
                    '
                    If selectorHeaderStyle = RowSelectorHeaderStyle.None OrElse _
                        selectorHeaderStyle = RowSelectorHeaderStyle.SeparateElement Then
                        If vh.Header.FirstItem Then
                            rectHeader.X += rowSelectorExtent
                            rectHeader.Width -= rowSelectorExtent
                        End If
                    End If

                    Dim element As UIElement = Me.AddElementHelper(oldChildElements, GetType(HeaderUIElement), rectHeader, vh.Header, needToDrawHeaderCut)
                    headerElement = TryCast(element, HeaderUIElement)
                    If headerElement IsNot Nothing Then
                        Dim clipRect As Rectangle = Rectangle.Empty

                        ' Clip the header that's partially visible in and behind the
                        ' fixed headers.
                        '
                        If usingFixedHeaders Then
                            ' A scrolling header partly behind the fixed headers is clipped to the
                            ' part right of them. For example, a header spanning 120 to 220 with
                            ' accumulatedExtent 150 is clipped to X 150 with a width of 70.
                            If rectHeader.Left < accumulatedExtent AndAlso Not fixedHeader Then
                                clipRect = rectHeader
                                clipRect.Width = clipRect.Right - accumulatedExtent
                                clipRect.X = accumulatedExtent

                                ' Make sure the clip rect is greater than zero in width.
                                If clipRect.Width <= 0 Then
                                    Continue For
                                End If
                            End If

                            ' A fixed header pushes accumulatedExtent out to its own right edge,
                            ' which affects every header visited after it.
                            If fixedHeader Then
                                accumulatedExtent = Math.Max(accumulatedExtent, headerElement.Rect.Right)
                            End If
                        End If

                        headerElement.InternalSetClipSelfRegion(clipRect)
                    End If
                End If

                ' Draw the column headers under the group headers.
                If vh.Header.IsGroup AndAlso _
                        band.ColHeadersVisibleResolved Then
                    Dim cc As GroupColumnsCollection = vh.Header.Group.Columns
                    If Not cc Is Nothing Then

                        Dim groupMemberHeaderRect As Rectangle = New Rectangle(0, 0, 0, 0)
                        Dim groupMember As UltraGridColumn
                        Dim n As Integer

                        For n = 0 To cc.Count - 1

                            groupMember = cc(n)

                            If groupMember.Hidden Then
                                Continue For
                            End If

                            Dim cellRect As Rectangle = New Rectangle(0, 0, 0, 0)
                            ' CalculateHeaderRect fills in the size and the in-group position. The
                            ' rectangle is then moved by the group's left edge plus the column's
                            ' RelativeOrigin, and placed under the group header's bottom.
                            groupMember.CalculateHeaderRect(groupMemberHeaderRect, cellRect)
                            groupMemberHeaderRect.Offset(rectHeader.Left + groupMember.RelativeOrigin, rectHeader.Bottom)

                            ' For the first group under left alignment, the member at index 0 is
                            ' widened by originDelta and the rest are shifted right, matching the
                            ' group header's extended rectangle.
                            If vh.Header.FirstItem AndAlso forceAlignLeft Then
                                If n = 0 Then
                                    groupMemberHeaderRect.Width += originDelta
                                Else
                                    groupMemberHeaderRect.X += originDelta
                                End If
                            End If


                            ' Only a member that is last in its level of the last group is
                            ' stretched to the right edge under AutoFitExtendLastColumn.
                            If vh.Header.LastItem AndAlso groupMember.LastItemInLevel AndAlso band.Layout.AutoFitExtendLastColumn AndAlso _
                              groupMemberHeaderRect.Right < rect.Right Then
                                groupMemberHeaderRect.Width += rect.Right - groupMemberHeaderRect.Right
                            End If

                            ' Expand the rectangle by 1 pixel to offset for the 
                            ' merging borders
                            If band.Layout.CanMergeAdjacentBorders(Me.headerBorderStyle) Then
                                If Me.Parent.Rect.Left = rect.Left Then
                                    groupMemberHeaderRect.X -= 1
                                    groupMemberHeaderRect.Width += 1
                                ElseIf Not vh.Header.FirstItem Then
                                    groupMemberHeaderRect.Width += 1
                                ElseIf Not groupMember.FirstItemInLevel Then
                                    groupMemberHeaderRect.X -= 1
                                    groupMemberHeaderRect.Width += 1
                                End If
                                If Me.Parent.Rect.Top = rect.Top OrElse _
                                    band.GroupHeadersVisibleResolved OrElse _
                                    groupMember.Level > 0 Then
                                    groupMemberHeaderRect.Y -= 1
                                    groupMemberHeaderRect.Height += 1
                                End If
                            End If

                            fixedHeader = False


                            ' Same fixed-header rule as for group headers: fully covered scrolling
                            ' members get no element.
                            If usingFixedHeaders Then
                                fixedHeader = band.IsHeaderFixed(csr, groupMember.Header)

                                If Not fixedHeader AndAlso groupMemberHeaderRect.Right <= accumulatedExtent Then
                                    Continue For
                                End If
                            End If

                            ' When using RowSelectorHeaderStyle.None
                            ' or RowSelectorHeaderStyle.SeparateElement, the  
                            ' FirstItem should be offset by the extent of the
                            ' rowSelector.
                            '
                            If selectorHeaderStyle = RowSelectorHeaderStyle.None OrElse _
                                selectorHeaderStyle = RowSelectorHeaderStyle.SeparateElement Then
                                If groupMember.Header.FirstItem Then
                                    groupMemberHeaderRect.Width -= rowSelectorExtent
                                ElseIf vh.Header.FirstItem Then
                                    groupMemberHeaderRect.X -= rowSelectorExtent
                                End If
                            End If

                            ' Members only inherit the header cut when group headers are hidden,
                            ' because otherwise the visible group header sits above them.
                            Dim headerElementElem As UIElement = Me.AddElementHelper(oldChildElements, GetType(HeaderUIElement), groupMemberHeaderRect, groupMember.Header, If(band.GroupHeadersVisibleResolved, False, needToDrawHeaderCut))
                            headerElement = TryCast(headerElementElem, HeaderUIElement)
                            If headerElement IsNot Nothing Then
                                Dim memberClipRect As Rectangle = Rectangle.Empty

                                If usingFixedHeaders Then
                                    ' Members partly hidden behind fixed headers are clipped
                                    ' exactly as group headers are.
                                    If groupMemberHeaderRect.Left < accumulatedExtent AndAlso Not fixedHeader Then
                                        memberClipRect = groupMemberHeaderRect
                                        memberClipRect.Width = memberClipRect.Right - accumulatedExtent
                                        memberClipRect.X = accumulatedExtent

                                        ' Make sure the clip rect is greater than zero in width.
                                        If memberClipRect.Width <= 0 Then
                                            Continue For
                                        End If
                                    End If

                                    ' Fixed members extend accumulatedExtent too, so later
                                    ' scrolling members are clipped against them.
                                    If fixedHeader Then
                                        accumulatedExtent = Math.Max(accumulatedExtent, headerElement.Rect.Right)
                                    End If
                                End If

                                headerElement.InternalSetClipSelfRegion(memberClipRect)
                            End If

                            ' This is only applicable to the first header.
                            ' 
                            needToDrawHeaderCut = False

                        Next n
                    End If
                End If
            Next k


            ' The separate row selector header is added last, at the left of the rect and across
            ' its full height after the separator was removed.
            If selectorHeaderStyle = RowSelectorHeaderStyle.SeparateElement Then
                Me.AddRowSelectorHeaderElement(oldChildElements, rcRowSelector)
            End If

        End Sub

        ''' <summary>
        ''' Creates or reuses a HeaderUIElement for a header. Rectangles that miss this element's
        ''' rect are skipped and return Nothing. Otherwise an element of that type is taken from the
        ''' old list, or a new one is made, then initialized with the header and rectangle and
        ''' appended to the children.
        ''' </summary>
        Friend Function AddElementHelper(ByVal oldList As UIElementsCollection, ByVal type As System.Type, ByVal rect As Rectangle, _
                                            ByVal header As HeaderBase, _
                                            ByVal bDrawHeaderCut As Boolean) As UIElement

            ' Do not create element if not visible.
            If Not rect.IntersectsWith(rectValue) Then
                Return Nothing
            End If

            ' Any reusable HeaderUIElement from the old list is accepted, because InitializeHeader
            ' and the new Rect fully rebind it.
            Dim elem As HeaderUIElement = CType(UIElement.ExtractExistingElement(oldList, GetType(HeaderUIElement), True), HeaderUIElement)

            If elem Is Nothing Then
                elem = New HeaderUIElement(Me)
            End If

            elem.InitializeHeader(header)
            elem.Rect = rect

            If Not elem Is Nothing Then
                Me.ChildElements.Add(elem)
            End If

            Return elem
        End Function

        ''' <summary>
        ''' Same reuse pattern for the row selector header: it is skipped when it does not intersect
        ''' this element, otherwise an old element is reused or a new one created, then added.
        ''' </summary>
        Friend Function AddRowSelectorHeaderElement(ByVal oldList As UIElementsCollection, ByVal rect As Rectangle) As UIElement

            If Not rect.IntersectsWith(rectValue) Then
                Return Nothing
            End If

            Dim elem As RowSelectorHeaderUIElement = CType(UIElement.ExtractExistingElement(oldList, GetType(RowSelectorHeaderUIElement), True), RowSelectorHeaderUIElement)

            If elem Is Nothing Then
                elem = New RowSelectorHeaderUIElement(Me)
            End If

            elem.Rect = rect

            If Not elem Is Nothing Then
                Me.ChildElements.Add(elem)
            End If

            Return elem
        End Function

        Protected Overrides Sub DrawBackColor(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
            ' Do nothing. Headers are transparent.
        End Sub

        Protected Overrides Sub DrawImageBackground(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
            ' Do nothing. Headers are transparent.
        End Sub

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                ' Headers are transparent.
                Return UIElementBorderStyle.None
            End Get
        End Property
        Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
            Get
                ' Headers are transparent.
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Computes the rectangle available to the row layout header container. It starts below the
        ''' band header, which is 0 in the designer, removes the special row separator at the
        ''' bottom, and applies the fixed-header shift. It then hands the rectangle and the header
        ''' border style to LayoutContainerHelper.GetContainerRectHelper. For example, a rect 100
        ''' high with a 20-pixel band header and a 5-pixel separator leaves 75 pixels before that
        ''' adjustment.
        ''' </summary>
        Friend Function GetRowLayoutAreaRect() As Rectangle
            Dim band As UltraGridBand = Me.Band
            Dim rect As Rectangle = Me.Rect

            Dim bandHeaderHeight As Integer = 0
            If Not Me.RowLayoutDesignerElement Then
                bandHeaderHeight = band.Header.GetBandHeaderHeight()
            End If

            Dim rectHeader As Rectangle = rect
            rectHeader.Y += bandHeaderHeight
            rectHeader.Height = rect.Bottom - rectHeader.Y

            ' Leave out the special row separator from the row layout area.
            If band.HasSpecialRowSeparatorAfterHeaders Then
                ' The separator is capped at the remaining height, so the result never goes
                ' negative.
                rectHeader.Height -= Math.Min(rectHeader.Height, band.SpecialRowSeparatorHeightResolved)
            End If

            ' Support for fixed headers.
            Dim csr As ColScrollRegion = DirectCast(Me.GetAncestor(GetType(RowColRegionIntersectionUIElement)), RowColRegionIntersectionUIElement).ColScrollRegion
            ' Same fixed-header shift as in PositionChildElements: left by the band's origin
            ' delta, with the width grown by the same amount.
            If band.UseFixedHeaders() AndAlso Not csr Is Nothing Then
                Dim originDelta2 As Integer = band.GetFixedHeaders_OriginDelta(csr)

                rectHeader.X -= originDelta2
                rectHeader.Width += originDelta2
            End If

            rectHeader = LayoutContainerHelper.GetContainerRectHelper(band, rectHeader, UIElementBorderStyle.None, band.BorderStyleHeaderResolved)
            Return rectHeader
        End Function

    End Class

End Namespace
