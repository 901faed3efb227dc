' Builds LiveBacnetVariable instances and their default names from BACnet object resources.
' CreateVariableFromResource sets the target object type, instance and property, then fills either
' engineering units or enumeration members from the resource format. The overloads without a
' property identifier use PresentValue.
Imports Braretix.Gpl.Model.Configuration.Common.Variables
Imports Braretix.Gpl.Model.Configuration.Variables
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units

Namespace Configuration.Common.Variables
  Public Class LiveBacnetVariableCreationHelper
    Private Shared DefaultPropertyIdentifier As PropertyIdentifier = PropertyIdentifier.PresentValue
    Public Shared Function CreateVariableFromResource(resource As ResourceUsageInfo, variableName As String) As LiveBacnetVariable

      Return CreateVariableFromResource(resource, DefaultPropertyIdentifier, variableName)

    End Function
    Public Shared Function CreateVariableFromResource(resource As ResourceUsageInfo, propId As PropertyIdentifier, variableName As String) As LiveBacnetVariable

      ' DirectCast throws InvalidCastException when the resource does not implement
      ' IBacnetObjectResource.
      Dim objResource As IBacnetObjectResource = DirectCast(resource, IBacnetObjectResource)

      Dim variable As New LiveBacnetVariable
      ' All settings are made inside one update, which is closed in Finally even if a step throws.
      variable.BeginUpdate()
      Try
        variable.Name.Value = variableName
        variable.Target.Value.ObjectType.Value = objResource.ObjectType
        variable.Target.Value.ObjectInstance.Value = objResource.ObjectInstance
        variable.Target.Value.PropertyIdentifier.Value = propId

        Select Case True

          Case TypeOf resource.ResourceFormat Is EngineeringUnitsFormat
            variable.UseUnits.Value = True
            Dim eu As Unit = DirectCast(resource.ResourceFormat, EngineeringUnitsFormat).Units
            ' The group's base unit replaces the resource unit only when the group has different
            ' base units and defines that base unit; otherwise the resource unit's Id is kept. The
            ' same rule applies to US units.
            variable.SiUnit.Value = If(eu.Group.HasDifferentBaseUnits AndAlso eu.Group.BaseSiUnit IsNot Nothing, eu.Group.BaseSiUnit.Id, eu.Id)
            variable.UsUnit.Value = If(eu.Group.HasDifferentBaseUnits AndAlso eu.Group.BaseUsUnit IsNot Nothing, eu.Group.BaseUsUnit.Id, eu.Id)

          Case Else
            ' Boolean formats number states from 0 and others from 1. Off, On in a boolean format
            ' give Off=0, On=1, while Low, Mid, High otherwise give 1, 2, 3.
            Dim fromValue As Integer = If(TypeOf resource.ResourceFormat Is BooleanFormat, 0, 1)
            Dim states As List(Of String) = EnumStatesHelper.GetStatesFromFormat(resource.ResourceFormat, resource.Project)
            If states.Count > 0 Then
              ' Existing members are cleared only when the format yields states.
              If variable.EnumMembers.Value.Count > 0 Then variable.EnumMembers.Value.Clear()
              For Each enumName As String In states
                variable.EnumMembers.Value.Add(New VariableEnumMember(enumName, fromValue))
                fromValue += 1
              Next
            End If

        End Select

      Finally
        variable.EndUpdate()
      End Try

      Return variable

    End Function

    Public Shared Function GetVariableNameFromResource(resource As ResourceUsageInfo) As String
      Return GetVariableNameFromResource(resource, DefaultPropertyIdentifier)
    End Function
    Public Shared Function GetVariableNameFromResource(resource As ResourceUsageInfo, propId As PropertyIdentifier) As String
      ' GetName returns the enum member name, so a resource named Room1 with PresentValue gives
      ' Room1_PresentValue before EnsureVariableNameValidity processes it.
      Return Global.Braretix.Gpl.Model.Configuration.Variables.Variable.EnsureVariableNameValidity(resource.Name & "_" & PropertyIdentifier.GetName(propId.GetType, propId))
    End Function

  End Class
End Namespace
