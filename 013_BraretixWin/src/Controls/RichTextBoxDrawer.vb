Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Namespace Controls

    ''' <summary>
    ''' Original idea from -- http://www.codeproject.com/Articles/25642/RichTextBoxDrawer
    ''' </summary>
    ''' <remarks></remarks>
    Public Class RichTextBoxDrawer
        Inherits RichTextBox

        ''' <summary>
        ''' One hidden instance shared by every DrawRtfText call, created on first use. Its window
        ''' belongs to the thread that first creates its handle.
        ''' </summary>
        Private Shared m_Drawer As RichTextBoxDrawer
        ''' <summary>
        ''' Determine parameters for created rich text box: use msftedit.dll.
        ''' </summary>
        ''' <value><see cref="CreateParams"/>.</value>
        Protected Overrides ReadOnly Property CreateParams() As Windows.Forms.CreateParams
            Get
                Dim cp As Windows.Forms.CreateParams = MyBase.CreateParams
                ' The library must be loaded before the window is created so that the RICHEDIT50W
                ' class is registered. If loading fails, the base class name is kept. Each read
                ' raises the module's load count.
                Dim msftedit As IntPtr = SafeNativeMethods.LoadLibrary("msftedit.dll")

                ' Replace the class name with msftedit.dll's class name
                If msftedit <> IntPtr.Zero Then
                    cp.ClassName = "RICHEDIT50W"
                End If
                Return cp
            End Get
        End Property
        ''' <summary>
        ''' Draw Rich Text Format (RTF) content, with an initial layoutarea that represents margins.
        ''' </summary>
        ''' <param name="graphics"></param>
        ''' <param name="rtf"></param>
        ''' <param name="layoutArea"></param>
        ''' <param name="systemDpi"></param>
        ''' <param name="font"></param>
        ''' <param name="forecolor"></param>
        ''' <remarks></remarks>
        Public Shared Sub DrawRtfText(ByVal graphics As System.Drawing.Graphics, ByVal rtf As String, ByVal layoutArea As RectangleF, ByVal systemDpi As PointF, ByVal font As Font, ByVal forecolor As Color)
            If m_Drawer Is Nothing Then
                m_Drawer = New RichTextBoxDrawer()
            End If

            Try
                ' The Rtf setter throws on text that is not RTF. Such text is then shown as plain
                ' text in the given font and color; valid RTF keeps its own formatting.
                m_Drawer.Rtf = rtf
            Catch ex As Exception
                ResetDefault(font, forecolor)
                m_Drawer.Text = rtf
            End Try

            m_Drawer.Draw(graphics, layoutArea, systemDpi)
        End Sub

        Private Shared Sub ResetDefault(ByVal font As Font, ByVal forecolor As Color)
            ' Any failure while resetting is ignored, and drawing goes on with whatever state the
            ' control has.
            Try
                m_Drawer.Font = font
                m_Drawer.ForeColor = forecolor
                m_Drawer.Rtf = ""
            Catch ex As Exception
            End Try
        End Sub

        Public Sub Draw(ByVal g As System.Drawing.Graphics, ByVal bounds As RectangleF, ByVal systemDpi As PointF)
            Dim offset As PointF = bounds.Location
            ' Height is enlarged by 1.5 so that text running past the bounds still renders, and
            ' the clip later trims it. Example: 200×100 becomes 200×150.
            Dim metaSize As New SizeF(bounds.Width, bounds.Height * 1.5)
            Dim printArea As New RectangleF(offset, metaSize)

            ' Example: at 96 dpi both components become 1.8.
            Dim dpi As PointF = New PointF(0.01875F * systemDpi.X, 0.01875F * systemDpi.Y)
            ' Example: 200 pixels at 96 dpi gives 200 × 2540 / 96 ≈ 5291.67 hundredths of a
            ' millimetre.
            Dim hires As SizeF = DpiToHiMetric(printArea.Size, systemDpi)

            Dim dc As IntPtr = g.GetHdc()
            Dim factor As PointF = GetMetaFactor(dc, dpi)

            Using metafile As New Metafile(dc, New RectangleF(0F, 0F, hires.Width * dpi.X, hires.Height * dpi.Y))
                ' The reference DC is needed only while the metafile is constructed. It is
                ' released before g is drawn on, since a Graphics cannot be used while its HDC is
                ' held.
                g.ReleaseHdc(dc)
                ' MyBase.Handle creates the control's window if it does not exist yet.
                DrawMetaFile(metafile, hires, MyBase.Handle)
                DrawMetafileOnGivenSurface(g, factor, metafile, printArea, bounds)
            End Using
        End Sub

        Private Sub DrawMetafileOnGivenSurface(ByVal g As System.Drawing.Graphics, ByVal factor As PointF, ByVal metafile As Metafile, ByVal layoutArea As RectangleF, ByVal bounds As RectangleF)
            Using clip As New Region(bounds)
                Dim gState As GraphicsState = g.Save()
                Dim old As Region = g.Clip
                ' The location is divided by the factor because ScaleTransform multiplies it back.
                ' With factor 2 a left edge of 50 becomes 25 and is drawn at 50.
                Dim offset As New PointF(layoutArea.Left / factor.X, layoutArea.Top / factor.Y)
                layoutArea.Location = offset
                ' Set before ScaleTransform so the clip stays in unscaled coordinates, matching
                ' bounds.
                g.Clip = clip
                'get diff between layout area and bounds' left corner
                g.ScaleTransform(factor.X, factor.Y)
                g.DrawImage(metafile, layoutArea)
                g.Restore(gState)
                g.Clip = old
                old.Dispose()
            End Using
        End Sub

        Private Function GetMetaFactor(ByVal hdc As IntPtr, ByVal initfactor As PointF) As PointF
            ' Example: 1.8 × 25.4 = 45.72.
            initfactor.X *= 25.4F
            initfactor.Y *= 25.4F

            Dim hmmx As Integer = SafeNativeMethods.GetDeviceCaps(hdc, SafeNativeMethods.DeviceCap.HORZSIZE)
            Dim hmmy As Integer = SafeNativeMethods.GetDeviceCaps(hdc, SafeNativeMethods.DeviceCap.VERTSIZE)
            Dim pixelx As Integer = SafeNativeMethods.GetDeviceCaps(hdc, SafeNativeMethods.DeviceCap.HORZRES)
            Dim pixely As Integer = SafeNativeMethods.GetDeviceCaps(hdc, SafeNativeMethods.DeviceCap.VERTRES)
            Dim dpix As Integer = SafeNativeMethods.GetDeviceCaps(hdc, SafeNativeMethods.DeviceCap.LOGPIXELSX)
            Dim dpiy As Integer = SafeNativeMethods.GetDeviceCaps(hdc, SafeNativeMethods.DeviceCap.LOGPIXELSY)

            ' Example: 1920 pixels, 508 mm, 96 dpi gives 45.72 × 1920 / (508 × 96) = 1.8. A device
            ' reporting 0 mm or 0 dpi gives Infinity here, because this is Single division and
            ' throws no exception.
            Dim result As New PointF(initfactor.X * pixelx / (hmmx * dpix), initfactor.Y * pixely / (hmmy * dpiy))
            Return result
        End Function

        Private Sub DrawMetaFile(ByVal metafile As Metafile, ByVal metaSize As SizeF, ByVal rtfhandle As IntPtr)
            Dim fmt As New SafeNativeMethods.FORMATRANGE()
            ' Draw the drawing surface
            Using metaGraphics As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(metafile)
                metaGraphics.SmoothingMode = SmoothingMode.AntiAlias
                Dim hdc As IntPtr = metaGraphics.GetHdc()
                Dim newlParam As IntPtr
                Dim area As New SafeNativeMethods.RECT()
                area.Left = 0
                area.Top = 0
                'Draws the RichEditControl's text with the printer in the drawing surface
                area.Right = CInt(Math.Truncate((1440 * metaSize.Width + 1270) / 2540))
                area.Bottom = CInt(Math.Truncate((1440 * metaSize.Height + 1270) / 2540))
                ' cpMax -1 formats the whole text in one pass. Nothing is paginated, and text that
                ' does not fit the area is not drawn.
                fmt.chrg.cpMax = -1
                fmt.chrg.cpMin = 0
                fmt.hdc = hdc
                fmt.hdcTarget = hdc
                fmt.rc = area
                fmt.rcPage = area
                Dim wParam As IntPtr = IntPtr.Zero
                ' A non-zero wParam renders and does not only measure.
                wParam = CType(1, IntPtr)

                newlParam = IntPtr.Zero
                newlParam = Marshal.AllocCoTaskMem(Marshal.SizeOf(fmt))
                Marshal.StructureToPtr(fmt, newlParam, False)

                SafeNativeMethods.SendMessage(rtfhandle, SafeNativeMethods.EM_FORMATRANGE, wParam, newlParam)
                ' A null lParam frees the formatting information the control cached during the
                ' previous EM_FORMATRANGE.
                SafeNativeMethods.SendMessage(rtfhandle, SafeNativeMethods.EM_FORMATRANGE, wParam, IntPtr.Zero)
                ' Freed only after both sends, since the control reads the structure during the
                ' first one.
                Marshal.FreeCoTaskMem(newlParam)
                'You must call ReleaseHdc for every call to the GetHdc method of the Graphics class
                metaGraphics.ReleaseHdc(hdc)
            End Using
        End Sub

        Private Function DpiToHiMetric(ByVal bounds As SizeF, ByVal systemDpi As PointF) As SizeF
            ' Example: 96 pixels at 96 dpi gives 2540, one inch in hundredths of a millimetre.
            Dim result As New SizeF(bounds.Width * 2540 / systemDpi.X, bounds.Height * 2540 / systemDpi.Y)
            Return result
        End Function

