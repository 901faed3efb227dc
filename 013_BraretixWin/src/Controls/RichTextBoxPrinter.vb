Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports System.Windows.Forms

Namespace Controls
    ''' <summary>
    ''' From: http://www.codeproject.com/Articles/1252/Printing-a-RichTextBox
    ''' </summary>
    ''' <remarks></remarks>
    Public Class RichTextBoxPrinter
        ''' <summary>
        ''' PrintPageEventArgs bounds are in hundredths of an inch and EM_FORMATRANGE works in twips
        ''' (1440 per inch). So 100 (one inch) × 14.4 = 1440.
        ''' </summary>
        Private Const AnInch As Double = 14.4

        <DllImport("user32", EntryPoint:="SendMessageA", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
        Private Shared Function SendMessage( _
           ByVal hWnd As IntPtr, _
           ByVal msg As Integer, _
           ByVal wp As IntPtr, _
           ByVal lp As IntPtr _
        ) As IntPtr
        End Function
        <StructLayout(LayoutKind.Sequential)> _
        Private Structure RECT
            Public Left As Integer
            Public Top As Integer
            Public Right As Integer
            Public Bottom As Integer
        End Structure
        <StructLayout(LayoutKind.Sequential)> _
        Private Structure CHARRANGE
            Public cpMin As Integer
            Public cpMax As Integer
        End Structure
        <StructLayout(LayoutKind.Sequential)> _
        Private Structure FORMATRANGE
            Public hdc As IntPtr
            Public hdcTarget As IntPtr
            Public rc As RECT
            Public rcPage As RECT
            Public chrg As CHARRANGE
        End Structure
        Const WM_USER As Integer = &H400
        Const EM_FORMATRANGE As Integer = WM_USER + 57

        Private m_TextBox As RichTextBox
        Private m_Document As PrintDocument
        Private m_CurrentCharacter As Integer = 1

        Public Sub New(ByVal textBox As RichTextBox, ByVal document As PrintDocument)
            m_TextBox = textBox
            m_Document = document
        End Sub

        ''' <summary>
        ''' This only attaches handlers; the caller still calls the document's Print. EndPrint
        ''' detaches them, so each print run needs this call first.
        ''' </summary>
        Public Sub Print()
            m_CurrentCharacter = 0
            AddHandler m_Document.PrintPage, AddressOf OnPrintDocumentPrintPage
            AddHandler m_Document.EndPrint, AddressOf OnPrintDocumentEndPrint
        End Sub

        Private Sub OnPrintDocumentPrintPage(sender As Object, e As PrintPageEventArgs)
            'Mark starting and ending character
            Dim charRange As CHARRANGE
            charRange.cpMin = m_CurrentCharacter
            ' Formats from the current position to the end. The control fits what it can into the
            ' page and reports where it stopped.
            charRange.cpMax = m_TextBox.TextLength

            'Calculate the area to render and print
            Dim renderArea As New RECT
            renderArea.Top = CInt(e.MarginBounds.Top * AnInch)
            renderArea.Bottom = CInt(e.MarginBounds.Bottom * AnInch)
            renderArea.Left = CInt(e.MarginBounds.Left * AnInch)
            renderArea.Right = CInt(e.MarginBounds.Right * AnInch)

            Dim pageArea As New RECT
            pageArea.Top = CInt(e.PageBounds.Top * AnInch)
            pageArea.Bottom = CInt(e.PageBounds.Bottom * AnInch)
            pageArea.Left = CInt(e.PageBounds.Left * AnInch)
            pageArea.Right = CInt(e.PageBounds.Right * AnInch)

            'Get device context of output device
            Dim hdc As IntPtr = e.Graphics.GetHdc()

            'Fill in the FORMATRANGE struct
            Dim fmtRange As New FORMATRANGE
            fmtRange.chrg = charRange
            fmtRange.hdc = hdc
            ' The printer DC is both target and renderer, so layout is measured for the printer
            ' itself.
            fmtRange.hdcTarget = hdc
            fmtRange.rc = renderArea
            fmtRange.rcPage = pageArea

            'Non-Zero wParam means render and do not measure : ) bool = wParam != 0
            Dim wpar As IntPtr = IntPtr.Zero
            Dim pos As IntPtr = IntPtr.Zero

            wpar = New IntPtr(1)

            'Allocate memory for the FORMATRANGE struct
            Dim lpar As IntPtr = IntPtr.Zero
            lpar = Marshal.AllocCoTaskMem(Marshal.SizeOf(fmtRange))

            'Copy the FORMATRANGE struct to the allocated memory
            Marshal.StructureToPtr(fmtRange, lpar, False)
            ' The result is the index of the first character that did not fit, which becomes the
            ' next page's cpMin.
            pos = SendMessage(m_TextBox.Handle, EM_FORMATRANGE, wpar, lpar)

            'Free the allocated memory
            Marshal.FreeCoTaskMem(lpar)
            ' The HDC must be released before the Graphics object is used again.
            e.Graphics.ReleaseHdc(hdc)

            ' Mono's RichTextBox does not answer EM_FORMATRANGE (0): the text that fits the margins is drawn here, on
            ' Mono's printer page (no visible bounds) at margins given in points, the unit it places text in there.
            If pos.ToInt32() <= m_CurrentCharacter Then
                Dim area As RectangleF = e.MarginBounds
                If e.Graphics.VisibleClipBounds.IsEmpty Then
                    ' Mono's job keeps one graphics for all its pages: a sheet printed before (Print Project) left its scale there.
                    e.Graphics.ResetTransform()
                    e.Graphics.PageUnit = GraphicsUnit.Point
                    area = New RectangleF(area.X * 0.72F, area.Y * 0.72F, area.Width * 0.72F, area.Height * 0.72F)
                End If
                Dim fitted, lines As Integer, whole As New StringFormat(StringFormatFlags.LineLimit)
                e.Graphics.MeasureString(m_TextBox.Text.Substring(m_CurrentCharacter), m_TextBox.Font, area.Size, whole, fitted, lines)
                e.Graphics.DrawString(m_TextBox.Text.Substring(m_CurrentCharacter, fitted), m_TextBox.Font, Brushes.Black, area, whole)
                ' Line breaks alone left after the fitted lines (an RTF loaded here ends with one more than the typed text) start no page.
                If m_TextBox.Text.Substring(m_CurrentCharacter + fitted).Trim(ControlChars.Lf) = "" Then fitted = m_TextBox.TextLength - m_CurrentCharacter
                pos = New IntPtr(m_CurrentCharacter + fitted)
            End If

            'Next page
            m_CurrentCharacter = pos.ToInt32()

            'Check if the last page has been printed
            e.HasMorePages = m_CurrentCharacter < m_TextBox.TextLength
        End Sub

        Private Sub OnPrintDocumentEndPrint(sender As Object, e As PrintEventArgs)
            'Prevent further printing
            SendMessage(m_TextBox.Handle, EM_FORMATRANGE, IntPtr.Zero, IntPtr.Zero)
            RemoveHandler m_Document.PrintPage, AddressOf OnPrintDocumentPrintPage
            RemoveHandler m_Document.EndPrint, AddressOf OnPrintDocumentEndPrint
        End Sub
    End Class

End Namespace
