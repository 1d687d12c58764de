' Keeps layout and state for tab page headers: a collection of per-page view infos, and the view
' info that stores one page's header rectangles, regions and visual state. Each view info resets
' itself through Clear, which its constructor, Dispose and the collection all call. The collection
' clears an entry when it is removed or when the whole list is cleared. Assigning a new PageRegion
' or ClipRegion disposes the region held before, so the view info owns its regions. The header
' style follows from the page state.
Imports System.Drawing
Imports DevExpress.Utils.Drawing

Namespace DevExpress.XtraTab.ViewInfo
	Public Class PageViewInfoCollection
		Inherits CollectionBase
		Default Public Overridable ReadOnly Property Item(ByVal index As Integer) As BaseTabPageViewInfo
			Get
				Return TryCast(List(index), BaseTabPageViewInfo)
			End Get
		End Property
		Public Overridable Sub Add(ByVal pageInfo As BaseTabPageViewInfo)
			List.Add(pageInfo)
		End Sub
		''' <summary>
		''' After a single removal, the removed entry is cleared so its regions are disposed; an
		''' object of another type is skipped.
		''' </summary>
		Protected Overrides Sub OnRemoveComplete(ByVal position As Integer, ByVal val As Object)
			MyBase.OnRemoveComplete(position, val)
			Dim info As BaseTabPageViewInfo = TryCast(val, BaseTabPageViewInfo)
			If info IsNot Nothing Then
				info.Clear()
			End If
		End Sub
		''' <summary>
		''' Clears every entry, last to first, before the list is emptied, so their regions are
		''' disposed.
		''' </summary>
		Protected Overrides Sub OnClear()
			Dim i As Integer = Count - 1
			Do While i >= 0
				Item(i).Clear()
				i -= 1
			Loop
			InnerList.Clear()
		End Sub
	End Class

	Public Class BaseTabPageViewInfo
		Implements IDisposable
		Public Sub New(ByVal page As IXtraTabPage)
			Me.m_page = page
			' The field is emptied before Clear so the PageRegion setter has no earlier region to
			' dispose.
			Me.m_pageRegion = Nothing
			Me.Clear()
		End Sub
		Public Overridable ReadOnly Property ImageSize() As Size
			Get
				If Page.Image IsNot Nothing Then
					Return Page.Image.Size
				End If
				' An explicit Image wins; otherwise the index must fall inside the control's image
				' list, whose entries share one ImageSize. For example, index 3 with two images
				' gives Size.Empty.
				If Page.ImageIndex > -1 AndAlso Page.ImageIndex < Page.TabControl.Images.Images.Count Then
					Return Page.TabControl.Images.ImageSize
				End If
				Return Size.Empty
			End Get
		End Property
		Public Overridable Sub Clear()
			PageRegion = Nothing
			ClipRegion = Nothing
			Me.Bounds = Rectangle.Empty
			Me.Text = Rectangle.Empty
			Me.Image = Rectangle.Empty
			Me.Content = Rectangle.Empty
			Me.Separator = Rectangle.Empty
			Me.Clip = Rectangle.Empty
			Me.m_pageState = ObjectState.Normal
		End Sub
		Private m_pageRegion As Region, m_clipRegion As Region
		Private m_bounds, m_image, m_text, m_content, m_separator, m_clip As Rectangle
		Private m_pageState As ObjectState
		Private m_page As IXtraTabPage
		Public Overridable ReadOnly Property Page() As IXtraTabPage
			Get
				Return Me.m_page
			End Get
		End Property
		Public Overridable Property Bounds() As Rectangle
			Get
				Return Me.m_bounds
			End Get
			Set(ByVal value As Rectangle)
				Me.m_bounds = value
			End Set
		End Property
		Public Overridable Property Clip() As Rectangle
			Get
				Return Me.m_clip
			End Get
			Set(ByVal value As Rectangle)
				' An unchanged clip skips UpdateClipRegion, which does nothing here but may be
				' overridden.
				If value = Me.Clip Then
					Return
				End If
				Me.m_clip = value
				Me.UpdateClipRegion()
			End Set
		End Property
		Public Overridable Property Separator() As Rectangle
			Get
				Return Me.m_separator
			End Get
			Set(ByVal value As Rectangle)
				Me.m_separator = value
			End Set
		End Property
		Public ReadOnly Property Style() As DevExpress.Utils.ViewStyle
			Get
				' The Selected bit is masked out, so Hot Or Selected gives the hot-tracked style,
				' while a mix such as Hot Or Pressed matches no case and gives HeaderStyle.
				Select Case Me.PageState And Not ObjectState.Selected
					Case ObjectState.Disabled
						Return Page.HeaderDisabledStyle
					Case ObjectState.Hot
						Return Page.HeaderHotTrackedStyle
					Case ObjectState.Pressed
						Return Page.HeaderPressedStyle
					Case Else
						Return Page.HeaderStyle
				End Select
			End Get
		End Property
		Public Overridable Property Content() As Rectangle
			Get
				Return Me.m_content
			End Get
			Set(ByVal value As Rectangle)
				Me.m_content = value
			End Set
		End Property
		Public Overridable Property Image() As Rectangle
			Get
				Return Me.m_image
			End Get
			Set(ByVal value As Rectangle)
				Me.m_image = value
			End Set
		End Property
		Public Overridable Property Text() As Rectangle
			Get
				Return Me.m_text
			End Get
			Set(ByVal value As Rectangle)
				Me.m_text = value
			End Set
		End Property
		Public Overridable Property PageState() As ObjectState
			Get
				Return Me.m_pageState
			End Get
			Set(ByVal value As ObjectState)
				Me.m_pageState = value
			End Set
		End Property
		Public Overridable Property PageRegion() As Region
			Get
				Return m_pageRegion
			End Get
			Set(ByVal value As Region)
				' Assigning the region already held returns early, so it is not disposed while
				' still in use.
				If Me.PageRegion Is value Then
					Return
				End If
				If m_pageRegion IsNot Nothing Then
					m_pageRegion.Dispose()
				End If
				m_pageRegion = value
			End Set
		End Property
		Public Overridable Property ClipRegion() As Region
			Get
				Return m_clipRegion
			End Get
			Set(ByVal value As Region)
				If Me.ClipRegion Is value Then
					Return
				End If
				If m_clipRegion IsNot Nothing Then
					m_clipRegion.Dispose()
				End If
				m_clipRegion = value
			End Set
		End Property
		Protected Overridable Sub UpdateClipRegion()
		End Sub
		#Region "IDisposable Members"

		''' <summary>
		''' Disposing only runs Clear, which disposes both regions and resets the rectangles and
		''' state.
		''' </summary>
		Public Overridable Sub Dispose() Implements IDisposable.Dispose
			Clear()
		End Sub

		#End Region

		''' <summary>
		''' Rectangle is a structure, so r is a copy and the caller's value is unchanged;
		''' (10,5,20,8) offset by 2 and -1 gives (12,4,20,8).
		''' </summary>
		Public Overridable Function OffsetRect(ByVal r As Rectangle, ByVal x As Integer, ByVal y As Integer) As Rectangle
			r.Offset(x, y)
			Return r
		End Function
	End Class
End Namespace
