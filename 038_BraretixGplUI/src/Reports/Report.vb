' Drives a multi-page print job on a PrintDocument that draws an optional header block and then a
' sequence of subreports. The header settings are forwarded to a private ReportInfo subreport,
' which draws the title, date, device name and project properties at the top of a page.
' PrintDocument events drive the job. BeginPrint resets the subreport index and the page count.
' Each PrintPage prints the header if it is still pending, then as many subreports as fit on the
' page. EndPrint reinitialises every subreport so the same report can be previewed and printed
' again.
Imports Braretix.Gpl.Model
Imports Braretix.Shared.Collections
Imports System.Drawing.Printing

Namespace Reports

''' <summary>
''' Defines a report generator
''' </summary>
''' <remarks>This reports currently prints in a single column</remarks>
Public Class Report

#Region "Nested types"

    ''' <summary>
    ''' PrintReport info subreport
    ''' </summary>
    ''' <remarks></remarks>
    Private Class ReportInfo
        Inherits Subreport

        ''' <summary>
        ''' Only stored here; the report reads it through its own StartOnNewPage property to decide
        ''' page breaks between subreports.
        ''' </summary>
        Private m_StartOnNewPage As Boolean
        Private m_PrintTitle As String
        Private m_PrintDate As Boolean
        Private m_PrintDeviceName As String
        Private m_PrintPageNumbers As Boolean
        Private m_PrintProjectProperties As Boolean
        Private m_PrintMargins As Boolean
        ''' <summary>
        ''' Set once the header has been drawn, or found to have nothing to draw, so later pages
        ''' skip it; cleared only by Initailize.
        ''' </summary>
        Private m_IsPrinted As Boolean
        Private m_Project As Project

        Public Sub New()

        End Sub

        Public Property StartOnNewPage As Boolean
            Get
                Return m_StartOnNewPage
            End Get
            Set(ByVal value As Boolean)
                m_StartOnNewPage = value
            End Set
        End Property

        ''' <summary>
        ''' The title of the print job
        ''' </summary>
        ''' <remarks></remarks>
        Public Property PrintTitle As String
            Get
                Return m_PrintTitle
            End Get
            Set(ByVal value As String)
                m_PrintTitle = value
            End Set
        End Property

        ''' <summary>
        ''' Indicates if the date is printed
        ''' </summary>
        ''' <remarks></remarks>
        Public Property PrintDate As Boolean
            Get
                Return m_PrintDate
            End Get
            Set(ByVal value As Boolean)
                m_PrintDate = value
            End Set
        End Property

        ''' <summary>
        ''' The print device name
        ''' </summary>
        ''' <remarks></remarks>
        Public Property PrintDeviceName As String
            Get
                Return m_PrintDeviceName
            End Get
            Set(ByVal value As String)
                m_PrintDeviceName = value
            End Set
        End Property

        ''' <summary>
        ''' Indicates if the page number should be printed
        ''' </summary>
        ''' <remarks></remarks>
        Public Property PrintPageNumbers As Boolean
            Get
                Return m_PrintPageNumbers
            End Get
            Set(ByVal value As Boolean)
                m_PrintPageNumbers = value
            End Set
        End Property

        ''' <summary>
        ''' Indicates if the project properties must be printed
        ''' </summary>
        ''' <remarks></remarks>
        Public Property PrintProjectProperties As Boolean
            Get
                Return m_PrintProjectProperties
            End Get
            Set(ByVal value As Boolean)
                m_PrintProjectProperties = value
            End Set
        End Property

        Public Property PrintMargins As Boolean
            Get
                Return m_PrintMargins
            End Get
            Set(ByVal value As Boolean)
                m_PrintMargins = value
            End Set
        End Property

        Public ReadOnly Property IsPrinted As Boolean
            Get
                Return m_IsPrinted
            End Get
        End Property

        ''' <summary>
        ''' The project to be printed in the print job
        ''' </summary>
        ''' <remarks></remarks>
        Public Property Project As Project
            Get
                Return m_Project
            End Get
            Set(ByVal value As Project)
                m_Project = value
            End Set
        End Property

        Public Overrides Sub Configure()
        End Sub

        ''' <summary>
        ''' Called from the report's EndPrint handler, so the next preview or print draws the header
        ''' again.
        ''' </summary>
        Public Overrides Sub Initailize()
            m_IsPrinted = False
        End Sub

        ''' <summary>
        ''' Draws the header from the top-left of the printable area. It returns False, with
        ''' HasMorePages set, as soon as a line doesn't fit. The area and location are rebuilt on
        ''' every call, so a failed attempt is redone in full on the next call, not resumed.
        ''' </summary>
        Public Overrides Function Print(e As PrintPageEventArgs) As Boolean
            'If no object to print, do nothing so we can start with the first subreport...
            If Not IsObjectToPrint() Then
                ' Returning True with nothing drawn leaves HasMorePages untouched.
                m_IsPrinted = True
                Return True
            End If

            ' Recomputed on each call from this page's bounds and margins; Location then starts at
            ' the area's top-left corner.
            PrintableArea = New PrintableArea(e.PageBounds, e.PageSettings.Margins)
            Location = New Point(PrintableArea.Left, PrintableArea.Top)

            'Draw the title
            If Not String.IsNullOrEmpty(m_PrintTitle) Then
                ' The title uses a bold font two points larger and leaves 4 extra units below it;
                ' Using disposes the temporary font.
                Using titleFont = New Font(Font.FontFamily, Font.Size + 2, FontStyle.Bold)
                    If Not PrintString(m_PrintTitle, titleFont, 4, e) Then
                        Return False
                    End If
                End Using
            End If

            'Print the date
            If m_PrintDate AndAlso Not PrintString("Date: " & DateTime.Now, e) Then
                Return False
            End If

            'Print devive name
            If Not String.IsNullOrEmpty(m_PrintDeviceName) AndAlso Not PrintString("Device: " & m_PrintDeviceName, e) Then
                Return False
            End If

            'Print project
            If m_PrintProjectProperties And m_Project IsNot Nothing AndAlso Not PrintProperties(e) Then
                Return False
            End If

            ' Leaves a 10-unit gap below the header before the first subreport.
            Top += 10
            ' Requests another page even though the header fit; the report's PrintPage handler may
            ' overwrite this after printing subreports on the same page.
            e.HasMorePages = True
            m_IsPrinted = True

            Return True
        End Function

        ''' <summary>
        ''' Short form using the inherited Font and no extra spacing.
        ''' </summary>
        Private Function PrintString(ByVal text As String, ByVal e As PrintPageEventArgs) As Boolean
            Return PrintString(text, Font, 0, e)
        End Function

        ''' <summary>
        ''' Draws one line at the current location and moves down by its height plus space. Fit
        ''' example: with Bottom 1000, Location.Y 990 and a measured height of 14.3, the height is
        ''' CInt(15.3) = 15. Since 990 + 15 &gt; 1000, nothing is drawn and False is returned.
        ''' </summary>
        Private Function PrintString(ByVal text As String, ByVal font As Font, ByVal space As Integer, ByVal e As PrintPageEventArgs) As Boolean
            'Draw report
            Dim area As New Rectangle
            'add 1 for safety
            area.Height = CInt(e.Graphics.MeasureString(text, font).Height + 1)
            area.Width = CInt(e.Graphics.MeasureString(text, font).Width + 1)

            If (Location.Y + area.Height) > PrintableArea.Bottom Then
                e.HasMorePages = True
                Return False
            End If

            Left = PrintableArea.Left
            area.Location = Location

            ' NoWrap keeps the text on one line, matching the single-line height measured above.
            Using strFormat As New StringFormat(StringFormatFlags.NoWrap)
                e.Graphics.DrawString(text, font, Brushes.Black, area, strFormat)
            End Using

            ' Advances the vertical position by the line height plus the requested spacing.
            Top = Top + (area.Height + space)
            Return True
        End Function

        ''' <summary>
        ''' Prints a heading and nine indented project fields, stopping at the first line that
        ''' doesn't fit. The whole block, title included, is then redrawn from the top of the next
        ''' page.
        ''' </summary>
        Private Function PrintProperties(ByVal e As PrintPageEventArgs) As Boolean
            If Not PrintString("Project Properties:", e) Then
                Return False
            End If
            If Not PrintString("   - Name: " & m_Project.Name, e) Then
                Return False
            End If
            If Not PrintString("   - Measurement system: " & m_Project.MeasurementSystem.ToString(), e) Then
                Return False
            End If
            If Not PrintString("   - Author: " & m_Project.Author, e) Then
                Return False
            End If
            If Not PrintString("   - Controller type: " & m_Project.ControllerType, e) Then
                Return False
            End If
            ' CStr formats the dates with the current culture.
            If Not PrintString("   - Creation date: " & CStr(m_Project.CreationDate), e) Then
                Return False
            End If
            If Not PrintString("   - Description: " & m_Project.Description, e) Then
                Return False
            End If
            If Not PrintString("   - Last modification date: " & CStr(m_Project.LastModificationDate), e) Then
                Return False
            End If
            If Not PrintString("   - Version: " & m_Project.Version, e) Then
                Return False
            End If
            If Not PrintString("   - Identifier: " & m_Project.Identifier, e) Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' True when at least one header item would produce output; page numbers and margins don't
        ''' count. Or evaluates every operand, and none of them can throw here.
        ''' </summary>
        Public Function IsObjectToPrint() As Boolean
            Return Not String.IsNullOrEmpty(m_PrintTitle) Or (m_PrintProjectProperties And m_Project IsNot Nothing) Or m_PrintDate Or Not String.IsNullOrEmpty(m_PrintDeviceName)
        End Function
    End Class

