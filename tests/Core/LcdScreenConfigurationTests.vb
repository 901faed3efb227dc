' Compares cloned LCD screen settings for changes and checks the length of the RLE-encoded
' about-page image.
Imports System.Drawing
Imports Braretix.Gpl.Model.Configuration.Common

''' <summary>The LCD screen's settings: their change detection and the about-page image encoded for the device.</summary>
Public Class LcdScreenConfigurationTests

    <Fact>
    Public Sub AddingOrRemovingAFavoriteGroupIsAChange()
        Dim saved As New LcdScreenCustomizableConfigHolder()
        saved.AboutPageImage = Nothing
        Dim current = saved.Clone()

        current.FavoriteGroups.Add(New LcdScreenFavoriteGroupInfo("Lights"))
        Assert.True(current.IsDifferent(saved))

        saved.FavoriteGroups.Add(New LcdScreenFavoriteGroupInfo("Lights"))
        ' The second check is the other direction: now the saved side has a group the current side
        ' lacks.
        current.FavoriteGroups.Clear()
        Assert.True(current.IsDifferent(saved))
    End Sub

    <Fact>
    Public Sub EncodedImageEndsThreeBytesPastAFourByteBoundary()
        Using image As New Bitmap(5, 3)
            Using encoder As New LcdImageEncoder(image)
                encoder.TargetImageSize = New Size(5, 3)
                Dim data As Byte() = encoder.GetRleEncodedImageData()

                ' After the first 8 bytes the length must leave 3 when divided by 4, so a length
                ' of 8 + 4n + 3 bytes.
                Assert.Equal(3, (data.Length - 8) Mod 4)
            End Using
        End Using
    End Sub

End Class
