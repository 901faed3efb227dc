' Builds the EnOcean platform's toolbox, whose constructor adds one named group and puts in it a
' single element linking the "EnOcean Device" entry to the EnOceanDevice type.
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.EnOcean
Imports Braretix.Gpl.Model.Toolboxes

Namespace Model.Platforms.IP.EnOcean

    Public Class EnOceanToolbox
        Inherits Toolbox

#Region "Public constructors and destructors"

        Public Sub New()
            MyBase.New()
            ' A single "Inputs & Outputs" group holds the one EnOcean Device element.
            Dim io As New ToolboxGroup With {.Name = "Inputs & Outputs"}

            Groups.Add(io)


            ' GetType stores the EnOceanDevice class itself in Type, not an instance of it.
            io.Elements.Add(New ToolboxElement With {.Name = "EnOcean Device", .Type = GetType(EnOceanDevice)})

        End Sub

#End Region

    End Class

End Namespace
