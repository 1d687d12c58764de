Imports System
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

Namespace DevExpress.XtraEditors.Controls
	''' <summary>
	''' Converts between Image objects and byte arrays. Conversion failures return Nothing instead
	''' of throwing.
	''' </summary>
	Public Class ByteImageConverter
		''' <summary>
		''' Decoding starts at offset. Any decode error is swallowed and gives Nothing.
		''' </summary>
		Protected Shared Function FromByteArray(ByVal b() As Byte, ByVal offset As Integer) As Image
			If b Is Nothing Then
				Return Nothing
			End If
			Dim res As Image = Nothing
			Dim ms As New MemoryStream(b, offset, b.Length - offset)
			Try
				res = Image.FromStream(ms)
			Catch
			End Try
			Return res
		End Function


		''' <summary>
		''' Converts byte array to <see cref="Image"/> object.
		''' </summary>
		''' <param name="b">A byte array to convert.</param>
		''' <returns> <see cref="Image"/> object.</returns>
		Public Shared Function FromByteArray(ByVal b() As Byte) As Image
			If b Is Nothing Then
				Return Nothing
			End If
			Dim res As Image = Nothing
			' OLE image starts from 78th byte(for 3.1 and 4.0 editors, at least)
			If b.Length > 78 AndAlso b(0) = 21 AndAlso b(1) = 28 Then
				' Arrays of more than 78 bytes that start with these two bytes are first decoded
				' past the header. If that yields nothing, the whole array is decoded.
				res = FromByteArray(b, 78)
			End If
			' check for regular image
			If res Is Nothing Then
				res = FromByteArray(b, 0)
			End If
			Return res
		End Function

		''' <summary>
		''' Converts <see cref="Image"/> object to byte array.
		''' </summary>
		''' <param name="image">An <see cref="Image"/> to convert.</param>
		''' <param name="imageFormat">A format which is used if raw format was unable to be used.</param>
		''' <returns>Returns a byte array.</returns>
		Public Shared Function ToByteArray(ByVal image As Image, ByVal imageFormat As ImageFormat) As Byte()
			If image Is Nothing Then
				Return Nothing
			End If
			Dim ms As New MemoryStream()
			Try
				' The raw format keeps the original encoding. imageFormat is only the fallback,
				' and if both saves fail the result is Nothing.
				image.Save(ms, image.RawFormat)
			Catch
				Try
					' it happens that image raw format is not supported for a Save operation
					image.Save(ms, imageFormat)
				Catch
					Return Nothing
				End Try
			End Try
			Dim res() As Byte = ms.ToArray()
			ms.Close()
			Return res
		End Function

		''' <summary>
		''' Converts object to byte array (works with only few cases of ole byte array content).
		''' </summary>
		''' <param name="obj">An object to convert.</param>
		''' <returns>Returns a byte array.</returns>
		Public Shared Function ToByteArray(ByVal obj As Object) As Byte()
			' Only a byte array passes through. Any other object, including Nothing, gives
			' Nothing.
			If (Not (TypeOf obj Is Byte())) Then
				Return Nothing
			End If
			Try
				Return CType(obj, Byte())
			Catch
				Return Nothing
			End Try
		End Function


	End Class
End Namespace
