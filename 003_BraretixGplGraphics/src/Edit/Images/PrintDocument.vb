Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports PrintingDocument = System.Drawing.Printing.PrintDocument


Namespace Edit.Images

Public Class PrintDocument

#Region "Fields"

   Protected Property Logger As NLog.Logger = NLog.LogManager.GetLogger(Utils.LoggerNameProvider.Edit)

   Private WithEvents m_PrintDocument As PrintingDocument
   Private m_Disposed As Boolean

   Private m_Manager As GlobalManager
   Private m_Pages As New List(Of Page)
   ' The index of current printing page.
   Private m_CurrentPageIndex As Integer

   ' Printing margins.
   Private m_Margins As Margins
   ' Print text font.
   Private m_TextFont As Font
   ' Simulated text size.
   Private m_TextSize As Size
   ' If True, we will slip Page. If False, we will slip graph.
   Private m_SlipPage As Boolean

   Private m_Percent As Single = 1 ' 100%

   Private m_PrinterClip As Rectangle
   ' Printing page text start location.
   Private m_PageTextLocation As Point
   ' When we print page, we must use this translate.
   Private m_TransLocation As PointF

   ' Whether Printing Grid.
   Private m_DrawGrid As Boolean = False

#End Region

#Region "Properties"

   Public Property DrawGrid As Boolean
      Get
         Return m_DrawGrid
      End Get
      Set(value As Boolean)
         m_DrawGrid = value
      End Set
   End Property

   Public ReadOnly Property Disposed As Boolean
      Get
         Return m_Disposed
      End Get
   End Property

   ''' <summary>
   ''' Returns the wrapped document. It is Nothing after Dispose or after an event found the manager
   ''' gone or disposed.
   ''' </summary>
   Public ReadOnly Property c As PrintingDocument
      Get
         Return m_PrintDocument
      End Get
   End Property

   Public ReadOnly Property SlipPage As Boolean
      Get
         Return m_SlipPage
      End Get
   End Property

   Public Property Percent As Single
      Get
         Return m_Percent
      End Get
      Private Set(value As Single)
         If value > 0 Then
            m_Percent = value
         End If
      End Set
   End Property

#End Region

