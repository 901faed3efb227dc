' Turns an ObjectProperty into a SimpleVariable and builds variable names for properties.
' CreateVariableFromProperty picks a String, Boolean, Enum or Numeric builder from the property's
' value type and attributes. Each builder copies the display name, name and current value, then
' maps MaxLength, Range, NumericPrecision, enum-member and unit information onto the variable's
' Use... flags and settings. The GetVariableNameFromProperty overloads all lead to one
' five-argument version. That version joins an optional root container name with an alias, display
' name or raw name.
Imports Braretix.Gpl.Info
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Queries
Imports Braretix.Shared.Tools

Namespace Configuration.Variables
    Public Class SimpleVariableCreationHelper

        ''' <summary>
        ''' Returns Nothing when the value type matches no case, so callers must handle a missing
        ''' variable. An empty or null name falls back to the property's display name, or to its
        ''' Name when that is empty. It does not fall back to the identifier-style name that
        ''' GetVariableNameFromProperty builds.
        ''' </summary>
        Public Shared Function CreateVariableFromProperty(prop As ObjectProperty, project As Project, name As String) As SimpleVariable
            If String.IsNullOrEmpty(name) Then
                name = GetVariableDisplayNameFromProperty(prop)
            End If

            Dim newVariable As SimpleVariable

            ' Select Case True takes the first case that is true, so order matters. A String or
            ' Boolean property never reaches the enum case. A property with
            ' CustomEnumProviderAttribute becomes an Enum variable even when its value type is
            ' numeric.
            Select Case True
                Case prop.ValueType Is GetType(String)
                    newVariable = CreateStringVariableFromProperty(prop, project, name)
                Case prop.ValueType Is GetType(Boolean)
                    newVariable = CreateBooleanVariableFromProperty(prop, project, name)
                Case prop.ValueType.IsEnum OrElse prop.HasAttribute(Of CustomEnumProviderAttribute)
                    newVariable = CreateEnumVariableFromProperty(prop, project, name)
                Case prop.ValueType.IsEnum OrElse SimpleVariable.NumericTypes.Contains(prop.ValueType)
                    newVariable = CreateNumericVariableFromProperty(prop, project, name)
                Case Else
                    newVariable = Nothing
            End Select

            Return newVariable
        End Function

        Private Shared Function CreateStringVariableFromProperty(prop As ObjectProperty, project As Project, name As String) As SimpleVariable
            Dim newVariable As SimpleVariable = New SimpleVariable()
            ' DisplayName always comes from the property itself, while Name takes the name that
            ' may have been supplied by the caller, so the two can differ.
            newVariable.DisplayName.Value = GetVariableDisplayNameFromProperty(prop)
            newVariable.Name.Value = name
            newVariable.SimpleValueType.Value = SimpleVariableType.String
            newVariable.Value.Value = prop.Value

            ' A MaxLength attribute turns on length limiting; without one, UseMaxLength and
            ' MaxLength keep whatever defaults SimpleVariable gives them.
            Dim maxLengthAttribute As MaxLengthAttribute = prop.GetAttribute(Of MaxLengthAttribute)()
            If maxLengthAttribute IsNot Nothing Then
                newVariable.UseMaxLength.Value = True
                newVariable.MaxLength.Value = maxLengthAttribute.MaxLength
            End If

            Return newVariable
        End Function

        Private Shared Function CreateBooleanVariableFromProperty(prop As ObjectProperty, project As Project, name As String) As SimpleVariable
            Dim newVariable As SimpleVariable = New SimpleVariable()
            newVariable.DisplayName.Value = GetVariableDisplayNameFromProperty(prop)
            newVariable.Name.Value = name
            newVariable.SimpleValueType.Value = SimpleVariableType.Boolean
            newVariable.Value.Value = prop.Value

            Return newVariable
        End Function

        Private Shared Function CreateNumericVariableFromProperty(prop As ObjectProperty, project As Project, name As String) As SimpleVariable
            Dim newVariable As SimpleVariable = New SimpleVariable()
            newVariable.DisplayName.Value = GetVariableDisplayNameFromProperty(prop)
            newVariable.Name.Value = name
            newVariable.SimpleValueType.Value = SimpleVariableType.Numeric
            newVariable.Value.Value = prop.Value

            Dim rangeAttribute = prop.GetAttribute(Of RangeAttribute)()
            If rangeAttribute IsNot Nothing Then
                Dim min As Double = rangeAttribute.MinimumValue
                Dim max As Double = rangeAttribute.MaximumValue

                Dim propertyWithUnit = TryCast(prop, IPropertyWithUnits)
                ' Only properties that expose BaseUnits have their bounds converted with
                ' BaseUnits.ConvertValue into the property's Units; others keep the attribute's
                ' numbers as written.
                If propertyWithUnit IsNot Nothing AndAlso propertyWithUnit.BaseUnits IsNot Nothing Then
                    ' A bound at or beyond the Single limits is treated as unbounded and widened
                    ' to the Double limit instead of going through unit conversion. For example, a
                    ' minimum of Single.MinValue becomes Double.MinValue, while a minimum of 0 is
                    ' converted.
                    If min > Single.MinValue Then
                        min = propertyWithUnit.BaseUnits.ConvertValue(min, propertyWithUnit.Units)
                    Else
                        min = Double.MinValue
                    End If

                    If max < Single.MaxValue Then
                        max = propertyWithUnit.BaseUnits.ConvertValue(max, propertyWithUnit.Units)
                    Else
                        max = Double.MaxValue
                    End If
                End If

                newVariable.UseRange.Value = True
                newVariable.Minimum.Value = min
                newVariable.Maximum.Value = max
            End If

            Dim precisionAttribute = prop.GetAttribute(Of NumericPrecisionAttribute)()
            If precisionAttribute IsNot Nothing Then
                newVariable.UsePrecision.Value = True
                newVariable.Precision.Value = precisionAttribute.NumberOfDecimals
            End If

            ' Units are turned on under the same BaseUnits test as the range conversion. The SI
            ' and US unit ids come from GetVariableUnitIdFromProperty, one call per measurement
            ' system.
            If TryCast(prop, IPropertyWithUnits) IsNot Nothing AndAlso DirectCast(prop, IPropertyWithUnits).BaseUnits IsNot Nothing Then
                newVariable.UseUnits.Value = True
                newVariable.SiUnit.Value = GetVariableUnitIdFromProperty(prop, MeasurementSystem.Metric)
                newVariable.UsUnit.Value = GetVariableUnitIdFromProperty(prop, MeasurementSystem.US)
            End If

            Return newVariable
        End Function

        Private Shared Function CreateEnumVariableFromProperty(prop As ObjectProperty, project As Project, name As String) As SimpleVariable
            Dim newVariable As SimpleVariable = New SimpleVariable()
            newVariable.DisplayName.Value = GetVariableDisplayNameFromProperty(prop)
            newVariable.Name.Value = name
            newVariable.SimpleValueType.Value = SimpleVariableType.Enum

            ' Enum range bounds are copied as they are, with no unit handling.
            Dim rangeAttribute = prop.GetAttribute(Of RangeAttribute)()
            If rangeAttribute IsNot Nothing Then
                newVariable.UseRange.Value = True
                newVariable.Minimum.Value = rangeAttribute.MinimumValue
                newVariable.Maximum.Value = rangeAttribute.MaximumValue
            End If

            ' A custom provider takes precedence over the enum type's own members, in the same
            ' order CreateVariableFromProperty checks them. Members are appended to whatever list
            ' the new variable starts with.
            If prop.HasAttribute(Of CustomEnumProviderAttribute) Then
                Dim enumMembers = prop.GetAttribute(Of CustomEnumProviderAttribute)().GetEnumMembers(prop)
                For Each m In enumMembers
                    newVariable.EnumMembers.Value.Add(New VariableEnumMember(m.Name, m.NumericValue))
                Next
            ElseIf prop.ValueType.IsEnum Then
                For Each m In EnumTools.GetEnumMembersUsingDescription(prop.ValueType)
                    ' The description-based pair is added with its Value in the name position and
                    ' its Key in the numeric position. These are the same slots the provider
                    ' branch fills from Name and NumericValue.
                    newVariable.EnumMembers.Value.Add(New VariableEnumMember(m.Value, m.Key))
                Next
            End If

            ' Value is assigned only after EnumMembers is filled. If the assignment throws, the
            ' exception is discarded and the variable is still returned with its members.
            Try
                newVariable.Value.Value = prop.Value
            Catch ex As Exception
                '  Can happen if cannot convert Enum value
            End Try

            Return newVariable
        End Function

        ''' <summary>
        ''' Defaults to prefixing with the root container name.
        ''' </summary>
        Public Shared Function GetVariableNameFromProperty(prop As ObjectProperty) As String
            Return GetVariableNameFromProperty(prop, True)
        End Function

        ''' <summary>
        ''' Passes no alias resolver and an empty path, so the five-argument overload skips the
        ''' alias lookup and uses the display name or Name.
        ''' </summary>
        Public Shared Function GetVariableNameFromProperty(prop As ObjectProperty, prefixWithRootContainerName As Boolean) As String
            Return GetVariableNameFromProperty(prop, Nothing, prop.FurthestOwner(Of IObjectPropertyContainer)(), String.Empty, prefixWithRootContainerName)
        End Function

        Public Shared Function GetVariableNameFromProperty(prop As ObjectProperty, variableNameResolver As ObjectTypePropertyNameAliasCollection) As String
            Return GetVariableNameFromProperty(prop, variableNameResolver, True)
        End Function

        ''' <summary>
        ''' The alias lookup key is the property's hierarchical query path relative to its furthest
        ''' IObjectPropertyContainer owner, built by ObjectPropertyQueryHelper.
        ''' </summary>
        Public Shared Function GetVariableNameFromProperty(prop As ObjectProperty, variableNameResolver As ObjectTypePropertyNameAliasCollection, prefixWithRootContainerName As Boolean) As String
            Dim rootContainer = prop.FurthestOwner(Of IObjectPropertyContainer)()

            Dim query = ObjectPropertyQueryHelper.BuildPropertyQuery(rootContainer, prop, New QueryBuildingOptions With {
                                                                     .RepresentationMode = QueryRepresentation.Hierarchical})

            Return GetVariableNameFromProperty(prop, variableNameResolver, rootContainer, query, prefixWithRootContainerName)
        End Function

        ''' <summary>
        ''' Builds the root prefix, then an underscore, then the alias, display name or raw Name, in
        ''' that order of priority. Spaces are stripped from every part except the raw Name.
        ''' Example: root "Pump 1", no alias and display name "Flow Rate" give "Pump1_FlowRate" with
        ''' prefixing on and "FlowRate" with it off. EnsureVariableNameValidity then processes the
        ''' result.
        ''' </summary>
        Public Shared Function GetVariableNameFromProperty(prop As ObjectProperty, variableNameResolver As ObjectTypePropertyNameAliasCollection, rootContainer As IObjectPropertyContainer, propertyPath As String, prefixWithRootContainerName As Boolean) As String
            Dim variableName As New Text.StringBuilder()
            Dim aliasName As String = String.Empty

            ' The alias lookup needs all three of resolver, root container and path, and is keyed
            ' by the root container's runtime type.
            If variableNameResolver IsNot Nothing AndAlso rootContainer IsNot Nothing AndAlso Not String.IsNullOrEmpty(propertyPath) Then
                Dim aliasNameInfo = variableNameResolver.GetObjectPropertyNameAlias(rootContainer.GetType(), propertyPath)
                If aliasNameInfo IsNot Nothing Then
                    aliasName = aliasNameInfo.PropertyNameAlias
                End If
            End If

            If prefixWithRootContainerName AndAlso rootContainer IsNot Nothing AndAlso Not String.IsNullOrEmpty(rootContainer.Name) Then
                variableName.Append(rootContainer.Name.Replace(" ", ""))
            End If

            If Not String.IsNullOrEmpty(aliasName) Then
                ' A nonzero length means a prefix was written, so the underscore only ever appears
                ' between two parts.
                If variableName.Length Then
                    variableName.Append("_")
                End If
                variableName.Append(aliasName.Replace(" ", ""))
            ElseIf Not String.IsNullOrEmpty(prop.DisplayName) Then
                If variableName.Length Then
                    variableName.Append("_")
                End If
                variableName.Append(prop.DisplayName.Replace(" ", ""))
            Else
                If variableName.Length Then
                    variableName.Append("_")
                End If
                variableName.Append(prop.Name)
            End If

            Return Variable.EnsureVariableNameValidity(variableName.ToString())
        End Function

        Private Shared Function GetVariableDisplayNameFromProperty(prop As ObjectProperty) As String
            If Not String.IsNullOrEmpty(prop.DisplayName) Then
                Return prop.DisplayName
            End If
            Return prop.Name
        End Function

        ''' <summary>
        ''' Starts from no_units, then takes the property's own Units id. That id is replaced by the
        ''' group's base US or SI unit when one exists for the requested system. So a property shown
        ''' in a non-base unit still yields the group's base unit, and a property without Units
        ''' yields no_units.
        ''' </summary>
        Private Shared Function GetVariableUnitIdFromProperty(prop As ObjectProperty, measurementSystem As MeasurementSystem) As EngineeringUnits
            Dim defaultUnit As EngineeringUnits = EngineeringUnits.no_units

            Dim propertyWithUnit = TryCast(prop, IPropertyWithUnits)
            If propertyWithUnit IsNot Nothing AndAlso propertyWithUnit.Units IsNot Nothing Then
                defaultUnit = propertyWithUnit.Units.Id

                If propertyWithUnit.Units.Group.BaseUsUnit IsNot Nothing AndAlso measurementSystem = MeasurementSystem.US Then
                    defaultUnit = propertyWithUnit.Units.Group.BaseUsUnit.Id
                ElseIf propertyWithUnit.Units.Group.BaseSiUnit IsNot Nothing AndAlso measurementSystem = MeasurementSystem.Metric Then
                    defaultUnit = propertyWithUnit.Units.Group.BaseSiUnit.Id
                End If
            End If

            Return defaultUnit
        End Function

    End Class
End Namespace
