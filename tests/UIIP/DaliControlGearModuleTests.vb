' Adds two catalogue entries to the shared module list, one with a DALI light output and one with
' a 0-10 V output. It then asks the resource helper which module ids are addressable, including an
' id that was never added.
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP

''' <summary>The DALI control-gear link (040) lists gears only for a module whose catalogue entry drives a DALI light output.</summary>
Public Class DaliControlGearModuleTests

    ''' <summary>
    ''' Builds a one-output catalogue entry whose OutputType system property holds the enum's
    ''' integer value, and appends it to the static LightAndSunblindModules list, so it stays there
    ''' for any later lookup.
    ''' </summary>
    Private Shared Sub AddModule(id As Integer, outputType As LightAndSunblindOutputType)
        Dim doc As New XmlDocument()
        doc.LoadXml($"<LightAndSunblindModule name=""Test {id}"" id=""{id}""><LightOutput name=""L1"" typeId=""1""><SystemProperty bindTo=""OutputType"" value=""{CInt(outputType)}""/></LightOutput></LightAndSunblindModule>")
        LightAndSunblindModuleManager.LightAndSunblindModules.Add(New LightAndSunblindModuleInfo(doc.DocumentElement))
    End Sub

    <Fact>
    Public Sub OnlyADaliModuleIsAddressable()
        AddModule(9701, LightAndSunblindOutputType.LightDALI)
        AddModule(9702, LightAndSunblindOutputType.LightDimming0_10V)
        Assert.True(BacnetIPLightAndSunblindResourceHelper.IsAddressableLightOutputType(9701))
        Assert.False(BacnetIPLightAndSunblindResourceHelper.IsAddressableLightOutputType(9702))
        ' 9703 was never added, so an unknown id also gives False.
        Assert.False(BacnetIPLightAndSunblindResourceHelper.IsAddressableLightOutputType(9703))
    End Sub

End Class