#Region "Ctor, Dispose"

   Public Sub New(g As GlobalManager, document As PrintingDocument)
      m_PrintDocument = document
      m_Manager = g
      m_TextFont = g.Font
      GetPrintZoomInfo()
   End Sub

   Public Sub New(g As GlobalManager, document As PrintingDocument, drawingGrid As Boolean)
      Me.New(g, document)
      DrawGrid = drawingGrid

   End Sub

   Private Sub GetPrintZoomInfo()
      ' PageSetup must be a DocumentPageSetupInfo, otherwise DirectCast throws here in the
      ' constructor.
      Select Case DirectCast(m_Manager.Document.PageSetup, Model.DocumentPageSetupInfo).PrintZoomOption
         Case Model.PrintZoomOptions.AdjustToValue
            ' PrintZoomValue is a percentage, so 150 gives 1.5. Zero or negative results are
            ' ignored by the setter, which keeps the last value (1 at first).
            Percent = DirectCast(m_Manager.Document.PageSetup, Model.DocumentPageSetupInfo).PrintZoomValue / 100
         Case Else  ' Fit Page
            Percent = GetFitPercent()
      End Select
   End Sub

   ''' <summary>
   ''' Window can not print to harder margins.
   ''' </summary>
   Private Function AdjustMarginsByHardMargins() As Margins
      ' The margins are cloned so the printer's default page settings keep their own values.
      ' HardMarginX bounds both left and right, and HardMarginY bounds top and bottom.
      Dim value As Margins = CType(m_PrintDocument.DefaultPageSettings.Margins.Clone(), Margins)
      If value.Left < m_PrintDocument.DefaultPageSettings.HardMarginX Then
         value.Left = m_PrintDocument.DefaultPageSettings.HardMarginX
      End If
      If value.Top < m_PrintDocument.DefaultPageSettings.HardMarginY Then
         value.Top = m_PrintDocument.DefaultPageSettings.HardMarginY
      End If
      If value.Right < m_PrintDocument.DefaultPageSettings.HardMarginX Then
         value.Right = m_PrintDocument.DefaultPageSettings.HardMarginX
      End If
      If value.Bottom < m_PrintDocument.DefaultPageSettings.HardMarginY Then
         value.Bottom = m_PrintDocument.DefaultPageSettings.HardMarginY
      End If
      Return value
   End Function

   Public Sub Dispose()
      If Disposed = False Then
         ' The flag is set first so repeated calls do nothing. The document passed to the
         ' constructor is disposed here, so it belongs to this instance.
         m_Disposed = True
         If m_PrintDocument IsNot Nothing Then
            m_PrintDocument.Dispose()
            m_PrintDocument = Nothing
         End If
      End If
   End Sub

#End Region

   Private Function GetPageTextLocation() As Point
      Dim pageBounds As Rectangle = m_PrintDocument.DefaultPageSettings.Bounds
      Return New Point(pageBounds.Width - m_PrintDocument.DefaultPageSettings.HardMarginX, pageBounds.Height - m_PrintDocument.DefaultPageSettings.HardMarginY)
   End Function

   Public Sub InitializePage(ByVal sender As Object, ByVal e As PrintEventArgs)
      m_Pages.Clear()
      m_CurrentPageIndex = 0

      If Percent <= 0 Then
         Percent = GetFitPercent()
      End If

      Dim graphRect As Rectangle = m_Manager.CeilingRectangle(True)

      Dim pageRectRaw As Rectangle = New Rectangle(Point.Empty, m_Manager.Size(Enums.Sizes.Page))
      ' Only the part of the graph inside the page-size rectangle at the origin is printed. If
      ' they do not overlap, both counts are 0, no pages are built, and PrintPage draws nothing.
      Dim pageRect As Rectangle = Rectangle.Intersect(graphRect, pageRectRaw)

      m_Margins = AdjustMarginsByHardMargins()

      m_PageTextLocation = GetPageTextLocation()

      ' Get printerclip bounds.
      ' see more: http://msdn.microsoft.com/en-us/library/system.drawing.printing.pagesettings(VS.80).aspx
      Dim rawBounds As Rectangle = m_PrintDocument.DefaultPageSettings.Bounds
      Dim rawSize As SizeF = New SizeF(rawBounds.Width - (m_Margins.Left + m_Margins.Right),
                                           rawBounds.Height - (m_Margins.Top + m_Margins.Bottom))
      m_PrinterClip = New Rectangle(New Point(m_Margins.Left, m_Margins.Top), Size.Round(rawSize))

      ' Calc RealPageSize.
      Dim realPageSize As Size = New Size(CInt(rawSize.Width / Percent), CInt(rawSize.Height / Percent))
      ' Colum Row.
      Dim horizontalCount As Integer = CInt(Math.Ceiling(pageRect.Height / realPageSize.Height))
      ' horizontalCount counts sheets down the height and verticalCount counts sheets across the
      ' width. For example, a 3000x2500 pageRect with 1500x2000 sheets gives 2 by 2, so 4 pages.
      Dim verticalCount As Integer = CInt(Math.Ceiling(pageRect.Width / realPageSize.Width))

      ' Padding our PrinterClip. Because Scale The Width. Some lines be escape the clip region.
      m_PrinterClip.Size += New Size(1, 1)

      ' Translate Location.
      m_TransLocation = New PointF(m_Margins.Left / Percent, m_Margins.Top / Percent)

      ' Fill Pages.
      Dim x As Single = pageRect.X
      Dim y As Single
      Dim text As String = DirectCast(m_Manager.Document, Model.IDocument).Name
      ' The outer loop steps across columns and the inner loop steps down rows, so pages print
      ' column by column. The label shows (row, column), both 1-based.
      For j As Integer = 0 To verticalCount - 1
         y = pageRect.Y
         For i = 0 To horizontalCount - 1
            Dim bounds As Rectangle = New Rectangle(CInt(x), CInt(y), realPageSize.Width, realPageSize.Height)
            Dim pageItem As Page = New Page(bounds, $"{text} ({i + 1}, {j + 1})")
            m_Pages.Add(pageItem)
            y += realPageSize.Height
         Next
         x += realPageSize.Width
      Next
   End Sub

   Public Sub PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
      If m_Pages Is Nothing OrElse m_Pages.Count = 0 Then
         Return
      End If
      e.Graphics.Clear(Color.White)
      e.Graphics.ResetClip()
      e.Graphics.ResetTransform()
      UsePrinterPoints(e.Graphics)

      Dim printRect As Rectangle = Rectangle.Round(m_Pages.Item(m_CurrentPageIndex).Bounds)

      ' Clip the Graphics..
      Using printRegion As New Region(m_PrinterClip)
         e.Graphics.Clip = printRegion

         ' Draw the page.
         m_Manager.Print(e.Graphics, printRect, Percent, DrawGrid, m_TransLocation)
         ' Clip and transform are reset so the label is drawn in plain page units, unscaled and
         ' outside the diagram clip.
         e.Graphics.ResetClip()
         e.Graphics.ResetTransform()
         UsePrinterPoints(e.Graphics)

         ' The " (000, 000)" sample sizes the box to fit labels up to three-digit row and column
         ' numbers. The box is anchored bottom-right at the page bounds minus the hard margins.
         Dim textSpace As Size = Size.Round(e.Graphics.MeasureString(DirectCast(m_Manager.Document, Model.IDocument).Name + " (000, 000)", m_TextFont, 3000))
         Dim startLocation As New Point(m_PageTextLocation.X - textSpace.Width, m_PageTextLocation.Y - textSpace.Height)

         e.Graphics.DrawString(m_Pages.Item(m_CurrentPageIndex).Text, m_TextFont, Brushes.Black, New Rectangle(startLocation, textSpace))


         m_CurrentPageIndex += 1
         ' Each call prints one page and advances the index. Printing stops once the last built
         ' page is out.
         e.HasMorePages = m_CurrentPageIndex < m_Pages.Count
      End Using
      e.Graphics.ResetClip()
   End Sub

   ''' <summary>
   ''' Mono's printer page (libgdiplus's PostScript surface, the one page without visible bounds) counts in points,
   ''' and libgdiplus draws text there in points whatever the page unit, while shapes follow the 1/100 inch of the
   ''' Display unit: text landed 100/72 times too far and too large, past the right and bottom of the paper. Such
   ''' a page is drawn in points scaled to 1/100 inch, which shapes and text both follow. Other pages are left as
   ''' they are.
   ''' </summary>
   Public Shared Sub UsePrinterPoints(g As System.Drawing.Graphics)
      If g.VisibleClipBounds.IsEmpty Then
         g.PageUnit = GraphicsUnit.Point
         g.Transform = New Drawing2D.Matrix(0.72F, 0, 0, 0.72F, 0, 0)
      End If
   End Sub

   Private Function GetFitPercent() As Single
      Dim realSize As Size = m_Manager.Size(Enums.Sizes.Page)

      ' Can not make clip smaller than Zero. Because Clip is int type. If Clip's value is 0 We will thinking "Clip Address" is 0?
      ' So We use SizeF.
      Dim availableSize As SizeF

      With m_PrintDocument.DefaultPageSettings.Bounds
         availableSize = .Size
      End With

      ' This also sets m_Margins and m_PrinterClip, and InitializePage computes both again before
      ' printing.
      m_Margins = AdjustMarginsByHardMargins()

      m_PrinterClip = New Rectangle(m_Margins.Left, m_Margins.Top, CInt(availableSize.Width - (m_Margins.Left + m_Margins.Right)), CInt(availableSize.Height - (m_Margins.Top + m_Margins.Bottom)))
      ' Adjust the AvailableSize. Minus margins size.
      availableSize.Width = m_PrinterClip.Width / realSize.Width
      availableSize.Height = m_PrinterClip.Height / realSize.Height

      If availableSize.Width < availableSize.Height Then
         Return availableSize.Width
      ElseIf availableSize.Width = availableSize.Height Then
         Return availableSize.Width
      Else
         Return availableSize.Height
      End If
   End Function

   Private Sub m_PrintDocument_BeginPrint(ByVal sender As Object, ByVal e As PrintEventArgs) Handles m_PrintDocument.BeginPrint
      If m_Manager Is Nothing OrElse m_Manager.Disposed Then
         ' Setting the WithEvents field to Nothing also detaches these handlers. No pages are
         ' built and c returns Nothing afterwards.
         m_PrintDocument = Nothing
      Else
         InitializePage(sender, e)
      End If
   End Sub

   Private Sub m_PrintDocument_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles m_PrintDocument.PrintPage
      If m_Manager Is Nothing OrElse m_Manager.Disposed Then
         m_PrintDocument = Nothing
      Else
         PrintPage(sender, e)
      End If
   End Sub


   Private Structure Page
      Public Bounds As RectangleF
      Public TranslateLocation As PointF
      Public Text As String

      Public Sub New(rect As RectangleF, description As String)
         Bounds = rect
         Text = description
      End Sub
   End Structure

End Class


End Namespace
