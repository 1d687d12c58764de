Namespace Infragistics.Win.UltraWinEditors

    Partial Public Class UltraCheckEditor

        ''' <summary> 
        ''' Required designer variable
        ''' </summary>
        Private components As System.ComponentModel.Container = Nothing

        ''' <summary>
        ''' Disposes of the object.
        ''' </summary>
        ''' <param name="disposing"></param>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Me.components IsNot Nothing Then
                    Me.components.Dispose()
                End If
            End If

            If Me.m_checkEditor IsNot Nothing Then
                ' Unhook from the events.
                ' 
                RemoveHandler Me.m_checkEditor.BeforeCheckStateChanged, AddressOf Me.CheckEditor_BeforeCheckChanged
                RemoveHandler Me.m_checkEditor.AfterCheckStateChanged, AddressOf Me.CheckEditor_AfterCheckChanged
                RemoveHandler Me.m_checkEditor.ValidateCheckState, AddressOf Me.CheckEditor_ValidateCheckState

                ' Also unhook from the BeforeEnterEditMode and AfterEnterEditMode events.
                ' 
                RemoveHandler Me.m_checkEditor.BeforeEnterEditMode, AddressOf Me.CheckEditor_BeforeEnterEditMode
                RemoveHandler Me.m_checkEditor.AfterEnterEditMode, AddressOf Me.CheckEditor_AfterEnterEditMode

                RemoveHandler Me.m_checkEditor.SubObjectPropChanged, AddressOf Me.CheckEditor_OnSubObjectPropChange

                Me.m_checkEditor.Dispose()
                Me.m_checkEditor = Nothing
            End If

            If Me.providedEditor IsNot Nothing Then
                Me.providedEditor.Dispose()
                Me.providedEditor = Nothing
            End If

            If Me.mainElement IsNot Nothing Then
                Me.mainElement.Dispose()
                Me.mainElement = Nothing
            End If

            MyBase.Dispose(disposing)
        End Sub

        ' Added designed object from toolbox code
        ' 
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
        End Sub

    End Class

End Namespace
