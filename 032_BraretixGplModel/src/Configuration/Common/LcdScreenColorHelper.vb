' Keeps a fixed table of LCD screen colors, each pairing a display name and a drawing color with a
' numeric color code. The shared constructor builds the table once, and callers see it only
' through a read-only view. Lookups scan the table by code or by name, and GetColorImage renders
' any color as a small swatch image.
Imports System.Collections.ObjectModel
Imports System.Drawing

Namespace Configuration.Common
    Public Class LcdScreenColorHelper

#Region " Fields "
        Private Shared _ColorDefinitions As New List(Of LcdScreenColorDefinition)
        ''' <summary>
        ''' Wraps the same list instance rather than a copy, so the entries added later in the
        ''' shared constructor appear through it. Shared field initializers run in declaration
        ''' order, so this line must stay below _ColorDefinitions or the wrapper would be built over
        ''' Nothing.
        ''' </summary>
        Private Shared _ReadonlyColorDefinitions As New ReadOnlyCollection(Of LcdScreenColorDefinition)(_ColorDefinitions)
#End Region

#Region " Properties "
        Public Shared ReadOnly Property ColorDefinitions() As ReadOnlyCollection(Of LcdScreenColorDefinition)
            Get
                Return _ReadonlyColorDefinitions
            End Get
        End Property
#End Region

#Region " Constructor "
        Shared Sub New()
            ' Populate the color definitions list
            ' Make sure the color code value ia exactly the same and in the same order presented in the HTML panel setup
            _ColorDefinitions.Add(New LcdScreenColorDefinition("Black", Color.Black, 3, True))
            ' The codes 0 to 8 each occur once, but the list is ordered by name, so a code cannot
            ' serve as an index and GetColorDefinitionByColorCode searches instead.
            _ColorDefinitions.Add(New LcdScreenColorDefinition("Blue", Color.FromArgb(2, 57, 118), 0))
            _ColorDefinitions.Add(New LcdScreenColorDefinition("Dark Green", Color.FromArgb(73, 159, 40), 6))
            _ColorDefinitions.Add(New LcdScreenColorDefinition("Dark Red", Color.FromArgb(192, 0, 0), 7))
            _ColorDefinitions.Add(New LcdScreenColorDefinition("Gray", Color.Gray, 4))
            _ColorDefinitions.Add(New LcdScreenColorDefinition("Green", Color.FromArgb(117, 203, 84), 5))
            _ColorDefinitions.Add(New LcdScreenColorDefinition("Light Blue", Color.FromArgb(182, 211, 230), 8))
            _ColorDefinitions.Add(New LcdScreenColorDefinition("Purple", Color.FromArgb(192, 112, 255), 1))
            _ColorDefinitions.Add(New LcdScreenColorDefinition("Red", Color.Red, 2))
        End Sub

        Public Sub New()
        End Sub
#End Region

#Region " Methods "
        ''' <summary>
        ''' Scans the list and returns the first definition whose code matches, or Nothing; for
        ''' example, code 5 gives the Green entry and code 9 gives Nothing.
        ''' </summary>
        Public Shared Function GetColorDefinitionByColorCode(ByVal colorCode As Integer) As LcdScreenColorDefinition
            Dim returnColorDefinition As LcdScreenColorDefinition = Nothing
            For Each colorDefinition In ColorDefinitions
                If (colorDefinition.ColorCodeValue = colorCode) Then
                    returnColorDefinition = colorDefinition
                    Exit For
                End If
            Next
            Return returnColorDefinition
        End Function

        ''' <summary>
        ''' Matches the whole name with the = operator and returns the first hit, or Nothing when no
        ''' entry has that name.
        ''' </summary>
        Public Shared Function GetColorDefinitionByColorName(ByVal colorName As String) As LcdScreenColorDefinition
            Dim returnColorDefinition As LcdScreenColorDefinition = Nothing
            For Each colorDefinition In ColorDefinitions
                If (colorDefinition.ColorName = colorName) Then
                    returnColorDefinition = colorDefinition
                    Exit For
                End If
            Next
            Return returnColorDefinition
        End Function

        ''' <summary>
        ''' Returns a new 16 by 16 bitmap filled entirely with the given color; the brush and
        ''' graphics are released here, while the returned image is left for the caller to dispose.
        ''' </summary>
        Public Shared Function GetColorImage(ByVal color As Color) As Image
            Dim img As Bitmap = New Bitmap(16, 16)
            Dim gr As Graphics = Graphics.FromImage(img)
            Dim rect As New Rectangle(0, 0, img.Size.Width, img.Size.Height)
            ' create solid brush 
            Dim br = New System.Drawing.SolidBrush(color)
            ' fill Rectangle 
            gr.FillRectangle(br, rect)
            br.Dispose()
            gr.Dispose()
            Return img
        End Function
#End Region

    End Class
End Namespace
