' Members of UltraGridLayout (Infragistics' UltraWinGrid/UltraGridLayout*.vb) that its files declare it implements
' (ICloneable, ISerializable) but that no file of the code base holds. Written from the interfaces they implement:
' a clone is a copy of the layout object, and serialization stores the layout's key and bands; Save and Load write a
' layout to a stream and take the bands of a saved one back (applied by ApplyLoadedBands, as bands loaded at design
' time are). The appearance holders of the saved columns are saved with the appearance they hold.
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Serialization.Formatters.Binary

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridLayout

        Private _deserializedBands As UltraGridBand()

        ''' <summary>A copy of this layout (its sub-objects are shared with it).</summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return Me.MemberwiseClone()
        End Function

        Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            info.AddValue("Key", Me.Key)
            Dim bands As New List(Of UltraGridBand)()
            For Each band As UltraGridBand In Me.Bands
                bands.Add(band)
            Next
            info.AddValue("Bands", bands.ToArray())
        End Sub

        ''' <summary>A layout read from a stream: its key and its bands, kept for Load.</summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info.GetString("Key"))
            Me.Reset()
            Me._deserializedBands = DirectCast(info.GetValue("Bands", GetType(UltraGridBand())), UltraGridBand())
        End Sub

        ''' <summary>Writes the layout (its bands with their columns, headers and appearances) to the stream.</summary>
        Public Sub Save(ByVal stream As Stream)
            If stream Is Nothing Then Throw New ArgumentNullException("stream")
            Dim formatter As New BinaryFormatter()
            formatter.AssemblyFormat = FormatterAssemblyStyle.Simple
            formatter.Serialize(stream, Me)
        End Sub

        ''' <summary>Reads a layout that Save wrote and takes its bands' settings into this layout's bands of the same key
        ''' (at once when the layout is bound, else when it is).</summary>
        Public Sub Load(ByVal stream As Stream)
            If stream Is Nothing Then Throw New ArgumentNullException("stream")
            Dim formatter As New BinaryFormatter()
            formatter.AssemblyFormat = FormatterAssemblyStyle.Simple
            Dim loaded As UltraGridLayout = DirectCast(formatter.Deserialize(stream), UltraGridLayout)
            Me.loadedBands = New BandsSerializer(Me)
            If loaded._deserializedBands IsNot Nothing Then
                For Each band As UltraGridBand In loaded._deserializedBands
                    Me.loadedBands.Add(band)
                Next
            End If
            Me.OnDeserializationComplete(False)
            Me.ApplyLoadedBands()
        End Sub
    End Class

End Namespace

Namespace Infragistics.Win

    Partial Public Class AppearanceHolder
        Implements ISerializable

        Public Sub New()
        End Sub

        ''' <summary>A holder read back from a saved layout, holding the appearance saved with it.</summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            For Each entry As SerializationEntry In info
                If entry.Name = "Appearance" Then Me.SetAppearance(DirectCast(entry.Value, Appearance))
            Next
        End Sub

        Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            If Me._appearance IsNot Nothing Then info.AddValue("Appearance", Me._appearance)
        End Sub
    End Class

End Namespace
