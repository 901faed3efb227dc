Imports System.Drawing
Imports Braretix.Gpl.Conversion.Gfx
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units

''' <summary>A project converted to the other measurement system by the conversion rules.</summary>
Public Class ProjectConversionTests

    <Fact>
    Public Sub MetricProjectConvertedToUS()
        Dim project As New Project()
        Dim sheet As New DrawingDocument("AHU")
        Dim block As New SimpleCompositeBlock()
        sheet.Shapes.Add(block)
        project.Documents.Add(sheet)
        ' A BACnet controller's project, as GFX saves it: converted on a free device of that model.
        project.Properties.CustomProperties.WriteProperty("DeviceModelType", "Controller")
        Dim port = block.CreateExportedInput("Supply", PortType.Numeric, Point.Empty, False)
        port.Format = New EngineeringUnitsFormat(EngineeringUnits.DegreesCelsius)

        ProjectConvertor.Convert(project, MeasurementSystem.US)

        Assert.Equal(MeasurementSystem.US, project.MeasurementSystem)
        Assert.Equal(EngineeringUnits.DegreesFahrenheit, CType(port.Format, EngineeringUnitsFormat).Units.Id)
    End Sub

End Class
