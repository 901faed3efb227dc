' Defines four concrete resource grids for the NeuronChip platform. Each one only names itself and
' registers, in Initialize, the resource types it lists and its columns in display order. The base
' ResourceViewGrid constructor calls Initialize, then loads, sorts, refreshes and prints rows from
' those lists.
Imports Braretix.Gpl.Model.Configuration.NeuronChip

Namespace UIPlatforms.ResourceViewers.NeuronChip

    ''' <summary>
    ''' Grid of the NeuronChip wireless inputs.
    ''' </summary>
    Public Class WirelessInputViewer
        Inherits ResourceViewGrid

        ''' <summary>
        ''' The base grid also uses this name as the title of its quick report.
        ''' </summary>
        Public Overrides ReadOnly Property ViewerName() As String
            Get
                Return "Wireless Inputs"
            End Get
        End Property

        ''' <summary>
        ''' This runs from the base constructor, before any field initializer of this class would
        ''' run.
        ''' </summary>
        Protected Overrides Sub Initialize()
            ' The base check uses IsAssignableFrom, so subclasses of this type are listed as well.
            SupportedResourceTypes.Add(GetType(NeuronChipWirelessInputResource))

            ' Column order is display order. The first column, Number, is the one the base grid
            ' sorts ascending when rows are added or reloaded.
            ResourceGridColumns.Add(New ResourceNumberGridColumn("Number", Me, "Number"))
            ResourceGridColumns.Add(New NameGridColumn("Name", Me, "Name"))
            ResourceGridColumns.Add(New DescriptionGridColumn("Description", Me, "Description"))
            ResourceGridColumns.Add(New FormatGridColumn("Format", Me, "Format"))
            ' Commissioned is shown for wireless inputs and smart sensor inputs only; the network
            ' variable and variable grids have no such column.
            ResourceGridColumns.Add(New CommissionnedGridColumn("Commissioned", Me, "Commissioned"))
        End Sub
    End Class

    ''' <summary>
    ''' Grid of the values the smart sensors give the NeuronChip.
    ''' </summary>
    Public Class SmartSensorInputsViewer
        Inherits ResourceViewGrid

        Public Overrides ReadOnly Property ViewerName() As String
            Get
                Return "Smart Sensor Inputs"
            End Get
        End Property

        Protected Overrides Sub Initialize()
            ' The grid lists resources of the smart sensor output type under the "Smart Sensor
            ' Inputs" name.
            SupportedResourceTypes.Add(GetType(NeuronChipSmartSensorOutputResource))

            ResourceGridColumns.Add(New ResourceNumberGridColumn("Number", Me, "Number"))
            ResourceGridColumns.Add(New NameGridColumn("Name", Me, "Name"))
            ResourceGridColumns.Add(New DescriptionGridColumn("Description", Me, "Description"))
            ResourceGridColumns.Add(New FormatGridColumn("Format", Me, "Format"))
            ResourceGridColumns.Add(New CommissionnedGridColumn("Commissioned", Me, "Commissioned"))
        End Sub
    End Class

    ''' <summary>
    ''' Grid of the NeuronChip network variable inputs and outputs.
    ''' </summary>
    Public Class NetworkVariablesViewer
        Inherits ResourceViewGrid

        Public Overrides ReadOnly Property ViewerName() As String
            Get
                Return "Network Variables"
            End Get
        End Property

        Protected Overrides Sub Initialize()
            ' The base grid gathers rows type by type, so inputs come before outputs until the
            ' Number sort reorders them.
            SupportedResourceTypes.Add(GetType(NeuronChipNetworkVariableInput))
            SupportedResourceTypes.Add(GetType(NeuronChipNetworkVariableOutput))

            ResourceGridColumns.Add(New ResourceNumberGridColumn("Number", Me, "Number"))
            ResourceGridColumns.Add(New NameGridColumn("Name", Me, "Name"))
            ResourceGridColumns.Add(New DescriptionGridColumn("Description", Me, "Description"))
            ResourceGridColumns.Add(New FormatGridColumn("Format", Me, "Format"))
        End Sub
    End Class

    ''' <summary>
    ''' Grid of the NeuronChip numeric and enumerated variables.
    ''' </summary>
    Public Class VariablesViewer
        Inherits ResourceViewGrid

        Public Overrides ReadOnly Property ViewerName() As String
            Get
                Return "Variables"
            End Get
        End Property

        Protected Overrides Sub Initialize()
            ' Numeric and enumerated variables share one grid and the same four columns.
            SupportedResourceTypes.Add(GetType(NeuronChipVariableNumeric))
            SupportedResourceTypes.Add(GetType(NeuronChipVariableEnum))

            ResourceGridColumns.Add(New ResourceNumberGridColumn("Number", Me, "Number"))
            ResourceGridColumns.Add(New NameGridColumn("Name", Me, "Name"))
            ResourceGridColumns.Add(New DescriptionGridColumn("Description", Me, "Description"))
            ResourceGridColumns.Add(New FormatGridColumn("Format", Me, "Format"))
        End Sub
    End Class

End Namespace
