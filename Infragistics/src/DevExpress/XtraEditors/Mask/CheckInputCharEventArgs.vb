Imports System.ComponentModel

Namespace DevExpress.XtraEditors.Mask
    ''' <summary>
    ''' Previews the text a masked box would hold after a typed character. Cancel starts out False,
    ''' so a handler must set it to reject the character.
    ''' </summary>
    Public Class CheckInputCharEventArgs
        Inherits CancelEventArgs

        Private _oldText, _newText As String
        Private start, length As Integer
        Private _newChar As Char

        Public ReadOnly Property OldText() As String
            Get
                Return Me._oldText
            End Get
        End Property

        Public ReadOnly Property NewText() As String
            Get
                Return Me._newText
            End Get
        End Property
        ' Summary:
        '     Gets the start position of selected text inside a masked textbox.
        '
        ' Returns:
        '     An System.Int32 value, representing the start position.
        Public ReadOnly Property SelectionStart() As Integer
            Get
                Return Me.start
            End Get
        End Property
        ' Summary:
        '     Gets the length of the selected text inside a masked textbox.
        '
        ' Returns:
        '     An System.Int32 value, representing the selection length.
        Public ReadOnly Property SelectionLength() As Integer
            Get
                Return Me.length
            End Get
        End Property
        ' Summary:
        '     Gets the source character.
        '
        ' Returns:
        '     A System.Char value, representing the source character.
        Public ReadOnly Property NewChar() As Char
            Get
                Return Me._newChar
            End Get
        End Property

        ' Summary:
        '     Initializes a new instance of the DevExpress.XtraEditors.Mask.CheckInputCharEventArgs
        '     class.
        '
        ' Parameters:
        '   newChar:
        '     A System.Char value, representing the source character.
        '
        '   selectionStart:
        '     An System.Int32 value, representing the start position of selected text in the
        '     masked textbox.
        '
        '   selectionLength:
        '     An System.Int32 value, representing the selection length.
        '
        '   text:
        '     A System.String, representing the masked textbox's text.
        Public Sub New(ByVal newChar As Char, ByVal selectionStart As Integer, ByVal selectionLength As Integer, ByVal text As String)
            Me._newChar = newChar
            Me.start = selectionStart
            Me.length = selectionLength
            Me._oldText = text
            ' Control characters, Backspace included, leave NewText equal to the old text.
            If Not Char.IsControl(newChar) AndAlso newChar <> ControlChars.Back Then
                ' The character replaces the selection. For example, text "abcd" with start 1,
                ' length 2 and 'X' gives "aXd". Text must not be Nothing, and start plus length
                ' must not exceed its length, or Substring throws ArgumentOutOfRangeException.
                Me._newText = text.Substring(0, selectionStart) & newChar.ToString() & text.Substring(selectionStart + selectionLength)
            Else
                Me._newText = text
            End If
            Cancel = False
        End Sub
    End Class
End Namespace