#End Region

#Region "Attributes"

    ''' <summary>
    ''' Used during print job to know the next subreport to print
    ''' </summary>
    Private m_NextSubreportIndex As Integer
    ''' <summary>
    ''' Count of completed pages; the page in progress is numbered this plus one.
    ''' </summary>
    Private m_NumberOfPrintedPages As Integer
    Private m_PageSettings As PageSettings

    ''' <summary>
    ''' The print document used to print the report
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents m_PrintDocument As PrintDocument

    ''' <summary>
    ''' Holds all the subreports to print
    ''' </summary>
    Private WithEvents m_Subreports As PowerList(Of Subreport)

    ''' <summary>
    ''' Y of the last line printed, or -1 at the start of a fresh page and outside a print job.
    ''' </summary>
    Private m_LinePosition As Integer
    Private m_ReportInfo As ReportInfo
    Private m_Font As Font
    ''' <summary>
    ''' Captured at BeginPrint and handed to each subreport, so each one knows whether the job is a
    ''' preview, printer or file output.
    ''' </summary>
    Private m_PrintAction As PrintAction

#End Region

#Region "Properties"

    ''' <summary>
    ''' Assigning a new list rewires the Inserted and Removed handlers through WithEvents;
    ''' subreports already in that list are not passed to SetReportObject here.
    ''' </summary>
    Public Property Subreports() As PowerList(Of Subreport)
        Get
            Return m_Subreports
        End Get
        Set(value As PowerList(Of Subreport))
            m_Subreports = value
        End Set
    End Property

    ''' <summary>
    ''' Because the field is WithEvents, assigning a document hooks it to the BeginPrint,
    ''' QueryPageSettings, PrintPage and EndPrint handlers below. It must be set before
    ''' PrintPreview, PageSetup or PrintReport, which all use it.
    ''' </summary>
    Public Property PrintDocument() As PrintDocument
        Get
            Return m_PrintDocument
        End Get
        Set(ByVal value As PrintDocument)
            m_PrintDocument = value
            m_PrintDocument.PrinterSettings = value.PrinterSettings
        End Set
    End Property

    ''' <summary>
    ''' Forwarded to the header subreport, which holds all header settings; PrintPage reads it to
    ''' choose page breaks between subreports.
    ''' </summary>
    Public Property StartOnNewPage As Boolean
        Get
            Return m_ReportInfo.StartOnNewPage
        End Get
        Set(ByVal value As Boolean)
            m_ReportInfo.StartOnNewPage = value
        End Set
    End Property

    ''' <summary>
    ''' The title of the print job
    ''' </summary>
    ''' <remarks></remarks>
    Public Property PrintTitle() As String
        Get
            Return m_ReportInfo.PrintTitle
        End Get
        Set(ByVal value As String)
            m_ReportInfo.PrintTitle = value
        End Set
    End Property

    ''' <summary>
    ''' Indicates if the date is printed
    ''' </summary>
    ''' <remarks></remarks>
    Public Property PrintDate() As Boolean
        Get
            Return m_ReportInfo.PrintDate
        End Get
        Set(ByVal value As Boolean)
            m_ReportInfo.PrintDate = value
        End Set
    End Property

    Public Property PrintDeviceName() As String
        Get
            Return m_ReportInfo.PrintDeviceName
        End Get
        Set(ByVal value As String)
            m_ReportInfo.PrintDeviceName = value
        End Set
    End Property

    Public Property PrintPageNumbers() As Boolean
        Get
            Return m_ReportInfo.PrintPageNumbers
        End Get
        Set(ByVal value As Boolean)
            m_ReportInfo.PrintPageNumbers = value
        End Set
    End Property

    Public Property PrintProjectProperties() As Boolean
        Get
            Return m_ReportInfo.PrintProjectProperties
        End Get
        Set(ByVal value As Boolean)
            m_ReportInfo.PrintProjectProperties = value
        End Set
    End Property

    Public Property PrintMargins() As Boolean
        Get
            Return m_ReportInfo.PrintMargins
        End Get
        Set(ByVal value As Boolean)
            m_ReportInfo.PrintMargins = value
        End Set
    End Property

    ''' <summary>
    ''' The project to be printed in the print job
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Project() As Project
        Get
            Return m_ReportInfo.Project
        End Get
        Set(ByVal value As Project)
            m_ReportInfo.Project = value
        End Set
    End Property

    ''' <summary>
    ''' Provides the Y coordinate of the last line printed
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property LinePosition() As Integer
        Get
            Return m_LinePosition
        End Get
    End Property

    Public Property Font() As Font
        Get
            Return m_Font
        End Get
        Set(ByVal value As Font)
            m_Font = value
        End Set
    End Property

#End Region

#Region "Constructors"

    Public Sub New()
        m_PageSettings = New PageSettings
        m_Subreports = New PowerList(Of Subreport)

        ' -1 marks that nothing has been printed yet.
        m_LinePosition = -1

        m_ReportInfo = New ReportInfo
        m_Font = New Font("Lucida Console", 8)
        ' The header never goes through the Subreports list and its Inserted event, so it is
        ' passed this report directly.
        m_ReportInfo.SetReportObject(Me)
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Launches a preview of the print job
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub PrintPreview()
        ' Preview runs the full print event sequence against m_PrintDocument. The Page Setup tool
        ' is hidden and toolbar customization is turned off.
        Using preview As New Infragistics.Win.Printing.UltraPrintPreviewDialog
            preview.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2007
            preview.ToolbarsManager.Tools("Page Setup").SharedProps.Visible = False
            preview.ToolbarsManager.RuntimeCustomizationOptions = Infragistics.Win.UltraWinToolbars.RuntimeCustomizationOptions.None
            preview.Document = m_PrintDocument
            preview.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Launches the page setup dialog
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub PageSetup()
        Using PageSetupDialog As New PageSetupDialog
            ' The dialog edits the document's own page settings, so the next preview or print uses
            ' them.
            PageSetupDialog.Document = m_PrintDocument
            PageSetupDialog.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Launches the ptint dialog and print the job
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub PrintReport()
        Using PrintDialog As New PrintDialog
            PrintDialog.Document = m_PrintDocument
            ' Printing starts only on OK; Print raises BeginPrint, one PrintPage per page and
            ' EndPrint on the handlers below.
            If PrintDialog.ShowDialog = DialogResult.OK Then
                PrintDialog.Document.Print()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Resets the job position so every run, preview or print, starts at the first subreport and
    ''' page 1.
    ''' </summary>
    Private Sub m_PrintDocument_BeginPrint(sender As Object, e As PrintEventArgs) Handles m_PrintDocument.BeginPrint
        m_NextSubreportIndex = 0
        m_NumberOfPrintedPages = 0
        m_PrintAction = e.PrintAction
    End Sub

    Private Sub m_PrintDocument_QueryPageSettings(sender As Object, e As QueryPageSettingsEventArgs) Handles m_PrintDocument.QueryPageSettings
        'Not used, mainly defined to ensure PrintPageEventArgs.PageSetting is initilaized
    End Sub

    ''' <summary>
    ''' Called every time a new page is draw
    ''' </summary>
    ''' <remarks>If a page is drawn, PrintPageEventArgs.HasMorePages must be true</remarks>
    Private Sub m_PrintDocument_PrintPage(sender As Object, e As PrintPageEventArgs) Handles m_PrintDocument.PrintPage
        Braretix.Gpl.Graphics.Edit.Images.PrintDocument.UsePrinterPoints(e.Graphics)
        ' With no subreports, HasMorePages keeps its default False and the job ends after one
        ' blank page; the header is not drawn either.
        If m_Subreports.Count = 0 Then
            Exit Sub
        End If

        ' The header's result is not checked. If it ran out of room, IsPrinted stays False and it
        ' is tried again on the next page, while the subreports still print on this one.
        If m_ReportInfo.IsObjectToPrint() And Not m_ReportInfo.IsPrinted Then
            m_ReportInfo.Print(e)
            'Save last line
            m_LinePosition = m_ReportInfo.Location.Y
        End If

        Dim subreport As Subreport
        Dim doNewPage As Boolean = True

        'm_NextSubreportIndex represents the next subreport not printed
        While doNewPage = True
            ' Repeats only while a subreport finished and the next one should share the page.
            ' Example with StartOnNewPage False: A finishes, the index moves to B and the loop
            ' goes on. B then runs out of room and returns False, so the page count becomes 1 and
            ' the next page resumes B.
            doNewPage = False
            ' The index stays in range because it only advances while below Count - 1.
            subreport = m_Subreports(m_NextSubreportIndex)
            subreport.PrintAction = m_PrintAction
            'Always assign the page number, even when the previous subreports are not print-enabled
            If PrintPageNumbers Then subreport.PageNumber = m_NumberOfPrintedPages + 1
            ' False means the subreport filled this page and continues on the next; the page is
            ' counted and the line position reset for a fresh page.
            If Not subreport.Print(e) Then
                m_LinePosition = -1
                m_NumberOfPrintedPages += 1
            Else
                If m_NextSubreportIndex < m_Subreports.Count - 1 Then
                    m_NextSubreportIndex += 1
                    e.HasMorePages = True
                    ' Counting the page here makes the next subreport start at the top of a new
                    ' page; otherwise it prints below the previous one on this page.
                    If StartOnNewPage Then
                        m_LinePosition = -1
                        m_NumberOfPrintedPages += 1
                    Else
                        doNewPage = True
                        ' Records where this subreport ended, exposed through LinePosition, before
                        ' the next subreport prints on the same page.
                        m_LinePosition = subreport.Location.Y
                    End If
                Else
                    ' The last subreport is done, so this ends the job and overrides any
                    ' HasMorePages set earlier on this page, including by the header.
                    e.HasMorePages = False
                End If
            End If

        End While

    End Sub

    ''' <summary>
    ''' BeginPrint resets only the index and page count, so this reinitialising is what lets the
    ''' same report be previewed and then printed.
    ''' </summary>
    Private Sub m_PrintDocument_EndPrint(sender As Object, e As PrintEventArgs) Handles m_PrintDocument.EndPrint
        m_ReportInfo.Initailize()
        For Each subreport In m_Subreports
            subreport.Initailize()
        Next
        m_LinePosition = -1
    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' Called when a new subreport is added to the collection
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub m_Subreports_Inserted(ByVal sender As Object, ByVal e As PowerListEventArgs(Of Subreport)) Handles m_Subreports.Inserted
        ' Passes this report to each subreport added to the list.
        e.Element.SetReportObject(Me)
    End Sub

    ''' <summary>
    ''' Called when a new subreport is removed from the collection
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub m_Subreports_Removed(ByVal sender As Object, ByVal e As PowerListEventArgs(Of Subreport)) Handles m_Subreports.Removed
        ' A removed subreport is passed Nothing in place of this report.
        e.Element.SetReportObject(Nothing)
    End Sub

#End Region

End Class
End Namespace
