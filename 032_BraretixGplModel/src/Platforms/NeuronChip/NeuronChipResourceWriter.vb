' Adapts the base resource writer to NeuronChip resources by overriding its hooks. Each resource
' type is mapped to a fixed numeric id, and that id also picks the prefix for the resource's name.
' Network-variable resources get extra NvType and TypeIndex elements. DRF formats are written as
' LonFormat values, switched to the project's SI or US defaults when auto-selection is on. All
' output goes through the inherited Writer.
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data.Lon

Namespace Platforms.NeuronChip
Public Class NeuronChipResourceWriter
    Inherits Braretix.Gpl.Model.Platforms.ResourceWriter

    Public Sub New(ByVal project As Project)
        MyBase.New(project)
    End Sub

    Public Sub New(ByVal project As Project, ByVal resources As IEnumerable(Of Braretix.Gpl.Model.Configuration.ResourceUsageInfo))
        MyBase.New(project, resources)
    End Sub

    ''' <summary>
    ''' Only resources that implement INetworkVariableChangeableType add anything here; for every
    ''' other resource this hook writes nothing.
    ''' </summary>
    Protected Overrides Sub InternalWritePoint(ByVal resource As Braretix.Gpl.Model.Configuration.ResourceUsageInfo)

        If TypeOf (resource) Is INetworkVariableChangeableType Then
            WriteNvFormatType(CType(resource, INetworkVariableChangeableType))
        End If

    End Sub

    Private Sub WriteNvFormatType(ByVal resource As INetworkVariableChangeableType)

        ' A standard format is written as a bare type name. Any other format becomes an element
        ' whose pid and scope attributes carry the program id and the integer value of the scope,
        ' with the type name as its text.
        If resource.NvType.IsStandardFormat Then
            Writer.WriteElementString("NvType", resource.NvType.TypeName)
        Else
            Writer.WriteStartElement("NvType")
            Writer.WriteAttributeString("pid", resource.NvType.ProgramId.ProgramId)
            Writer.WriteAttributeString("scope", CInt(resource.NvType.Scope))
            Writer.WriteValue(resource.NvType.TypeName)
            Writer.WriteEndElement()
        End If

        ' TypeIndex follows NvType in both branches and comes from the type's root node.
        Writer.WriteElementString("TypeIndex", resource.NvType.TypeRootNode.NodeInfo.TypeIndex)

    End Sub

    ''' <summary>
    ''' Select Case on a Type compares for equality, so only these exact runtime types match; a
    ''' subclass of a listed type falls to Case Else. The ids are not in list order: the pressure
    ''' module is 11, the flow sensor 12 and the damper 13.
    ''' </summary>
    Protected Overrides Function GetResourceTypeId(ByVal resource As Configuration.ResourceUsageInfo) As Integer

        Dim resourceValue As Integer

        Select Case resource.GetType
            Case GetType(NeuronChipNetworkVariableInput)
                resourceValue = 1
            Case GetType(NeuronChipNetworkVariableOutput)
                resourceValue = 2
            Case GetType(NeuronChipHardwareInput)
                resourceValue = 3
            Case GetType(NeuronChipHardwareOutput)
                resourceValue = 4
            Case GetType(NeuronChipConstantEnum)
                resourceValue = 5
            Case GetType(NeuronChipConstantNumeric)
                resourceValue = 6
            Case GetType(NeuronChipVariableEnum)
                resourceValue = 7
            Case GetType(NeuronChipVariableNumeric)
                resourceValue = 8
            Case GetType(Configuration.NeuronChip.NeuronChipSmartSensorOutputResource)
                resourceValue = 9
            Case GetType(Configuration.NeuronChip.NeuronChipWirelessInputResource)
                resourceValue = 10
            Case GetType(Configuration.NeuronChip.NeuronChipVavFlowSensorResource)
                resourceValue = 12
            Case GetType(Configuration.NeuronChip.NeuronChipVavDamperResource)
                resourceValue = 13
            Case GetType(Configuration.NeuronChip.NeuronChipVavPressureModuleResource)
                resourceValue = 11

            ' An unmapped type yields 0, and its full name is written only to debug output.
            Case Else
                resourceValue = 0
                Diagnostics.Debug.WriteLine("Resource: " & resource.GetType.FullName)
        End Select

        Return (resourceValue)

    End Function

    ''' <summary>
    ''' Starts from the base name and prefixes it according to the type id. For example, a flow
    ''' sensor whose base name is "3" becomes "Flow3".
    ''' </summary>
    Protected Overrides Function GetResourceName(ByVal resource As Braretix.Gpl.Model.Configuration.ResourceUsageInfo) As String

        Dim Name As String = MyBase.GetResourceName(resource)

        Select Case GetResourceTypeId(resource)
            Case 10
                Name = CType(resource, Configuration.NeuronChip.NeuronChipWirelessInputResource).GetModuleResource.Name & Name
            Case 11
                Name = "Pressure" & Name
            Case 12
                Name = "Flow" & Name
            ' For a hardware output with a floating resource, this method recurses on that
            ' resource, so its own prefix rules apply first. A floating resource named "A" and an
            ' output named "Out" give "A_Out".
            Case 4
                If CType(resource, Configuration.NeuronChip.NeuronChipHardwareOutput).GetFloatingResource IsNot Nothing Then
                    'Pour avoir signaux d'entrï¿½ Piloter Compatible under Piloter_
                    'With Channel_ResourceName
                    Name = GetResourceName(CType(resource, Configuration.NeuronChip.NeuronChipHardwareOutput).GetFloatingResource) & "_" & Name
                End If
        End Select

        Return (Name)

    End Function

    ''' <summary>
    ''' The auto-select unit switch is applied to the object returned by Clone, not to
    ''' resourceFormat.Format itself.
    ''' </summary>
    Protected Overrides Sub WriteDrfFormat(ByVal resourceFormat As DrfFormat)

        Dim FormatInfo As Braretix.Network.Data.Lon.TypeFormatInfo = resourceFormat.Format.Clone
        ' These attributes go on the element that is already open, so they must be written before
        ' any Value child.
        Writer.WriteAttributeString("typeId", 1)
        Writer.WriteAttributeString("type", "LonFormat")

        If resourceFormat.AutoSelect Then
            ' A Metric project gets the SI defaults; any other measurement system gets the US
            ' defaults.
            If Project.MeasurementSystem = Network.Data.MeasurementSystem.Metric Then
                FormatInfo.ChangeToDefaultSI()
            Else
                FormatInfo.ChangeToDefaultUS()
            End If
        End If

        ' A standard format returns early with just its name. Otherwise pid and scope are written
        ' as attributes, following the same pattern as NvType.
        If FormatInfo.IsStandardFormat Then
            Writer.WriteElementString("Value", FormatInfo.FormatName)
            Return
        End If

        Writer.WriteStartElement("Value")
        Writer.WriteAttributeString("pid", FormatInfo.ProgramId.ProgramId)
        Writer.WriteAttributeString("scope", CInt(FormatInfo.Scope))
        Writer.WriteValue(FormatInfo.FormatName)
        Writer.WriteEndElement()

    End Sub

End Class

End Namespace
