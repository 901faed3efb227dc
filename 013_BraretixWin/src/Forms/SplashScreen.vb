' Displays BackgroundImage as a window with per-pixel transparency. CreateParams makes the window
' layered when its handle is created, and OnLoad sizes and centres the form to the image.
' UpdateFormDisplay then hands the image to UpdateLayeredWindow, and OnPaint repeats that push in
' place of normal drawing. Without a BackgroundImage nothing is pushed, and close requests with
' reason UserClosing are cancelled.
Namespace Forms
Public Class SplashScreen

    Private Class API
        Public Const AC_SRC_OVER As Byte = &H0
        Public Const AC_SRC_ALPHA As Byte = &H1
        Public Const ULW_ALPHA As Int32 = &H2
        Public Const WS_EX_LAYERED As Int32 = &H80000

        ''' <summary>
        ''' Mirrors the native four-byte blend descriptor field for field; Pack 1 keeps it free of
        ''' padding.
        ''' </summary>
        <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
        Public Structure BLENDFUNCTION
            Public BlendOp As Byte
            Public BlendFlags As Byte
            Public SourceConstantAlpha As Byte
            Public AlphaFormat As Byte
        End Structure

        ''' <summary>
        ''' Point and Size are each two Int32 values, so passing them ByRef hands the native call
        ''' the POINT and SIZE pointers it expects.
        ''' </summary>
        <System.Runtime.InteropServices.DllImport("user32.dll", SetLastError:=True)> _
        Public Shared Function UpdateLayeredWindow(ByVal hwnd As IntPtr, _
                                                   ByVal hdcDst As IntPtr, _
                                                   ByRef pptDst As Point, _
                                                   ByRef psize As Size, _
                                                   ByVal hdcSrc As IntPtr, _
                                                   ByRef pprSrc As Point, _
                                                   ByVal crKey As Int32, _
                                                   ByRef pblend As BLENDFUNCTION, _
                                                   ByVal dwFlags As Int32) As Boolean
        End Function

        <System.Runtime.InteropServices.DllImport("user32.dll", SetLastError:=True)> _
        Public Shared Function GetDC(ByVal hWnd As IntPtr) As IntPtr
        End Function

        <System.Runtime.InteropServices.DllImport("gdi32.dll", SetLastError:=True)> _
        Public Shared Function CreateCompatibleDC(ByVal hDC As IntPtr) As IntPtr
        End Function

        <System.Runtime.InteropServices.DllImport("user32.dll")> _
        Public Shared Function ReleaseDC(ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As Integer
        End Function

        <System.Runtime.InteropServices.DllImport("gdi32.dll", SetLastError:=True)> _
        Public Shared Function DeleteDC(ByVal hdc As IntPtr) As Boolean
        End Function

        <System.Runtime.InteropServices.DllImport("gdi32.dll")> _
        Public Shared Function SelectObject(ByVal hDC As IntPtr, ByVal hObject As IntPtr) As IntPtr
        End Function

        <System.Runtime.InteropServices.DllImport("gdi32.dll", SetLastError:=True)> _
        Public Shared Function DeleteObject(ByVal hObject As IntPtr) As Boolean
        End Function
    End Class

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        MyBase.OnLoad(e)
        'Verifie la propriété BackgroundImage avant de commencer
        If (Not BackgroundImage Is Nothing) Then
            'Configure le form pour s'adapter à la taille de l'image
            Me.Size = Me.BackgroundImage.Size
            ' Size is set first so centring uses the image's dimensions, and UpdateFormDisplay
            ' runs after centring because it places the window at the current Left and Top.
            Me.CenterToScreen()
            UpdateFormDisplay()
        End If
    End Sub

    Protected Overrides Sub OnShown(ByVal e As System.EventArgs)

        'Cela permet de bien s'ouvrir même dans le cas où la form appelante no.
        'Request focus.
        Me.BringToFront()
        MyBase.OnShown(e)
    End Sub

    ''' <summary>
    ''' The base OnPaint is not called, because a layered window updated this way shows the bitmap
    ''' given to UpdateLayeredWindow, not what is drawn through Graphics.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        'Verifie la propriété BackgroundImage avant de commencer
        If (Not BackgroundImage Is Nothing) Then
            'Redessine la fenetre pour refléter les changements visuels
            UpdateFormDisplay()
        End If
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)
        MyBase.OnFormClosing(e)

        'ignore le bouton de la fenetre
        If (e.CloseReason = CloseReason.UserClosing) Then
            ' Only UserClosing is cancelled; other reasons, such as application exit or Windows
            ' shutdown, still close the form.
            e.Cancel = True
        End If
    End Sub

    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim baseParams As CreateParams = MyBase.CreateParams
            baseParams.ExStyle = baseParams.ExStyle Or API.WS_EX_LAYERED
            Return baseParams
        End Get
    End Property

    ''' <summary>
    ''' Copies BackgroundImage into a GDI bitmap selected into a memory DC compatible with the
    ''' screen, then lets UpdateLayeredWindow compose it at the form's position. Any exception is
    ''' swallowed, so a failed update is silent.
    ''' </summary>
    Private Sub UpdateFormDisplay()
        Try
        Dim screenDC As IntPtr = API.GetDC(IntPtr.Zero)
        Dim memDC As IntPtr = API.CreateCompatibleDC(screenDC)

        Dim hBitmap As IntPtr = IntPtr.Zero
        Dim hOldBitmap As IntPtr = IntPtr.Zero
            Dim bitmap As New Bitmap(BackgroundImage)
            hBitmap = bitmap.GetHbitmap(Color.FromArgb(0))
            hOldBitmap = API.SelectObject(memDC, hBitmap)

            Dim sizeSplash As Size = bitmap.Size
            Dim pointSource As New Point(0, 0)
            Dim topPos As New Point(Left, Top)
            Dim alphaBlender As New API.BLENDFUNCTION()

            alphaBlender.BlendOp = API.AC_SRC_OVER
            alphaBlender.BlendFlags = 0
            ' A constant alpha of 255 applies no extra fade, and AC_SRC_ALPHA makes the bitmap's
            ' own alpha channel decide each pixel's transparency.
            alphaBlender.SourceConstantAlpha = 255
            alphaBlender.AlphaFormat = API.AC_SRC_ALPHA

            ' Source point 0,0 and the bitmap's size copy the whole image. crKey is ignored
            ' because ULW_ALPHA is passed without a colour-key flag, and the Boolean result is not
            ' checked.
            API.UpdateLayeredWindow(Handle, screenDC, topPos, sizeSplash, memDC, pointSource, 0, alphaBlender, API.ULW_ALPHA)

            bitmap.Dispose()
            ' GetDC was called with a null window, so the screen DC is released with a null window
            ' too.
            API.ReleaseDC(IntPtr.Zero, screenDC)

            If (hBitmap <> IntPtr.Zero) Then
                ' The previous bitmap goes back into the memory DC before hBitmap is deleted,
                ' since a bitmap still selected into a DC should not be deleted; the DC itself is
                ' deleted last.
                API.SelectObject(memDC, hOldBitmap)
                API.DeleteObject(hBitmap)
            End If

            API.DeleteDC(memDC)
        Catch ex As Exception
            ' Do nothing, only prevent an exception.
        End Try
    End Sub

End Class
End Namespace
