' Stand-in part of the control vendor's Utilities (Infragistics.Win; the rest is stubs/Infragistics/Core.vb): a
' stable sort, caption text without its mnemonic ampersands, whether a control is on the active form, and the
' designer's inheritance attribute of a component. Written from the callers in Infragistics.
Imports System.ComponentModel

Namespace Infragistics.Win

    Partial Public NotInheritable Class Utilities

        ''' <summary>Sorts the items with the comparer, keeping equal items in their order (a merge sort).</summary>
        Public Shared Sub SortMerge(ByVal items As IList, ByVal comparer As IComparer)
            If items Is Nothing OrElse items.Count < 2 Then Return
            Dim source(items.Count - 1) As Object
            items.CopyTo(source, 0)
            Dim work(items.Count - 1) As Object
            MergeSort(source, work, 0, source.Length, comparer)
            For i As Integer = 0 To source.Length - 1
                items(i) = source(i)
            Next
        End Sub

        Private Shared Sub MergeSort(ByVal a As Object(), ByVal work As Object(), ByVal start As Integer, ByVal [end] As Integer, ByVal comparer As IComparer)
            If [end] - start < 2 Then Return
            Dim middle As Integer = (start + [end]) \ 2
            MergeSort(a, work, start, middle, comparer)
            MergeSort(a, work, middle, [end], comparer)
            Dim i As Integer = start
            Dim j As Integer = middle
            Dim k As Integer = start
            While i < middle OrElse j < [end]
                If j >= [end] OrElse (i < middle AndAlso comparer.Compare(a(i), a(j)) <= 0) Then
                    work(k) = a(i)
                    i += 1
                Else
                    work(k) = a(j)
                    j += 1
                End If
                k += 1
            End While
            Array.Copy(work, start, a, start, [end] - start)
        End Sub

        ''' <summary>The text without the ampersands that mark mnemonics ("&&" stays one ampersand).</summary>
        Public Shared Function StripMnemonics(ByVal text As String) As String
            If String.IsNullOrEmpty(text) Then Return text
            Dim sb As New System.Text.StringBuilder(text.Length)
            Dim i As Integer = 0
            While i < text.Length
                If text(i) = "&"c Then
                    If i + 1 < text.Length AndAlso text(i + 1) = "&"c Then
                        sb.Append("&"c)
                        i += 1
                    End If
                Else
                    sb.Append(text(i))
                End If
                i += 1
            End While
            Return sb.ToString()
        End Function

        ''' <summary>True when the control's form is the active form of the application.</summary>
        Public Shared Function IsControlOnActiveForm(ByVal control As Control) As Boolean
            If control Is Nothing Then Return False
            Dim form As Form = control.FindForm()
            If form Is Nothing Then Return False
            Dim active As Form = Form.ActiveForm
            Return active Is form OrElse (active IsNot Nothing AndAlso active.ActiveMdiChild Is form)
        End Function

        ''' <summary>The inheritance attribute the designer gives the component, or Nothing outside a designer.</summary>
        Public Shared Function GetInheritanceAttribute(ByVal component As IComponent) As InheritanceAttribute
            If component Is Nothing OrElse component.Site Is Nothing Then Return Nothing
            Return TryCast(TypeDescriptor.GetAttributes(component)(GetType(InheritanceAttribute)), InheritanceAttribute)
        End Function

        ''' <summary>Lets filter see the application's messages before they are dispatched.</summary>
        Public Shared Sub AddMessageFilter(ByVal filter As IMessageFilter)
            Application.AddMessageFilter(filter)
        End Sub

        Public Shared Sub RemoveMessageFilter(ByVal filter As IMessageFilter)
            Application.RemoveMessageFilter(filter)
        End Sub

        ''' <summary>The mouse buttons and modifier keys held, as named in a mouse message's wParam (MK_ flags), for tracing.</summary>
        Public Shared Function GetMouseButtonStateDescription(ByVal wParam As IntPtr) As String
            Dim flags As Integer = wParam.ToInt32()
            Dim parts As New System.Collections.Generic.List(Of String)()
            If (flags And &H1) <> 0 Then parts.Add("Left")
            If (flags And &H2) <> 0 Then parts.Add("Right")
            If (flags And &H4) <> 0 Then parts.Add("Shift")
            If (flags And &H8) <> 0 Then parts.Add("Control")
            If (flags And &H10) <> 0 Then parts.Add("Middle")
            If (flags And &H20) <> 0 Then parts.Add("XButton1")
            If (flags And &H40) <> 0 Then parts.Add("XButton2")
            If parts.Count = 0 Then Return "None"
            Return String.Join(", ", parts.ToArray())
        End Function

        Public Shared Function CreatePen(ByVal color As Color) As Pen
            Return New Pen(color)
        End Function

        Public Shared Function CreatePen(ByVal color As Color, ByVal width As Single) As Pen
            Return New Pen(color, width)
        End Function

        ''' <summary>A new, stopped Windows Forms timer.</summary>
        Public Shared Function CreateTimer() As Timer
            Return New Timer()
        End Function

        ''' <summary>The character after the first single ampersand of text (Chr(0): none).</summary>
        Public Shared Function GetFirstMnemonicChar(ByVal text As String) As Char
            If text Is Nothing Then Return Chr(0)
            Dim i As Integer = 0
            While i < text.Length - 1
                If text(i) = "&"c Then
                    If text(i + 1) <> "&"c Then Return text(i + 1)
                    i += 1
                End If
                i += 1
            End While
            Return Chr(0)
        End Function

        ''' <summary>The shortcut as the user reads it, e.g. "Ctrl+S".</summary>
        Public Shared Function GetLocalizedShortcutString(ByVal shortcut As Shortcut) As String
            If shortcut = Shortcut.None Then Return String.Empty
            Return TypeDescriptor.GetConverter(GetType(Keys)).ConvertToString(CType(shortcut, Keys))
        End Function

        ''' <summary>The shortcut a text such as "Ctrl+S" names (Shortcut.None when it names none).</summary>
        Public Shared Function ParseShortcutString(ByVal text As String) As Shortcut
            Try
                Dim keys As Keys = CType(TypeDescriptor.GetConverter(GetType(Keys)).ConvertFromString(text.Trim()), Keys)
                If [Enum].IsDefined(GetType(Shortcut), CInt(keys)) Then Return CType(CInt(keys), Shortcut)
            Catch ex As Exception
            End Try
            Return Shortcut.None
        End Function

        ''' <summary>True when the control's form is the active form, its MDI parent or owner, or one it owns.</summary>
        Public Shared Function IsActiveFormRelated(ByVal control As Control) As Boolean
            If control Is Nothing Then Return False
            Dim form As Form = control.FindForm()
            Dim active As Form = Form.ActiveForm
            If form Is Nothing OrElse active Is Nothing Then Return False
            If form Is active OrElse form.MdiParent Is active OrElse form.Owner Is active OrElse active.Owner Is form Then Return True
            Return active.IsMdiContainer AndAlso active.ActiveMdiChild Is form
        End Function
    End Class

End Namespace
