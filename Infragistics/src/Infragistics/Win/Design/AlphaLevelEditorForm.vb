#If Not WEBCONTROL Then

Namespace Infragistics.Win.Design

    ''' <summary>
    ''' Alpha Level Editor Form.
    ''' </summary>
    Friend Class AlphaLevelEditorForm


#Region "Alpha Editor Form Events"

        ''' <summary>
        ''' Carries the slider value, which the designer range keeps within 0–255.
        ''' </summary>
        Friend Class AlphaLevelChangedEventArgs
            Inherits EventArgs
            Private alphaLevelValue As Short
            Friend Sub New(ByVal alphaLevel As Short)
                Me.alphaLevelValue = alphaLevel
            End Sub

            Friend ReadOnly Property AlphaLevel() As Short
                Get
                    Return Me.alphaLevelValue
                End Get
            End Property
        End Class

        Friend Delegate Sub OnAlphaLevelChangedEventHandler(ByVal sender As Object, ByVal e As AlphaLevelChangedEventArgs)
        Friend Event OnAlphaLevelChanged As OnAlphaLevelChangedEventHandler

#End Region ' Alpha Editor Form Events

        ''' <summary>
        ''' TrackBar.Value throws outside 0–255. No listener can be attached yet, so this assignment
        ''' raises no OnAlphaLevelChanged.
        ''' </summary>
        Friend Sub New(ByVal alphaLevel As Integer)
            MyBase.New()

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            Me.trackBar1.Value = alphaLevel
        End Sub

        ''' <summary>
        ''' Event handler for TrackBar.Scroll
        ''' </summary>
        ''' <param name="sender">The object which fired the event.</param>
        ''' <param name="e">An EventArgs that contains the event data.</param>
        Private Sub trackBar1_Scroll(ByVal sender As Object, ByVal e As EventArgs)
            ' A user drag raises both Scroll and ValueChanged, so listeners may receive the same
            ' level twice.
            Me.ProcessValueChanged()

        End Sub ' trackBar1_Scroll

        ''' <summary>
        ''' Event handler for TrackBar.ValueChanged
        ''' </summary>
        ''' <param name="sender">The object which fired the event.</param>
        ''' <param name="e">An EventArgs that contains the event data.</param>
        Private Sub trackBar1_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Me.ProcessValueChanged()
        End Sub

        ''' <summary>
        ''' Event handler to preview the cell that would simulate color + alpha.
        ''' </summary>
        ''' <param name="sender">The object which fired the event.</param>
        ''' <param name="e">An PaintEventArgs that contains the event data.</param>
        Private Sub lblPreviewDest_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
            AlphaLevelEditorForm.PaintAlphaPreview(CShort(Me.trackBar1.Value), e.Graphics, e.ClipRectangle, 10)

        End Sub ' lblPreviewDest_Paint

        ''' <summary>
        ''' A method to notify any event listeners that the Value has changed.
        ''' </summary>
        Private Sub ProcessValueChanged()
            ' The notification and the preview refresh both happen only when the event has a
            ' subscriber.
            If Not Me.OnAlphaLevelChangedEvent Is Nothing Then
                Dim args As New AlphaLevelChangedEventArgs(CShort(Me.trackBar1.Value))
                RaiseEvent OnAlphaLevelChanged(Me, args)
                Me.lblPreviewDest.Refresh()
            End If

        End Sub ' ProcessValueChanged

        ''' <summary>
        ''' Draws a swatch. The whole rectangle is filled with the Control colour. An offscreen copy
        ''' is drawn with a Highlight inner block and the level as centred text, then alpha-blended
        ''' back at that level. The level sits in bits 16–23 of the blend value, so 128 gives
        ''' &amp;H800000. Level 0 is sent as &amp;HFF0000, the same as 255, so it previews fully
        ''' opaque. The level must stay within 0–255 or it spills into the next byte.
        ''' </summary>
        Friend Shared Sub PaintAlphaPreview(ByVal alphaLevel As Short, ByVal graphics As Graphics, ByVal rectToPaint As Rectangle, ByVal innerRectDelta As Integer)
            ' Called by the AlphaLevelEditor.

            Dim hDCCompatible As IntPtr = IntPtr.Zero
            Dim hDCTemp As IntPtr = IntPtr.Zero
            Dim graphicsCompatible As Graphics = Nothing
            Dim hBmpCompatible As IntPtr = IntPtr.Zero
            Dim hBmpResult As IntPtr = IntPtr.Zero
            Dim rectGetsAdjustedFrmClient As Rectangle = rectToPaint
            Dim rectAdjusted As Rectangle = rectGetsAdjustedFrmClient
            ' A negative inflate shrinks each side; a 60×37 rectangle with a delta of 10 becomes
            ' 40×17, the block that is highlighted and framed.
            rectAdjusted.Inflate(-innerRectDelta, -innerRectDelta)

            Try

                ' Assert our security permission to UnmanagedCode.
                Dim perm As New System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)
                perm.Assert()

                ' Fill in the destination rectangle...
                graphics.FillRectangle(SystemBrushes.Control, rectGetsAdjustedFrmClient)

                ' Create a temporary DC and an associated temporary bitmap in that DC.
                hDCTemp = graphics.GetHdc()
                hDCCompatible = NativeWindowMethods.CreateCompatibleDC(IntPtr.Zero)
                If hDCCompatible <> IntPtr.Zero Then

                    ' The bitmap is made compatible with the target DC rather than the new memory
                    ' DC, whose default bitmap is monochrome. This keeps the target's colour
                    ' format.
                    hBmpCompatible = NativeWindowMethods.CreateCompatibleBitmap(hDCTemp, rectGetsAdjustedFrmClient.Width, rectGetsAdjustedFrmClient.Height)

                    If (hBmpCompatible <> IntPtr.Zero) Then
                        ' The displaced bitmap is kept so it can be reselected before DeleteDC. A
                        ' bitmap still selected into a DC must not be deleted.
                        hBmpResult = NativeWindowMethods.SelectObject(hDCCompatible, hBmpCompatible)
                        graphicsCompatible = System.Drawing.Graphics.FromHdcInternal(hDCCompatible)
                        If Not graphicsCompatible Is Nothing Then
                            graphicsCompatible.FillRectangle(SystemBrushes.Control, 0, 0, rectGetsAdjustedFrmClient.Width, rectGetsAdjustedFrmClient.Height)

                            ' Fill in the text portion.  
                            graphicsCompatible.FillRectangle(SystemBrushes.Highlight, rectAdjusted.Left - rectGetsAdjustedFrmClient.Left, rectAdjusted.Top - rectGetsAdjustedFrmClient.Top, rectAdjusted.Width, rectAdjusted.Height)
                            Dim font As New Font("Tahoma", 10, FontStyle.Bold)

                            Dim size As Size = DrawUtility.MeasureString( _
                                graphicsCompatible, _
                                alphaLevel.ToString(), _
                                font).ToSize()

                            DrawUtility.DrawString( _
                                graphicsCompatible, _
                                alphaLevel.ToString(), _
                                font, _
                                TryCast(SystemBrushes.HighlightText, SolidBrush), _
                                CSng((rectGetsAdjustedFrmClient.Width - size.Width) \ 2), _
                                CSng((rectGetsAdjustedFrmClient.Height - size.Height) \ 2))

                            ' Flush pushes pending GDI+ drawing into the memory bitmap before GDI
                            ' reads it in AlphaBlend.
                            graphicsCompatible.Flush()
                            font.Dispose()
                        End If
                    End If
                End If

                ' Work out what our transparency constant is.
                Dim transparency As Integer = If(alphaLevel = 0, &HFF0000, alphaLevel * &H10000)  ' &HFF0000 = 11111111 00000000 00000000

                ' Now alpha-blend the in-memory image with our back buffer in the screen DC.
                NativeWindowMethods.AlphaBlend(hDCTemp, _
                    rectGetsAdjustedFrmClient.Left, _
                    rectGetsAdjustedFrmClient.Top, _
                    rectGetsAdjustedFrmClient.Width, _
                    rectGetsAdjustedFrmClient.Height, _
                    hDCCompatible, _
                    0, _
                    0, _
                    rectGetsAdjustedFrmClient.Width, _
                    rectGetsAdjustedFrmClient.Height, _
                    transparency)

                System.Security.CodeAccessPermission.RevertAssert()

            Finally

                ' Return Dest.
                If hDCTemp <> IntPtr.Zero Then
                    ' The HDC must be released before this Graphics is drawn on again.
                    ' DrawRectangle below would fail while the HDC is still held.
                    graphics.ReleaseHdc(hDCTemp)
                End If
                ' The frame is drawn directly on the target after the blend, so it is never faded.
                graphics.DrawRectangle(SystemPens.WindowFrame, rectAdjusted)

                ' Cleanup order matters. First dispose the Graphics over the memory DC, then
                ' reselect the original bitmap and delete the DC, and only then delete the bitmap.
                If Not graphicsCompatible Is Nothing Then
                    graphicsCompatible.Dispose()
                    graphicsCompatible = Nothing
                End If

                If hDCCompatible <> IntPtr.Zero Then
                    If hBmpResult <> IntPtr.Zero Then
                        NativeWindowMethods.SelectObject(hDCCompatible, hBmpResult)
                    End If
                    NativeWindowMethods.DeleteDC(hDCCompatible)
                    hDCCompatible = IntPtr.Zero
                End If
                If hBmpCompatible <> IntPtr.Zero Then
                    NativeWindowMethods.DeleteObject(hBmpCompatible)
                    hBmpCompatible = IntPtr.Zero
                End If
            End Try
        End Sub


    End Class

End Namespace

#End If
