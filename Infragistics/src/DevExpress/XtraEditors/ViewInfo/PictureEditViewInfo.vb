Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Registrator
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.Repository

Imports RTLSupport = DevExpress.XtraEditors.Controls

Namespace DevExpress.XtraEditors.ViewInfo
	Partial Public Class PictureEditViewInfo		
		Inherits BaseEditViewInfo
		Implements IHeightAdaptable 
#Region "Fields"
		Private _image As Image 
		Private fPictureStartX As Integer 
		Private fPictureStartY As Integer 
		Private _customHeight As Integer
		Private fPictureRect As Rectangle 		
#End Region
		Public Sub New(ByVal item As RepositoryItem)
			MyBase.New(item)
		End Sub
		Protected Overrides Sub Assign(ByVal info As BaseControlViewInfo)
			MyBase.Assign(info)
			Dim source As PictureEditViewInfo = TryCast(info, PictureEditViewInfo)
			If source Is Nothing Then
				Return
			End If
			' Copies the image reference, not the image itself.
			_image = source._image
			fPictureStartX = source.fPictureStartX
			fPictureStartY = source.fPictureStartY
			_customHeight = source._customHeight
			fPictureRect = source.fPictureRect
		End Sub
		Public Overrides ReadOnly Property IsSupportFastViewInfo() As Boolean
			Get
				Return False
			End Get
		End Property
		Public Overrides Sub Reset()
			Me._image = Nothing
			MyBase.Reset()
		End Sub
		''' <summary>
		'  Clears all the view information for the current PictureEditViewInfo.
		''' </summary>
		Public Overrides Sub Clear()
			MyBase.Clear()
			fPictureRect = Rectangle.Empty
			Me.fPictureStartY = 0
			' Both start coordinates become 0.
			Me.fPictureStartX = Me.fPictureStartY
			Me._customHeight = 0
		End Sub
		Protected Overrides Sub UpdateFromEditor()
			MyBase.UpdateFromEditor()
			If OwnerEdit Is Nothing Then
				' When there is no owning editor, the custom height defaults to 18.
				Me._customHeight = 18
			End If
		End Sub
		''' <summary>
    '''  Gets the height of the picture editor when it works as an inplace control
    '''  
    ''' </summary>
    ''' <value>A Integer value specifying the height.</value>
		Public ReadOnly Property CustomHeight() As Integer
			Get
				Return _customHeight
			End Get
		End Property
		''' <summary>
  '  Gets the horizontal coordinate of the starting point of a pasted picture
		''' </summary>
		Public ReadOnly Property PictureStartX() As Integer
			Get
				Return fPictureStartX
			End Get
		End Property
        ''' <summary>
        '  Gets the vertical coordinate of the starting point of a pasted picture
    '''  
        ''' </summary>
        ''' <value>An Integer value specifying the vertical coordinate of the starting point of a pasted picture.</value>
		Public ReadOnly Property PictureStartY() As Integer
			Get
				Return fPictureStartY
			End Get
		End Property
		''' <summary>
		' Returns the region which limits the pasting of a particular picture.
		''' </summary>
		''' <value>Returns the region which limits the pasting of the picture.</value>
		Public ReadOnly Property PictureRect() As Rectangle
			Get
				Return fPictureRect
			End Get
		End Property
		''' <summary>
		'  Provides access to the repository item which is the source of the current PictureEditViewInfo.
		''' </summary>
		Public Shadows ReadOnly Property Item() As RepositoryItemPictureEdit
			Get
				Return TryCast(MyBase.Item, RepositoryItemPictureEdit)
			End Get
		End Property
		''' <summary>
  '  Provides access to the image displayed within the current PictureEditViewInfo.
		''' </summary>
		Public ReadOnly Property Image() As Image
			Get
				Return Me._image
			End Get
		End Property
		''' <summary>
    '''  Updates the displayed image from the editor's value.
    '''  
    ''' </summary>
		Protected Overrides Sub OnEditValueChanged()
			' Nothing or an Image is stored as is. Any other value is converted to a byte array
			' and decoded.
			If EditValue Is Nothing OrElse TypeOf EditValue Is Image Then
				Me._image = TryCast(EditValue, Image)
				Return
			End If
			Me._image = ByteImageConverter.FromByteArray(ByteImageConverter.ToByteArray(EditValue))
		End Sub
		''' <summary>
		'  Offsets this PictureEditViewInfo object by the specified values.
		''' </summary>
		''' <param name="x">An Integer that specifies a horizontal offset.</param>
		''' <param name="y">An Integer value that specifies a vertical offset.</param>
		Public Overrides Sub Offset(ByVal x As Integer, ByVal y As Integer)
			MyBase.Offset(x, y)
			Me.fPictureStartX += x
			Me.fPictureStartY += y
			' An empty rectangle is left in place, so the empty state set by Clear survives an
			' offset.
			If Not fPictureRect.IsEmpty Then
				fPictureRect.Offset(x, y)
			End If
		End Sub
		Protected Overrides Sub CalcContentRect(ByVal bounds As Rectangle)
			MyBase.CalcContentRect(bounds)
			' When a focus rectangle exists, the content grows 1 pixel on every side. Example:
			' 98x94 becomes 100x96.
			If Not FocusRect.IsEmpty Then
				Me.fContentRect.Inflate(1, 1)
			End If
			CalcImageRect(ContentRect)
		End Sub
		Private Function dX(ByVal w As Single, ByVal c As Single, ByVal m As Integer) As Single
			' This is the space left after scaling the width by c, split m ways. Example: a width
			' of 100, w 40, c 2 and m 2 give (100-80)/2 = 10.
			Return (PictureRect.Width - w * c) / m
		End Function
		Private Function dY(ByVal h As Single, ByVal c As Single, ByVal m As Integer) As Single
			Return (PictureRect.Height - h * c) / m
		End Function		
		Public Overrides ReadOnly Property DefaultAllowDrawFocusRect() As Boolean
			Get
				Return True
			End Get
		End Property
		Public Overrides ReadOnly Property DrawFocusRect() As Boolean
			Get
				' The focus rectangle needs an owning editor, AllowFocused, and focus (which a
				' locked focus also counts as).
				Return (OwnerEdit IsNot Nothing) AndAlso (Item.AllowFocused AndAlso OwnerEdit.EditorContainsFocus)
			End Get
		End Property
		''' <summary>
    '''  Calculates the size of the editor's content.
    '''  
    ''' </summary>
		Protected Overrides Function CalcContentSize(ByVal g As Graphics) As Size
			' The size is 16x16 when there is no custom height and no non-empty image. With a
			' custom height the width stays 16 and the height is at least 2, so CustomHeight 1
			' gives 16x2.
			Dim res As New Size(16, 16)
			If CustomHeight > 0 Then
				res.Height = Math.Max(CustomHeight, 2)
			Else
				If Me.Image IsNot Nothing Then
					If Not Me.Image.Size.IsEmpty Then
						res = Me.Image.Size
					End If
				End If
			End If
			Return res
		End Function

		Private Function IHeightAdaptable_CalcHeight(ByVal cache As GraphicsCache, ByVal width As Integer) As Integer Implements IHeightAdaptable.CalcHeight
			Dim res As Integer = 0

			' The item's CustomHeight is swapped in only for the best-fit calculation. Finally
			' restores the old value even if the calculation throws.
			Dim ch As Integer = _customHeight
			_customHeight = Item.CustomHeight
			Try
				res = CalcBestFit(cache.Graphics).Height
			Finally
				_customHeight = ch
			End Try
			Return res
		End Function
	End Class
End Namespace