#Region "Declarations for memory management, graphics API's and Window messaging."
        Private NotInheritable Class SafeNativeMethods
            Private Sub New()
            End Sub

            ''' <summary>
            ''' Structures default to sequential layout, so the fields marshal in this order, as the
            ''' native RECT expects.
            ''' </summary>
            Public Structure RECT
                Public Left As Integer
                Public Top As Integer
                Public Right As Integer
                Public Bottom As Integer

                Public Overrides Function ToString() As String
                    Return New Rectangle(Left, Top, Right - Left, Bottom - Top).ToString()
                End Function
            End Structure

            <DllImport("USER32.dll")> _
            Public Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wp As IntPtr, ByVal lp As IntPtr) As IntPtr
            End Function

            Public Structure CHARRANGE
                Public cpMin As Integer
                Public cpMax As Integer
            End Structure

            Public Structure FORMATRANGE
                Public hdc As IntPtr
                Public hdcTarget As IntPtr
                Public rc As RECT
                Public rcPage As RECT
                Public chrg As CHARRANGE
            End Structure

            Public Enum DeviceCap As Integer
                ''' <summary>
                '''Device driver version
                ''' </summary>
                DRIVERVERSION = 0
                ''' <summary>
                '''Device classification
                ''' </summary>
                TECHNOLOGY = 2
                ''' <summary>
                '''Horizontal size in millimeters
                ''' </summary>
                HORZSIZE = 4
                ''' <summary>
                '''Vertical size in millimeters
                ''' </summary>
                VERTSIZE = 6
                ''' <summary>
                '''Horizontal width in pixels
                ''' </summary>
                HORZRES = 8
                ''' <summary>
                '''Vertical height in pixels
                ''' </summary>
                VERTRES = 10
                ''' <summary>
                '''Number of bits per pixel
                ''' </summary>
                BITSPIXEL = 12
                ''' <summary>
                '''Number of planes
                ''' </summary>
                PLANES = 14
                ''' <summary>
                '''Number of brushes the device has
                ''' </summary>
                NUMBRUSHES = 16
                ''' <summary>
                '''Number of pens the device has
                ''' </summary>
                NUMPENS = 18
                ''' <summary>
                '''Number of markers the device has
                ''' </summary>
                NUMMARKERS = 20
                ''' <summary>
                '''Number of fonts the device has
                ''' </summary>
                NUMFONTS = 22
                ''' <summary>
                '''Number of colors the device supports
                ''' </summary>
                NUMCOLORS = 24
                ''' <summary>
                '''Size required for device descriptor
                ''' </summary>
                PDEVICESIZE = 26
                ''' <summary>
                '''Curve capabilities
                ''' </summary>
                CURVECAPS = 28
                ''' <summary>
                '''Line capabilities
                ''' </summary>
                LINECAPS = 30
                ''' <summary>
                '''Polygonal capabilities
                ''' </summary>
                POLYGONALCAPS = 32
                ''' <summary>
                '''Text capabilities
                ''' </summary>
                TEXTCAPS = 34
                ''' <summary>
                '''Clipping capabilities
                ''' </summary>
                CLIPCAPS = 36
                ''' <summary>
                '''Bitblt capabilities
                ''' </summary>
                RASTERCAPS = 38
                ''' <summary>
                '''Length of the X leg
                ''' </summary>
                ASPECTX = 40
                ''' <summary>
                '''Length of the Y leg
                ''' </summary>
                ASPECTY = 42
                ''' <summary>
                '''Length of the hypotenuse
                ''' </summary>
                ASPECTXY = 44
                ''' <summary>
                '''Shading and blending capabilities
                ''' </summary>
                SHADEBLENDCAPS = 45
                ''' <summary>
                '''Logical pixels inch in X
                ''' </summary>
                LOGPIXELSX = 88
                ''' <summary>
                '''Logical pixels inch in Y
                ''' </summary>
                LOGPIXELSY = 90
                ''' <summary>
                '''Number of entries in physical palette
                ''' </summary>
                SIZEPALETTE = 104
                ''' <summary>
                '''Number of reserved entries in palette
                ''' </summary>
                NUMRESERVED = 106
                ''' <summary>
                '''Actual color resolution
                ''' </summary>
                COLORRES = 108
                ' Printing related DeviceCaps. These replace the appropriate Escapes
                ''' <summary>
                '''Physical Width in device units
                ''' </summary>
                PHYSICALWIDTH = 110
                ''' <summary>
                '''Physical Height in device units
                ''' </summary>
                PHYSICALHEIGHT = 111
                ''' <summary>
                '''Physical Printable Area x margin
                ''' </summary>
                PHYSICALOFFSETX = 112
                ''' <summary>
                '''Physical Printable Area y margin
                ''' </summary>
                PHYSICALOFFSETY = 113
                ''' <summary>
                '''Scaling factor x
                ''' </summary>
                SCALINGFACTORX = 114
                ''' <summary>
                '''Scaling factor y
                ''' </summary>
                SCALINGFACTORY = 115
                ''' <summary>
                '''Current vertical refresh rate of the display device (for displays only) in Hz
                ''' </summary>
                VREFRESH = 116
                ''' <summary>
                '''Vertical height of entire desktop in pixels
                ''' </summary>
                DESKTOPVERTRES = 117
                ''' <summary>
                '''Horizontal width of entire desktop in pixels
                ''' </summary>
                DESKTOPHORZRES = 118
                ''' <summary>
                '''Preferred blt alignment
                ''' </summary>
                BLTALIGNMENT = 119
            End Enum

            <DllImport("gdi32.dll")> _
            Public Shared Function GetDeviceCaps(ByVal hdc As IntPtr, ByVal nIndex As DeviceCap) As Integer
            End Function

            Public Structure PARAFORMAT2
                Public cbSize As Integer
                Public dwMask As UInteger
                Public wNumbering As Short
                Public wReserved As Short
                Public dxStartIndent As Integer
                Public dxRightIndent As Integer
                Public dxOffset As Integer
                Public wAlignment As Short
                Public cTabCount As Short
                <MarshalAs(UnmanagedType.ByValArray, SizeConst:=32)> _
                Public rgxTabs As Integer()
                Public dySpaceBefore As Integer
                Public dySpaceAfter As Integer
                Public dyLineSpacing As Integer
                Public sStyle As Short
                Public bLineSpacingRule As Byte
                Public bOutlineLevel As Byte
                Public wShadingWeight As Short
                Public wShadingStyle As Short
                Public wNumberingStart As Short
                Public wNumberingStyle As Short
                Public wNumberingTab As Short
                Public wBorderSpace As Short
                Public wBorderWidth As Short
                Public wBorders As Short
            End Structure

            <DllImport("user32.dll", CharSet:=CharSet.Auto)> _
            Public Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByRef lParam As PARAFORMAT2) As Integer
            End Function

            ''' <summary>
            ''' WM_USER is declared below, but constants are resolved at compile time, so the order
            ''' does not matter.
            ''' </summary>
            Public Const EM_FORMATRANGE As Integer = WM_USER + 57
            Public Const PFM_SPACEAFTER As Integer = &H80
            Public Const PFM_LINESPACING As Integer = &H100
            Public Const EM_SETPARAFORMAT As Integer = WM_USER + 71
            Public Const WM_USER As Integer = &H400
            Public Const WS_EX_TRANSPARENT As Integer = &H20

            <DllImport("kernel32.dll", CharSet:=CharSet.Auto, EntryPoint:="LoadLibrary")> _
            Public Shared Function LoadLibrary(ByVal lpFileName As String) As IntPtr
            End Function
        End Class
#End Region

    End Class


End Namespace
