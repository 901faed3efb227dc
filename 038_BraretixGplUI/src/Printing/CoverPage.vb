' Draws a single cover page whenever the assigned PrintDocument raises PrintPage: a scaled header
' image, a centred title and description, and five labelled information lines near the bottom.
' Callers set the text properties and ImageFilePath, then assign PrintDocument. Setting
' ImageFilePath loads and validates the bitmap immediately, so printing only reads the cached
' image. Because m_PrintDocument is declared WithEvents, assigning it attaches the Handles
' methods. Every position is an offset from a PrintableArea built from the page bounds and
' margins. HasMorePages is never set, so each print job produces one page.
#Region " Imports "
Imports System.Drawing.Printing
Imports System.Drawing
Imports Braretix.Gpl.UI.Reports
Imports Braretix.Shared.Tools
Imports System.IO
Imports NLog.LogManager
#End Region

Namespace Printing
    Public Class CoverPage

#Region " Fields "
        ''' <summary>
        ''' Bounding box for the header image, used both when loading the file and when scaling it
        ''' at print time. The title sits imageHeight + heightSpacing below the top of the printable
        ''' area.
        ''' </summary>
        Private Const imageWidth As Integer = 650
        Private Const imageHeight As Integer = 200
        Private Const heightSpacing As Integer = 50
        Private m_Title, m_Description As String
        Private m_Image As Image
        Private m_ImageFilePath As String
        ''' <summary>
        ''' WithEvents lets the Handles clauses follow whichever document is currently assigned, so
        ''' reassigning the property moves the drawing to the new document.
        ''' </summary>
        Private WithEvents m_PrintDocument As PrintDocument
        Private m_ControlerName, m_Author, m_CreationDate, m_LastModifiedDate As String
#End Region

        ''' <summary>
        ''' Get or set title text
        ''' </summary>
        Public Property Title() As String
            Get
                Return m_Title
            End Get
            Set(ByVal value As String)
                m_Title = value
            End Set
        End Property
        ''' <summary>
        ''' Get or set Descrition text
        ''' </summary>
        Public Property Description() As String
            Get
                Return m_Description
            End Get
            Set(ByVal value As String)
                m_Description = value
            End Set
        End Property
        ''' <summary>
        ''' Get or set file path of image
        ''' </summary>
        Public Property ImageFilePath() As String
            Get
                Return m_ImageFilePath
            End Get
            Set(ByVal value As String)
                ' The path is stored even when the file is missing or cannot be decoded; in that
                ' case the previously loaded image stays in use.
                m_ImageFilePath = value
                ' IsValidImage decodes the file once as a test, so a valid file is decoded twice.
                If System.IO.File.Exists(value) AndAlso IsValidImage(value) Then
                    ' The old bitmap is disposed only after the new one has been assigned, so
                    ' m_Image never points to a disposed image.
                    Dim oldImage As Image = m_Image
                    m_Image = Braretix.Shared.Tools.ImageTools.GetBitmapFromFile(m_ImageFilePath, imageWidth, imageHeight)
                    If oldImage IsNot Nothing Then oldImage.Dispose()
                End If

            End Set
        End Property
        ''' <summary>
        ''' Get or set PrintDocument
        ''' </summary>
        Public Property PrintDocument() As PrintDocument
            Get
                Return m_PrintDocument
            End Get
            Set(ByVal value As PrintDocument)
                m_PrintDocument = value
            End Set
        End Property
        ''' <summary>
        ''' Get or set Controler Name
        ''' </summary>
        Public Property ControlerName() As String
            Get
                Return m_ControlerName
            End Get
            Set(ByVal value As String)
                m_ControlerName = value
            End Set
        End Property
        ''' <summary>
        ''' Get or set Autho text
        ''' </summary>
        Public Property Author() As String
            Get
                Return m_Author
            End Get
            Set(ByVal value As String)
                m_Author = value
            End Set
        End Property
        ''' <summary>
        ''' Get or set Creation Date
        ''' </summary>
        Public Property CreationDate() As String
            Get
                Return m_CreationDate
            End Get
            Set(ByVal value As String)
                m_CreationDate = value
            End Set
        End Property
        ''' <summary>
        ''' Get or set Las Modifiedt Date
        ''' </summary>
        Public Property LastModifiedDate() As String
            Get
                Return m_LastModifiedDate
            End Get
            Set(ByVal value As String)
                m_LastModifiedDate = value
            End Set
        End Property

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Handle a event in printing 
        ''' </summary>
        Private Sub m_PrintDocument_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles m_PrintDocument.PrintPage
            ' Switch the graphics units before any measuring or drawing, because every fixed
            ' offset below is expressed in those units.
            Braretix.Gpl.Graphics.Edit.Images.PrintDocument.UsePrinterPoints(e.Graphics)

            Dim printableBounds As New PrintableArea(e.PageBounds, e.PageSettings.Margins)
            Dim fontFamily As New FontFamily("Arial")
            ' define rectangle for page
            Dim pageRect As New Rectangle
            pageRect.Height = printableBounds.Height
            pageRect.Width = printableBounds.Width
            pageRect.Location = New Point(printableBounds.Left, printableBounds.Top)

            If Not m_Image Is Nothing Then
                ' Fit the image inside 650x200 while keeping its aspect ratio. For a 1300x200
                ' source the ratio is 6.5, and 200*6.5=1300 exceeds 650, so it becomes 650x100.
                ' For a 400x200 source the ratio is 2, so it stays 400x200.
                Dim ratio As Double = m_Image.Width / m_Image.Height
                Dim scaledImage As Image
                If CInt(imageHeight * ratio) <= imageWidth Then
                    scaledImage = New Bitmap(m_Image, CInt(imageHeight * ratio), imageHeight)
                Else
                    scaledImage = New Bitmap(m_Image, imageWidth, CInt(imageWidth / ratio))
                End If
                ' Centre the image horizontally and place it 5 units below the top of the
                ' printable area.
                Dim location As New Point(CInt(printableBounds.Left + ((printableBounds.Width - scaledImage.Width) / 2)), printableBounds.Top + 5)
                e.Graphics.DrawImage(scaledImage, location)
                ' The scaled copy exists only for this draw call, so it is released right away;
                ' m_Image is kept for later pages.
                scaledImage.Dispose()
            End If

            ' A null or empty title is skipped entirely.
            If Not String.IsNullOrEmpty(m_Title) Then

                Using f As New Font(fontFamily, 26, FontStyle.Bold)
                    Dim titleStrFormat As New StringFormat(StringFormatFlags.NoWrap)
                    titleStrFormat.Alignment = StringAlignment.Center
                    titleStrFormat.LineAlignment = StringAlignment.Center
                    ' The title box spans the full printable width at top + 250, and its height is
                    ' the measured text height plus 1 so that rounding does not clip it. NoWrap
                    ' keeps the title on one line.
                    PrintString(e, f, New Point(printableBounds.Left, printableBounds.Top + imageHeight + heightSpacing), printableBounds.Width, CInt(e.Graphics.MeasureString(m_Title, f).Height + 1), titleStrFormat, Me.m_Title)
                End Using
            End If
            ' Print the Description (centred)
            If Not String.IsNullOrEmpty(m_Description) Then
                ' The description starts at top + 300, and its box height comes from measuring the
                ' text as a single unconstrained block.
                Using f As New Font(fontFamily, 20)
                    Dim descriptionStrFormat As New StringFormat()
                    descriptionStrFormat.Alignment = StringAlignment.Center
                    descriptionStrFormat.LineAlignment = StringAlignment.Center
                    PrintString(e, f, New Point(printableBounds.Left, printableBounds.Top + imageHeight + 100), printableBounds.Width, CInt(e.Graphics.MeasureString(m_Description, f).Height + 1), descriptionStrFormat, Me.m_Description)
                End Using
            End If
            ' The five information lines are drawn left-aligned without wrapping.
            Dim strFormat As New StringFormat(StringFormatFlags.NoWrap)
            strFormat.Alignment = StringAlignment.Near
            strFormat.Alignment = StringAlignment.Near
            Dim font As New Font(fontFamily, 14)
            Dim Date_value As String = "Date : "
            ' The lines are stacked 30 units apart, from Bottom-140 down to Bottom-20. Each box is
            ' sized to its measured text plus 1. This first line prints the current date as
            ' yyyy/MM/dd, not CreationDate. A property that is Nothing concatenates as empty text,
            ' so only its label is printed.
            PrintString(e, font, New Point(printableBounds.Left, printableBounds.Bottom - 140), CInt(e.Graphics.MeasureString(Date_value & DateTime.Now.ToString("yyyy/MM/dd"), font).Width + 1), CInt(e.Graphics.MeasureString(Date_value & DateTime.Now.ToString("yyyy/MM/dd"), font).Height + 1), strFormat, Date_value & DateTime.Now.ToString("yyyy/MM/dd"))
            Dim Device_value As String = "Device : "
            PrintString(e, font, New Point(printableBounds.Left, printableBounds.Bottom - 110), CInt(e.Graphics.MeasureString(Device_value & Me.m_ControlerName, font).Width + 1), CInt(e.Graphics.MeasureString(Device_value & Me.m_ControlerName, font).Height + 1), strFormat, Device_value & Me.m_ControlerName)
            Dim Author_value As String = "Author : "
            PrintString(e, font, New Point(printableBounds.Left, printableBounds.Bottom - 80), CInt(e.Graphics.MeasureString(Author_value & Me.m_Author, font).Width + 1), CInt(e.Graphics.MeasureString(Author_value & Me.m_Author, font).Height + 1), strFormat, Author_value & Me.m_Author)
            Dim Cre_Date_value As String = "Creation date : "
            PrintString(e, font, New Point(printableBounds.Left, printableBounds.Bottom - 50), CInt(e.Graphics.MeasureString(Cre_Date_value & Me.m_CreationDate, font).Width + 1), CInt(e.Graphics.MeasureString(Cre_Date_value & Me.m_CreationDate, font).Height + 1), strFormat, Cre_Date_value & Me.m_CreationDate)
            Dim las_Mod_Date_value As String = "Last modified date : "
            PrintString(e, font, New Point(printableBounds.Left, printableBounds.Bottom - 20), CInt(e.Graphics.MeasureString(las_Mod_Date_value & Me.m_LastModifiedDate, font).Width + 1), CInt(e.Graphics.MeasureString(las_Mod_Date_value & Me.m_LastModifiedDate, font).Height + 1), strFormat, las_Mod_Date_value & Me.m_LastModifiedDate)
            ' This font is not inside a Using block, so it has to be disposed by hand.
            font.Dispose()
        End Sub

        ''' <summary>
        ''' Empty handlers; no setup or cleanup is done per print job.
        ''' </summary>
        Private Sub m_PrintDocument_EndPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles m_PrintDocument.EndPrint

        End Sub

        Private Sub m_PrintDocument_BeginPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles m_PrintDocument.BeginPrint

        End Sub

        Private Sub m_PrintDocument_QueryPageSettings(ByVal sender As Object, ByVal e As System.Drawing.Printing.QueryPageSettingsEventArgs) Handles m_PrintDocument.QueryPageSettings

        End Sub
        ''' <summary>
        ''' Print string
        ''' </summary>
        Private Sub PrintString(ByVal e As PrintPageEventArgs, ByVal font As Font, ByVal location As Point, ByVal width As Integer, ByVal height As Integer, ByVal sf As StringFormat, ByVal value As String)
            ' define rectangle for page
            Dim pageRect As New Rectangle
            pageRect.Height = height
            pageRect.Width = width
            pageRect.Location = location
            e.Graphics.DrawString(value, font, Brushes.Black, pageRect, sf)
        End Sub
        ''' <summary>
        ''' Verify if image is valid
        ''' </summary>
        Private Function IsValidImage(ByVal filename As String) As Boolean
            Try
                Using img = ImageTools.GetBitmapFromFile(filename, imageWidth, imageHeight)
                End Using
            Catch e As OutOfMemoryException
                Return False
            End Try

            Return True
        End Function
    End Class
End Namespace
