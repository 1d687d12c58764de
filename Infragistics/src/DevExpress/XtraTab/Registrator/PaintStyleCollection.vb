' Keeps a registry of tab paint-style registrators keyed by view name and resolves a requested
' name to a registrator that can be used. The shared DefaultPaintStyles instance is filled once
' with the base and WindowsXP registrators. Add keeps view names unique by replacing any entry
' with the same name, and name lookup returns the first match. GetView falls back to the
' "Standard" entry when a name is missing or its registrator reports it can't be used. The
' look-and-feel overload first maps "Default" to a concrete name.
Imports System
Imports DevExpress.XtraTab.Drawing

Imports DevExpress.LookAndFeel

Namespace DevExpress.XtraTab.Registrator
    Public Class PaintStyleCollection
        Inherits System.Collections.CollectionBase

        Private Shared defaultPaintStylesValue As PaintStyleCollection
        Public Shared ReadOnly Property DefaultPaintStyles() As PaintStyleCollection
            Get
                Return PaintStyleCollection.defaultPaintStylesValue
            End Get
        End Property
        ''' <summary>
        ''' Runs once before the type is first used, so every caller of DefaultPaintStyles sees both
        ''' registrators already added.
        ''' </summary>
        Shared Sub New()
            defaultPaintStylesValue = New PaintStyleCollection()
            defaultPaintStylesValue.Add(New BaseViewInfoRegistrator())
            defaultPaintStylesValue.Add(New WindowsXPViewInfoRegistrator())
        End Sub
        Public Sub New()
        End Sub


        Public Default ReadOnly Property Item(ByVal index As Integer) As BaseViewInfoRegistrator
            Get
                Return TryCast(List(index), BaseViewInfoRegistrator)
            End Get
        End Property
        ''' <summary>
        ''' Searches in list order and returns the first registrator whose ViewName equals viewName,
        ''' or Nothing when none matches.
        ''' </summary>
        Public Default ReadOnly Property Item(ByVal viewName As String) As BaseViewInfoRegistrator
            Get
                For Each registrator As BaseViewInfoRegistrator In List
                    If registrator.ViewName = viewName Then
                        Return registrator
                    End If
                Next registrator
                Return Nothing
            End Get
        End Property
        ''' <summary>
        ''' Returns -1 for Nothing, and the existing index when an equal registrator is already
        ''' present. Otherwise any other registrator with the same ViewName is removed and the new
        ''' one is appended. For example, adding a second "WindowsXP" registrator replaces the first
        ''' and puts the new one in the last slot.
        ''' </summary>
        Public Overridable Function Add(ByVal info As BaseViewInfoRegistrator) As Integer
            If info Is Nothing Then
                Return -1
            End If
            Dim index As Integer = IndexOf(info)
            If index <> (-1) Then
                Return index
            End If
            Remove(info.ViewName)
            Return List.Add(info)
        End Function
        Public Overridable Sub Remove(ByVal info As BaseViewInfoRegistrator)
            List.Remove(info)
        End Sub
        ''' <summary>
        ''' Does nothing when no registrator has that name.
        ''' </summary>
        Public Overridable Sub Remove(ByVal viewName As String)
            Dim item As BaseViewInfoRegistrator = Me(viewName)
            If item IsNot Nothing Then
                Remove(item)
            End If
        End Sub
        Public Overridable Function IndexOf(ByVal info As BaseViewInfoRegistrator) As Integer
            Return List.IndexOf(info)
        End Function
        Public Overridable Function Contains(ByVal info As BaseViewInfoRegistrator) As Boolean
            Return List.Contains(info)
        End Function
        ''' <summary>
        ''' A registrator that is registered but has CanUse False yields the "Standard" entry
        ''' instead. That fallback is not itself checked with CanUse, and the result is Nothing if
        ''' "Standard" is absent.
        ''' </summary>
        Public Overridable Function GetView(ByVal viewName As String) As BaseViewInfoRegistrator
            Dim res As BaseViewInfoRegistrator = Me(viewName)
            If res IsNot Nothing AndAlso (Not res.CanUse) Then
                res = Nothing
            End If
            If res Is Nothing Then
                res = Me("Standard")
            End If
            Return res
        End Function
        Public Overridable Function GetView(ByVal lookAndFeel As UserLookAndFeel, ByVal viewName As String) As BaseViewInfoRegistrator
            ' Only the literal "Default" is remapped. Office2003 becomes "WindowsXP" when XP
            ' themes are enabled and "Standard" otherwise, and WindowsXP maps to "WindowsXP".
            ' Flat, Style3D and UltraFlat map to "Standard". Any other style leaves "Default",
            ' which GetView(viewName) resolves like any other name.
            If viewName = "Default" Then
                ' A Nothing look-and-feel falls back to the shared UserLookAndFeel.Default.
                If lookAndFeel Is Nothing Then
                    lookAndFeel = UserLookAndFeel.Default
                End If
                Select Case lookAndFeel.ActiveStyle
                    Case ActiveLookAndFeelStyle.Office2003
                        If DevExpress.Utils.WXPaint.WXPPainter.Default.ThemesEnabled Then
                            viewName = "WindowsXP"
                        Else
                            viewName = "Standard"
                        End If
                    Case DevExpress.LookAndFeel.ActiveLookAndFeelStyle.WindowsXP
                        viewName = "WindowsXP"
                    Case DevExpress.LookAndFeel.ActiveLookAndFeelStyle.Flat, _
                        DevExpress.LookAndFeel.ActiveLookAndFeelStyle.Style3D, _
                        DevExpress.LookAndFeel.ActiveLookAndFeelStyle.UltraFlat
                        viewName = "Standard"
                End Select
            End If
            Return GetView(viewName)
        End Function
    End Class
End Namespace
