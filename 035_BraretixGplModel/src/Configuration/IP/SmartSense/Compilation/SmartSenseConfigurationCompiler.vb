Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Network.Data.Units

Namespace Configuration.IP.SmartSense.Compilation
    ''' <summary>
    ''' One instance holds a fixed list of two phases and its own extension instances, so it can
    ''' compile several projects in turn; each Compile call gets fresh compilation data, and
    ''' therefore a fresh output and a fresh set of validated entities.
    ''' </summary>
    Public Class SmartSenseConfigurationCompiler

#Region "Private Classes"
        ''' <summary>
        ''' Pairs a display name with the method that performs a step, so Compile can run the steps
        ''' in a loop and put the failing step's name into the critical error it records for an
        ''' unexpected exception.
        ''' </summary>
        Private Class CompilationPhase

            ''' <summary>
            ''' Only read by Compile to build the text of the critical error when this phase throws
            ''' an unhandled exception.
            ''' </summary>
            Public ReadOnly Property Name() As String
                Get
                    Return m_Name
                End Get
            End Property
            Private m_Name As String

            ''' <summary>
            ''' The instance method of the owning compiler that does the actual work; it receives
            ''' the same compilation data object as every other phase of the run, which is how
            ''' phases pass results to each other.
            ''' </summary>
            Private m_Callback As Action(Of SmartSenseConfigurationCompilationData)

            ''' <summary>
            ''' Neither argument is checked; a Nothing callback would only fail when Execute is
            ''' called, and Compile would then report it as an unhandled exception in this phase.
            ''' </summary>
            Public Sub New(ByVal name As String, ByVal callback As Action(Of SmartSenseConfigurationCompilationData))
                m_Name = name
                m_Callback = callback
            End Sub

            ''' <summary>
            ''' Any exception from the callback is not caught here but passes straight to the try
            ''' block in Compile, which decides the result from the exception type.
            ''' </summary>
            Public Sub Execute(ByVal compilationData As SmartSenseConfigurationCompilationData)
                m_Callback.Invoke(compilationData)
            End Sub

        End Class
#End Region

        ''' <summary>
        ''' Shared by every compiler in the process; it is read only when a compiler is constructed,
        ''' so registering or unregistering a type changes only compilers created afterwards, never
        ''' the extensions of existing instances.
        ''' </summary>
        Private Shared _ExtensionTypes As List(Of System.Type) = New List(Of System.Type)

        ''' <summary>
        ''' Shared by all instances, so CurrentlyWithinCompilationScope reflects a Compile call in
        ''' progress on any compiler, not just this one.
        ''' </summary>
        Private Shared _CompilationMonitor As New ConcurrentExecutionScopeMonitor

        ''' <summary>
        ''' True while execution is inside the Using block of a Compile call, as tracked by the
        ''' shared monitor; code run during a compilation, such as entity validation, can query it
        ''' without holding a compiler reference.
        ''' </summary>
        Public Shared ReadOnly Property CurrentlyWithinCompilationScope() As Boolean
            Get
                Return _CompilationMonitor.CurrentlyWithinScope
            End Get
        End Property

        Public ReadOnly Property Platform() As IPPlatform
            Get
                Return m_Platform
            End Get
        End Property
        Private m_Platform As IPPlatform

        ''' <summary>
        ''' Filled once in the constructor, and its order is the execution order: analysis must come
        ''' first because it throws on critical errors, which keeps Build Output from running on a
        ''' configuration known to be invalid.
        ''' </summary>
        Private m_CompilationPhases As List(Of CompilationPhase) = New List(Of CompilationPhase)

        Public ReadOnly Property Extensions() As IEnumerable(Of ISmartSenseConfigurationCompilerExtension)
            Get
                Return m_Extensions
            End Get
        End Property
        ''' <summary>
        ''' Created in the constructor from the registered types; it stays the same for the life of
        ''' the instance even if CreateExtensions is called again, since that call only returns a
        ''' new list.
        ''' </summary>
        Private m_Extensions As List(Of ISmartSenseConfigurationCompilerExtension)


        ''' <summary>
        ''' The platform is stored before CreateExtensions runs, so it is already readable through
        ''' Platform when the extension constructors receive this instance.
        ''' </summary>
        Public Sub New(ByVal platform As IPPlatform)
            m_Platform = platform

            ' Build the compilation phases list
            m_CompilationPhases.Add(New CompilationPhase("Configuration Analysis", New Action(Of SmartSenseConfigurationCompilationData)(AddressOf Me.AnalyseConfiguration)))
            ' Build Output relies on analysis having passed: if analysis threw, Compile leaves the
            ' loop and this phase never runs.
            m_CompilationPhases.Add(New CompilationPhase("Build Output", New Action(Of SmartSenseConfigurationCompilationData)(AddressOf Me.BuildOutput)))

            ' Create the extensions
            m_Extensions = Me.CreateExtensions
        End Sub

        ''' <summary>
        ''' Runs each phase in order against one shared compilation data object and returns its
        ''' output. Expected stops (invalid configuration, cancellation) and unexpected exceptions
        ''' all end the loop without escaping, so callers read the result on the output rather than
        ''' catching exceptions. Example: analysis records a critical error and throws
        ''' InvalidConfigurationException, the result becomes Failed, Build Output is skipped, and
        ''' the output with its errors is returned.
        ''' </summary>
        Public Function Compile(ByVal project As Project) As SmartSenseConfigurationCompilationOutput

            ' Disposing the scope at the end of the Using block, including on the early Return, is
            ' what lets CurrentlyWithinCompilationScope go back to reporting no compilation for
            ' this call.
            Using New ConcurrentExecutionScope(_CompilationMonitor)

                ' Create the compilation data
                Dim compilationData As New SmartSenseConfigurationCompilationData(Me, project)

                ' Perform the phases
                For Each phase As CompilationPhase In m_CompilationPhases
                    ' The specific exception types are caught before the general Exception
                    ' handler; if the general handler came first, invalid configuration and
                    ' cancellation would be reported as unhandled failures with an extra critical
                    ' error.
                    Try
                        phase.Execute(compilationData)
                    Catch e As InvalidConfigurationException
                        ' This is ok, it means there was an invalid configuration thus we should not go further.
                        compilationData.Output.SetResult(SmartSenseConfigurationCompilationResult.Failed)
                        ' Exit For stops at the first failing phase, so later phases never see
                        ' partial or invalid state from an earlier one.
                        Exit For
                    Catch oce As OperationCanceledException
                        ' This is ok, it means the compilation was canceled thus we should not go further.
                        compilationData.Output.SetResult(SmartSenseConfigurationCompilationResult.Canceled)
                        Exit For
                    Catch ex As Exception
                        ' Only the exception message is kept, prefixed with the phase name; the
                        ' stack trace and inner exceptions are not recorded in the output.
                        compilationData.Output.Errors.AddCritical($"An unhandled exception ocured while performing the '{phase.Name}' phase : {ex.Message}")
                        compilationData.Output.SetResult(SmartSenseConfigurationCompilationResult.Failed)
                        Exit For
                    End Try
                Next

                ' This check covers critical errors added without an exception, for example by an
                ' extension while building output, which would otherwise leave a Succeeded result;
                ' a Failed or Canceled result set in the loop is left unchanged.
                If compilationData.Output.Result = SmartSenseConfigurationCompilationResult.Succeeded AndAlso compilationData.Output.Errors.Criticals.Any Then
                    ' This is ok, it means there where critical error(s) durting the analysis but no exception was thrown.
                    compilationData.Output.SetResult(SmartSenseConfigurationCompilationResult.Failed)
                End If

                ' Return the compilationData output
                Return compilationData.Output

            End Using

        End Function

#Region "Configuration Analysis"

        ''' <summary>
        ''' Validation is split into module analysis and value analysis, in that order, because
        ''' AnalyseValues reads the values present in the output at that point, including anything
        ''' added while the modules were analysed. Errors accumulate across both steps, and only
        ''' afterwards is the whole configuration rejected, so one run reports every problem found
        ''' instead of stopping at the first.
        ''' </summary>
        Private Sub AnalyseConfiguration(ByVal compilationData As SmartSenseConfigurationCompilationData)
            ' 1) Analyse the modules
            Me.AnalyseModules(compilationData)

            ' 2) Analyse the values
            Me.AnalyseValues(compilationData)

            ' Any critical error counts here, whether it came from an entity's own validation,
            ' from an extension, or from the value count check; warnings alone never stop the
            ' compilation.
            If compilationData.Output.Errors.Criticals.Any Then
                ' Notify that the analysis failed
                Throw New InvalidConfigurationException("Critical error(s) ocured during configuration analysis")
            End If
        End Sub

        ''' <summary>
        ''' Turns any exception thrown by the entity's own Validate into a critical error attached
        ''' to that entity instead of letting it reach Compile. Analysis therefore continues over
        ''' the remaining entities and reports all invalid ones; the exception itself is dropped
        ''' after its message is copied.
        ''' </summary>
        Public Sub ValidateEntity(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal entity As ISmartSenseEntity)
            Try
                ' Validate the entity
                entity.Validate()
            Catch e As Exception
                compilationData.Output.Errors.AddCritical(e.Message, entity)
            End Try
        End Sub

        ''' <summary>
        ''' Adds a warning, not a critical error, for each internal value referenced by the
        ''' configuration whose internal index maps to an input type the module does not support.
        ''' Such values are left out by GatherModuleConfigurationValues, so this warning is how the
        ''' user learns of it without the compilation failing.
        ''' </summary>
        Private Sub ValidateModuleConfigurationUnsupportedInputs(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal config As SmartSenseConfigurationResource)
            Dim valueHolder As SmartSenseValueHolder, value As SmartSenseValue, inputType As SmartSenseInputType

            ' Value holders without a value are skipped by the Nothing check in the condition
            ' below.
            For Each valueHolder In config.GetValueHolders(True)
                value = valueHolder.GetValue
                ' AndAlso short-circuits in order: the index is only translated for internal
                ' values, and module support is only checked when the index actually maps to an
                ' input type; an internal index with no input type mapping produces no warning.
                If value IsNot Nothing AndAlso value.DataSourceType.Value = SmartSenseValueDataSourceType.Internal AndAlso SmartSenseInputTypeHelper.TryGetSmartSenseInputTypeFromInternalValue(value.Index, inputType) = True AndAlso [module].SupportsInputType(inputType) = False Then

                    ' Define the source
                    Dim source As ISmartSenseEntity = valueHolder.NearestOwner(Of ISmartSenseEntity)()
                    ' A holder with no owning entity is reported against the configuration itself,
                    ' so every warning has an entity to point at.
                    If source Is Nothing Then source = config

                    ' Add a warning that the input is not supported
                    compilationData.Output.Errors.AddWarning($"{inputType.ToString} is not internally supported by the device: {[module].Name}", source)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Checks the number of system dynamic values recorded in the module's output after its
        ''' configuration was analysed, which is why AnalyseModule calls it last. A module with no
        ''' output yet is skipped. The test is strictly greater than, so exactly the maximum count
        ''' passes and one more adds a critical error, which later makes AnalyseConfiguration throw.
        ''' </summary>
        Private Sub ValidateMaxModuleSystemDynamicValues(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource)
            Dim moduleOutput As SmartSenseModuleCompilationOutput = compilationData.Output.ModuleOutputs.GetModuleCompilationOutput([module])
            Const max As Integer = SmartSenseModuleCompilationOutput.SystemDynamicValuesMaximumCount
            If moduleOutput IsNot Nothing AndAlso moduleOutput.Values.SystemDynamicValues.Count > max Then
                compilationData.Output.Errors.AddCritical($"Maximum number of {max} possible values exceeded.", [module])
            End If
        End Sub

        ''' <summary>
        ''' Checks that each numeric value used by a light group of the definition is a 0 to 100
        ''' percentage range. Values that are not numeric, or not set, are skipped. Every failed
        ''' rule adds its own critical error on the numeric value, so one value can collect several
        ''' errors. Because the same definition may be reached from several modules, the validated
        ''' entities set of the compilation keeps the checks and messages to one pass per
        ''' definition.
        ''' </summary>
        Public Sub ValidateLightGroupDefinition(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal groupDefinition As SmartSenseLightGroupDefinition)

            ' The definition is added to the set after the loop whether or not errors were found,
            ' so a second call in the same compilation does nothing even for an invalid
            ' definition.
            If compilationData.ValidatedEntities.Contains(groupDefinition) = False Then
                Dim numericValue As SmartSenseNumericValue

                ' Groups are checked independently and none of the checks exits early, so every
                ' group and every rule is reported in one pass.
                For Each lightGroup In groupDefinition.LightGroups.Value

                    ' GetValue(Of SmartSenseNumericValue) gives Nothing when there is no numeric
                    ' value to check, and the checks for the light value are then skipped
                    ' entirely.
                    numericValue = lightGroup.LightValue.Value.GetValue(Of SmartSenseNumericValue)
                    If numericValue IsNot Nothing Then
                        ' Check the range requirement
                        If numericValue.UseRange.Value = False Then

                            ' The minimum and maximum checks below also require UseRange, so a
                            ' value with the range disabled gets only this error. Example:
                            ' UseRange off and Minimum 5 gives one error; UseRange on, Minimum 10
                            ' and Maximum 90 gives two, one for each bound.
                            Dim propertyName As String = numericValue.UseRange.DisplayName
                            Dim otherPropertyName As String = lightGroup.LightValue.DisplayName
                            Dim groupName As String = lightGroup.Name.Value
                            Dim definitionName As String = groupDefinition.Name.Value
                            Dim errorMessage As String = $"The property '{propertyName}' needs to be enabled to allow the value to be used as {otherPropertyName} by the group '{groupName}' of the light group definition '{definitionName}'"

                            compilationData.Output.Errors.AddCritical(errorMessage, numericValue)
                        End If

                        ' Check the minimum requirement
                        If numericValue.UseRange.Value AndAlso numericValue.Minimum.Value <> 0 Then

                            Dim propertyName As String = numericValue.Minimum.DisplayName
                            Dim propertyValue As String = "0"
                            Dim otherPropertyName As String = lightGroup.LightValue.DisplayName
                            Dim groupName As String = lightGroup.Name.Value
                            Dim definitionName As String = groupDefinition.Name.Value
                            Dim errorMessage As String = $"The property '{propertyName}' needs to be set to '{propertyValue}' to be used as {otherPropertyName} by the group '{groupName}' of the light group definition '{definitionName}'"

                            compilationData.Output.Errors.AddCritical(errorMessage, numericValue)
                        End If

                        ' Check the maximum requirement
                        If numericValue.UseRange.Value AndAlso numericValue.Maximum.Value <> 100 Then

                            Dim propertyName As String = numericValue.Maximum.DisplayName
                            Dim propertyValue As String = "100"
                            Dim otherPropertyName As String = lightGroup.LightValue.DisplayName
                            Dim groupName As String = lightGroup.Name.Value
                            Dim definitionName As String = groupDefinition.Name.Value
                            Dim errorMessage As String = $"The property '{propertyName}' needs to be set to '{propertyValue}' to be used as {otherPropertyName} by the group '{groupName}' of the light group definition '{definitionName}'"

                            compilationData.Output.Errors.AddCritical(errorMessage, numericValue)
                        End If

                        ' Check the SupportNullValue requirement
                        If groupDefinition.SupportAutoMode.Value <> numericValue.SupportNullValue.Value Then
                            ' The null value setting of the commanded light value must equal the
                            ' definition's auto mode setting in both directions: enabled auto mode
                            ' with null values off fails, and disabled auto mode with null values
                            ' on fails as well. Only the light value is held to this rule; the
                            ' feedback value below is not.
                            Dim propertyName As String = numericValue.SupportNullValue.DisplayName
                            Dim otherPropertyName As String = groupDefinition.SupportAutoMode.DisplayName
                            Dim groupName As String = groupDefinition.Name.Value
                            Dim otherValueName As String = lightGroup.LightValue.DisplayName
                            Dim otherGroupName As String = lightGroup.Name.Value
                            Dim errorMessage As String = $"The property '{propertyName}' needs to match the property '{otherPropertyName}' of the light group definition '{groupName}' to allow the value to be used as {otherValueName} by the group '{otherGroupName}'"

                            compilationData.Output.Errors.AddCritical(errorMessage, numericValue)
                        End If

                        ' Check the Unit requirement
                        If numericValue.Unit.Value <> EngineeringUnits.Percentage Then

                            ' The unit rule does not depend on UseRange, so a value without a
                            ' range can fail both the range and the unit checks.
                            Dim propertyName As String = numericValue.Unit.DisplayName
                            Dim propertyValue As String = UnitsManager.GetUnit(EngineeringUnits.Percentage).ShortName
                            Dim otherPropertyName As String = lightGroup.LightValue.DisplayName
                            Dim groupName As String = lightGroup.Name.Value
                            Dim definitionName As String = groupDefinition.Name.Value
                            Dim errorMessage As String = $"The property '{propertyName}' needs to be set to '{propertyValue}' to allow the value to be used as {otherPropertyName} by the group '{groupName}' of the light group definition '{definitionName}'"

                            compilationData.Output.Errors.AddCritical(errorMessage, numericValue)
                        End If
                    End If

                    ' The feedback value follows the same range, bound and percentage rules as the
                    ' light value, except that its null value setting is not compared with the
                    ' definition's auto mode.
                    numericValue = lightGroup.LightFeedbackValue.Value.GetValue(Of SmartSenseNumericValue)
                    If numericValue IsNot Nothing Then
                        ' Check the range requirement
                        If numericValue.UseRange.Value = False Then

                            Dim propertyName As String = numericValue.UseRange.DisplayName
                            Dim otherPropertyName As String = lightGroup.LightFeedbackValue.DisplayName
                            Dim groupName As String = lightGroup.Name.Value
                            Dim definitionName As String = groupDefinition.Name.Value
                            Dim errorMessage As String = $"The property '{propertyName}' needs to be enabled to allow the value to be used as {otherPropertyName} by the group '{groupName}' of the light group definition '{definitionName}'"

                            compilationData.Output.Errors.AddCritical(errorMessage, numericValue)
                        End If

                        ' Check the minimum requirement
                        If numericValue.UseRange.Value AndAlso numericValue.Minimum.Value <> 0 Then

                            Dim propertyName As String = numericValue.Minimum.DisplayName
                            Dim propertyValue As String = "0"
                            Dim otherPropertyName As String = lightGroup.LightFeedbackValue.DisplayName
                            Dim groupName As String = lightGroup.Name.Value
                            Dim definitionName As String = groupDefinition.Name.Value
                            Dim errorMessage As String = $"The property '{propertyName}' needs to be set to '{propertyValue}' to be used as {otherPropertyName} by the group '{groupName}' of the light group definition '{definitionName}'"

                            compilationData.Output.Errors.AddCritical(errorMessage, numericValue)
                        End If

                        ' Check the maximum requirement
                        If numericValue.UseRange.Value AndAlso numericValue.Maximum.Value <> 100 Then

                            Dim propertyName As String = numericValue.Maximum.DisplayName
                            Dim propertyValue As String = "100"
                            Dim otherPropertyName As String = lightGroup.LightFeedbackValue.DisplayName
                            Dim groupName As String = lightGroup.Name.Value
                            Dim definitionName As String = groupDefinition.Name.Value
                            Dim errorMessage As String = $"The property '{propertyName}' needs to be set to '{propertyValue}' to be used as {otherPropertyName} by the group '{groupName}' of the light group definition '{definitionName}'"

                            compilationData.Output.Errors.AddCritical(errorMessage, numericValue)
                        End If

                        ' Check the Unit requirement
                        If numericValue.Unit.Value <> EngineeringUnits.Percentage Then

                            Dim propertyName As String = numericValue.Unit.DisplayName
                            Dim propertyValue As String = UnitsManager.GetUnit(EngineeringUnits.Percentage).ShortName
                            Dim otherPropertyName As String = lightGroup.LightFeedbackValue.DisplayName
                            Dim groupName As String = lightGroup.Name.Value
                            Dim definitionName As String = groupDefinition.Name.Value
                            Dim errorMessage As String = $"The property '{propertyName}' needs to be set to '{propertyValue}' to allow the value to be used as {otherPropertyName} by the group '{groupName}' of the light group definition '{definitionName}'"

                            compilationData.Output.Errors.AddCritical(errorMessage, numericValue)
                        End If
                    End If

                Next

                ' Recording the definition only after all groups were examined means a definition
                ' is either fully checked or not at all within one compilation.
                compilationData.ValidatedEntities.Add(groupDefinition)
            End If

        End Sub

        ''' <summary>
        ''' Same pattern as the light group check, over each sunblind group: translation and
        ''' translation feedback values must be 0 to 100 percentage ranges, and when the group's
        ''' effective mode is not None, rotation and rotation feedback values must be degree ranges
        ''' whose bounds equal the angles given for that mode. Only the commanded translation and
        ''' rotation values must match the definition's auto mode in their null value setting.
        ''' </summary>
        Public Sub ValidateSunblindGroupDefinition(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal groupDefinition As SmartSenseSunblindGroupDefinition)

            ' As for light groups, the definition is checked once per compilation, and it is
            ' recorded as checked even if errors were reported.
            If compilationData.ValidatedEntities.Contains(groupDefinition) = False Then
                ' Validate translation values
                Dim numericValue As SmartSenseNumericValue
                Dim sunblindMode As SmartSenseSunblindMode

                For Each sunblindGroup In groupDefinition.SunblindGroups.Value

                    ' The definition's mode applies to every group unless it is ByGroup, in which
                    ' case each group's own mode is used. Example: definition set to ByGroup and a
                    ' group set to None gives None for that group, so its rotation values are
                    ' skipped below.
                    sunblindMode = If(groupDefinition.SunblindMode.Value = SmartSenseSunblindMode.ByGroup, sunblindGroup.SunblindMode.Value, groupDefinition.SunblindMode.Value)

                    ' Validate sunblind translation value
                    numericValue = sunblindGroup.SunblindTranslationValue.Value.GetValue(Of SmartSenseNumericValue)
                    If numericValue IsNot Nothing Then
                        ' Check the range requirement
                        If numericValue.UseRange.Value = False Then

                            Dim propertyName As String = numericValue.UseRange.DisplayName
                            Dim otherPropertyName As String = sunblindGroup.SunblindTranslationValue.DisplayName
                            Dim groupName As String = sunblindGroup.Name.Value
                            Dim definitionName As String = groupDefinition.Name.Value
                            Dim errorMessage As String = $"The property '{propertyName}' needs to be enabled to allow the value to be used as {otherPropertyName} by the group '{groupName}' of the sunblind group definition '{definitionName}'"

                            compilationData.Output.Errors.AddCritical(errorMessage, numericValue)
                        End If

                        ' Check the minimum requirement
                        If numericValue.UseRange.Value AndAlso numericValue.Minimum.Value <> 0 Then

                            Dim propertyName As String = numericValue.Minimum.DisplayName
                            Dim propertyValue As String = "0"
                            Dim otherPropertyName As String = sunblindGroup.SunblindTranslationValue.DisplayName
                            Dim groupName As String = sunblindGroup.Name.Value
                            Dim definitionName As String = groupDefinition.Name.Value
                            Dim errorMessage As String = $"The property '{propertyName}' needs to be set to '{propertyValue}' to be used as {otherPropertyName} by the group '{groupName}' of the sunblind group definition '{definitionName}'"

                            compilationData.Output.Errors.AddCritical(errorMessage, numericValue)
                        End If

                        ' Check the maximum requirement
                        If numericValue.UseRange.Value AndAlso numericValue.Maximum.Value <> 100 Then

                            Dim propertyName As String = numericValue.Maximum.DisplayName
                            Dim propertyValue As String = "100"
                            Dim otherPropertyName As String = sunblindGroup.SunblindTranslationValue.DisplayName
                            Dim groupName As String = sunblindGroup.Name.Value
                            Dim definitionName As String = groupDefinition.Name.Value
                            Dim errorMessage As String = $"The property '{propertyName}' needs to be set to '{propertyValue}' to be used as {otherPropertyName} by the group '{groupName}' of the sunblind group definition '{definitionName}'"

                            compilationData.Output.Errors.AddCritical(errorMessage, numericValue)
                        End If

                        ' Check the SupportNullValue requirement
                        If groupDefinition.SupportAutoMode.Value <> numericValue.SupportNullValue.Value Then
                            ' The message names the definition in groupName and the sunblind group
                            ' in otherGroupName, unlike the other messages where groupName is the
                            ' sunblind group.
                            Dim propertyName As String = numericValue.SupportNullValue.DisplayName
                            Dim otherPropertyName As String = groupDefinition.SupportAutoMode.DisplayName
                            Dim groupName As String = groupDefinition.Name.Value
                            Dim otherValueName As String = sunblindGroup.SunblindTranslationValue.DisplayName
                            Dim otherGroupName As String = sunblindGroup.Name.Value
                            Dim errorMessage As String = $"The property '{propertyName}' needs to match the property '{otherPropertyName}' of the sunblind group definition '{groupName}' to allow the value to be used as {otherValueName} by the group '{otherGroupName}'"

                            compilationData.Output.Errors.AddCritical(errorMessage, numericValue)
                        End If

                        ' Check the Unit requirement
                        If numericValue.Unit.Value <> EngineeringUnits.Percentage Then

                            Dim propertyName As String = numericValue.Unit.DisplayName
                            Dim propertyValue As String = UnitsManager.GetUnit(EngineeringUnits.Percentage).ShortName
                            Dim otherPropertyName As String = sunblindGroup.SunblindTranslationValue.DisplayName
                            Dim groupName As String = sunblindGroup.Name.Value
                            Dim definitionName As String = groupDefinition.Name.Value
                            Dim errorMessage As String = $"The property '{propertyName}' needs to be set to '{propertyValue}' to allow the value to be used as {otherPropertyName} by the group '{groupName}' of the sunblind group definition '{definitionName}'"

                            compilationData.Output.Errors.AddCritical(errorMessage, numericValue)
                        End If
                    End If

                    ' The translation feedback value is held to the range, bound and percentage
                    ' rules but not to the auto mode match.
                    numericValue = sunblindGroup.SunblindTranslationFeedbackValue.Value.GetValue(Of SmartSenseNumericValue)
                    If numericValue IsNot Nothing Then
                        ' Check the range requirement
                        If numericValue.UseRange.Value = False Then

                            Dim propertyName As String = numericValue.UseRange.DisplayName
                            Dim otherPropertyName As String = sunblindGroup.SunblindTranslationFeedbackValue.DisplayName
                            Dim groupName As String = sunblindGroup.Name.Value
                            Dim definitionName As String = groupDefinition.Name.Value
                            Dim errorMessage As String = $"The property '{propertyName}' needs to be enabled to allow the value to be used as {otherPropertyName} by the group '{groupName}' of the sunblind group definition '{definitionName}'"

                            compilationData.Output.Errors.AddCritical(errorMessage, numericValue)
                        End If

                        ' Check the minimum requirement
                        If numericValue.UseRange.Value AndAlso numericValue.Minimum.Value <> 0 Then

                            Dim propertyName As String = numericValue.Minimum.DisplayName
                            Dim propertyValue As String = "0"
                            Dim otherPropertyName As String = sunblindGroup.SunblindTranslationFeedbackValue.DisplayName
                            Dim groupName As String = sunblindGroup.Name.Value
                            Dim definitionName As String = groupDefinition.Name.Value
                            Dim errorMessage As String = $"The property '{propertyName}' needs to be set to '{propertyValue}' to be used as {otherPropertyName} by the group '{groupName}' of the sunblind group definition '{definitionName}'"

                            compilationData.Output.Errors.AddCritical(errorMessage, numericValue)
                        End If

                        ' Check the maximum requirement
                        If numericValue.UseRange.Value AndAlso numericValue.Maximum.Value <> 100 Then

                            Dim propertyName As String = numericValue.Maximum.DisplayName
                            Dim propertyValue As String = "100"
                            Dim otherPropertyName As String = sunblindGroup.SunblindTranslationFeedbackValue.DisplayName
                            Dim groupName As String = sunblindGroup.Name.Value
                            Dim definitionName As String = groupDefinition.Name.Value
                            Dim errorMessage As String = $"The property '{propertyName}' needs to be set to '{propertyValue}' to be used as {otherPropertyName} by the group '{groupName}' of the sunblind group definition '{definitionName}'"

                            compilationData.Output.Errors.AddCritical(errorMessage, numericValue)
                        End If

                        ' Check the Unit requirement
                        If numericValue.Unit.Value <> EngineeringUnits.Percentage Then

                            Dim propertyName As String = numericValue.Unit.DisplayName
                            Dim propertyValue As String = UnitsManager.GetUnit(EngineeringUnits.Percentage).ShortName
                            Dim otherPropertyName As String = sunblindGroup.SunblindTranslationFeedbackValue.DisplayName
                            Dim groupName As String = sunblindGroup.Name.Value
                            Dim definitionName As String = groupDefinition.Name.Value
                            Dim errorMessage As String = $"The property '{propertyName}' needs to be set to '{propertyValue}' to allow the value to be used as {otherPropertyName} by the group '{groupName}' of the sunblind group definition '{definitionName}'"

                            compilationData.Output.Errors.AddCritical(errorMessage, numericValue)
                        End If
                    End If

                    ' Validate sunblind rotation value
                    If sunblindMode <> SmartSenseSunblindMode.None Then
                        ' Rotation values are only checked when the group's effective mode is not
                        ' None, so a group without rotation can reference any value, or an invalid
                        ' one, without errors.
                        numericValue = sunblindGroup.SunblindRotationValue.Value.GetValue(Of SmartSenseNumericValue)
                        If numericValue IsNot Nothing Then
                            ' Check the range requirement
                            If numericValue.UseRange.Value = False Then

                                Dim propertyName As String = numericValue.UseRange.DisplayName
                                Dim otherPropertyName As String = sunblindGroup.SunblindRotationValue.DisplayName
                                Dim groupName As String = sunblindGroup.Name.Value
                                Dim definitionName As String = groupDefinition.Name.Value
                                Dim errorMessage As String = $"The property '{propertyName}' needs to be enabled to allow the value to be used as {otherPropertyName} by the group '{groupName}' of the sunblind group definition '{definitionName}'"

                                compilationData.Output.Errors.AddCritical(errorMessage, numericValue)
                            End If

                            ' Check the minimum requirement
                            If numericValue.UseRange.Value AndAlso SmartSenseSunblindGroup.GetSunblindRotationMinimumAngle(sunblindMode) <> numericValue.Minimum.Value Then

                                Dim propertyName As String = numericValue.Minimum.DisplayName
                                ' The expected bound comes from the effective mode of the group,
                                ' so the same numeric value can pass for one group and fail for
                                ' another group of the definition that uses a different mode.
                                Dim propertyValue As String = SmartSenseSunblindGroup.GetSunblindRotationMinimumAngle(sunblindMode)
                                Dim dependentPropertyName As String = sunblindGroup.SunblindMode.DisplayName
                                Dim groupName As String = sunblindGroup.Name.Value
                                Dim definitionName As String = groupDefinition.Name.Value
                                Dim otherPropertyName As String = sunblindGroup.SunblindRotationValue.DisplayName
                                Dim errorMessage As String = $"The property '{propertyName}' needs to be set to '{propertyValue}' to match the '{dependentPropertyName}' of the group '{groupName}' of the sunblind group definition '{definitionName}' to allow the value to be used as {otherPropertyName} by the group"

                                compilationData.Output.Errors.AddCritical(errorMessage, numericValue)
                            End If

                            ' Check the maximum requirement
                            If numericValue.UseRange.Value AndAlso SmartSenseSunblindGroup.GetSunblindRotationMaximumAngle(sunblindMode) <> numericValue.Maximum.Value Then

                                Dim propertyName As String = numericValue.Maximum.DisplayName
                                Dim propertyValue As String = SmartSenseSunblindGroup.GetSunblindRotationMaximumAngle(sunblindMode)
                                Dim dependentPropertyName As String = sunblindGroup.SunblindMode.DisplayName
                                Dim groupName As String = sunblindGroup.Name.Value
                                Dim definitionName As String = groupDefinition.Name.Value
                                Dim otherPropertyName As String = sunblindGroup.SunblindRotationValue.DisplayName
                                Dim errorMessage As String = $"The property '{propertyName}' needs to be set to '{propertyValue}' to match the '{dependentPropertyName}' of the group '{groupName}' of the sunblind group definition '{definitionName}' to allow the value to be used as {otherPropertyName} by the group"

                                compilationData.Output.Errors.AddCritical(errorMessage, numericValue)
                            End If

                            ' Check the SupportNullValue requirement
                            If groupDefinition.SupportAutoMode.Value <> numericValue.SupportNullValue.Value Then
                                Dim propertyName As String = numericValue.SupportNullValue.DisplayName
                                Dim otherPropertyName As String = groupDefinition.SupportAutoMode.DisplayName
                                Dim groupName As String = groupDefinition.Name.Value
                                Dim otherValueName As String = sunblindGroup.SunblindRotationValue.DisplayName
                                Dim otherGroupName As String = sunblindGroup.Name.Value
                                Dim errorMessage As String = $"The property '{propertyName}' needs to match the property '{otherPropertyName}' of the sunblind group definition '{groupName}' to allow the value to be used as {otherValueName} by the group '{otherGroupName}'"

                                compilationData.Output.Errors.AddCritical(errorMessage, numericValue)
                            End If

                            ' Check the Unit requirement
                            If numericValue.Unit.Value <> EngineeringUnits.Degree Then

                                Dim propertyName As String = numericValue.Unit.DisplayName
                                Dim propertyValue As String = UnitsManager.GetUnit(EngineeringUnits.Degree).ShortName
                                Dim otherPropertyName As String = sunblindGroup.SunblindRotationValue.DisplayName
                                Dim groupName As String = sunblindGroup.Name.Value
                                Dim definitionName As String = groupDefinition.Name.Value
                                Dim errorMessage As String = $"The property '{propertyName}' needs to be set to '{propertyValue}' to allow the value to be used as {otherPropertyName} by the group '{groupName}' of the sunblind group definition '{definitionName}'"

                                compilationData.Output.Errors.AddCritical(errorMessage, numericValue)
                            End If
                        End If

                        ' The rotation feedback value must have the same mode-dependent bounds and
                        ' degree unit as the rotation value, but its null value setting is not
                        ' compared with the definition's auto mode.
                        numericValue = sunblindGroup.SunblindRotationFeedbackValue.Value.GetValue(Of SmartSenseNumericValue)
                        If numericValue IsNot Nothing Then
                            ' Check the range requirement
                            If numericValue.UseRange.Value = False Then

                                Dim propertyName As String = numericValue.UseRange.DisplayName
                                Dim otherPropertyName As String = sunblindGroup.SunblindRotationFeedbackValue.DisplayName
                                Dim groupName As String = sunblindGroup.Name.Value
                                Dim definitionName As String = groupDefinition.Name.Value
                                Dim errorMessage As String = $"The property '{propertyName}' needs to be enabled to allow the value to be used as {otherPropertyName} by the group '{groupName}' of the sunblind group definition '{definitionName}'"

                                compilationData.Output.Errors.AddCritical(errorMessage, numericValue)
                            End If

                            ' Check the minimum requirement
                            If numericValue.UseRange.Value AndAlso SmartSenseSunblindGroup.GetSunblindRotationMinimumAngle(sunblindMode) <> numericValue.Minimum.Value Then

                                Dim propertyName As String = numericValue.Minimum.DisplayName
                                Dim propertyValue As String = SmartSenseSunblindGroup.GetSunblindRotationMinimumAngle(sunblindMode)
                                Dim dependentPropertyName As String = sunblindGroup.SunblindMode.DisplayName
                                Dim groupName As String = sunblindGroup.Name.Value
                                Dim definitionName As String = groupDefinition.Name.Value
                                Dim otherPropertyName As String = sunblindGroup.SunblindRotationFeedbackValue.DisplayName
                                Dim errorMessage As String = $"The property '{propertyName}' needs to be set to '{propertyValue}' to match the '{dependentPropertyName}' of the group '{groupName}' of the sunblind group definition '{definitionName}' to allow the value to be used as {otherPropertyName} by the group"

                                compilationData.Output.Errors.AddCritical(errorMessage, numericValue)
                            End If

                            ' Check the maximum requirement
                            If numericValue.UseRange.Value AndAlso SmartSenseSunblindGroup.GetSunblindRotationMaximumAngle(sunblindMode) <> numericValue.Maximum.Value Then

                                Dim propertyName As String = numericValue.Maximum.DisplayName
                                Dim propertyValue As String = SmartSenseSunblindGroup.GetSunblindRotationMaximumAngle(sunblindMode)
                                Dim dependentPropertyName As String = sunblindGroup.SunblindMode.DisplayName
                                Dim groupName As String = sunblindGroup.Name.Value
                                Dim definitionName As String = groupDefinition.Name.Value
                                Dim otherPropertyName As String = sunblindGroup.SunblindRotationFeedbackValue.DisplayName
                                Dim errorMessage As String = $"The property '{propertyName}' needs to be set to '{propertyValue}' to match the '{dependentPropertyName}' of the group '{groupName}' of the sunblind group definition '{definitionName}' to allow the value to be used as {otherPropertyName} by the group"

                                compilationData.Output.Errors.AddCritical(errorMessage, numericValue)
                            End If

                            ' Check the Unit requirement
                            If numericValue.Unit.Value <> EngineeringUnits.Degree Then

                                Dim propertyName As String = numericValue.Unit.DisplayName
                                Dim propertyValue As String = UnitsManager.GetUnit(EngineeringUnits.Degree).ShortName
                                Dim otherPropertyName As String = sunblindGroup.SunblindRotationFeedbackValue.DisplayName
                                Dim groupName As String = sunblindGroup.Name.Value
                                Dim definitionName As String = groupDefinition.Name.Value
                                Dim errorMessage As String = $"The property '{propertyName}' needs to be set to '{propertyValue}' to allow the value to be used as {otherPropertyName} by the group '{groupName}' of the sunblind group definition '{definitionName}'"

                                compilationData.Output.Errors.AddCritical(errorMessage, numericValue)
                            End If
                        End If
                    End If

                Next

                ' Marked as validated after the loop, regardless of errors, so later calls in the
                ' same compilation skip this definition.
                compilationData.ValidatedEntities.Add(groupDefinition)
            End If

        End Sub

        ''' <summary>
        ''' Every module resource of the project is analysed, even after an earlier module produced
        ''' critical errors, so the output lists the problems of all modules at once.
        ''' </summary>
        Private Sub AnalyseModules(ByVal compilationData As SmartSenseConfigurationCompilationData)
            Dim modules As List(Of SmartSenseModuleResource) = compilationData.Project.ResourceManager.GetResources(Of SmartSenseModuleResource)(True)

            For Each [module] In modules
                Me.AnalyseModule(compilationData, [module])
            Next
        End Sub

        ''' <summary>
        ''' The module itself is validated first, then its configuration if it has one, and the
        ''' system dynamic value count is checked last because it reads values that the
        ''' configuration analysis may have added to the module's output.
        ''' </summary>
        Private Sub AnalyseModule(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource)

            ' Validate the module entity
            Me.ValidateEntity(compilationData, [module])

            ' A module without a configuration resource still gets entity validation and the value
            ' count check; only the configuration-specific analysis is skipped.
            Dim config As SmartSenseConfigurationResource = [module].GetConfigurationResource

            If config IsNot Nothing Then
                Me.AnalyseModuleConfiguration(compilationData, [module], config)
            End If

            ValidateMaxModuleSystemDynamicValues(compilationData, [module])

        End Sub

        ''' <summary>
        ''' The extension chosen for the configuration's runtime type does the type-specific
        ''' analysis; the unsupported input check afterwards runs for every configuration, including
        ''' those with no matching extension.
        ''' </summary>
        Private Sub AnalyseModuleConfiguration(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal config As SmartSenseConfigurationResource)
            ' Get the relevant extension for the configuration
            Dim extension As ISmartSenseConfigurationCompilerExtension = Me.GetExtensionApplicableToConfigurationType(config.GetType)

            ' With no extension registered for the configuration type, nothing type-specific is
            ' analysed and no error is raised for that; the configuration simply adds nothing
            ' through an extension.
            If extension IsNot Nothing Then
                ' Call upon the relevant extension for the configuration type
                extension.AnalyseModuleConfiguration(compilationData, [module], config)
            End If

            Me.ValidateModuleConfigurationUnsupportedInputs(compilationData, [module], config)
        End Sub

        Public Function GatherModuleConfigurationDefinitions(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal config As SmartSenseConfigurationResource) As IEnumerable(Of SmartSenseCompilationDefinition)
            Return New List(Of SmartSenseCompilationDefinition)
        End Function

        ''' <summary>
        ''' Collects the configuration's languages into a hash set, so a language listed more than
        ''' once appears once; the order of the returned items is not defined by the set.
        ''' </summary>
        Public Function GatherModuleConfigurationLanguages(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal config As SmartSenseConfigurationResource) As IEnumerable(Of SmartSenseLanguageInfo)
            Dim languages As HashSet(Of SmartSenseLanguageInfo) = New HashSet(Of SmartSenseLanguageInfo)

            ' Add all the configuration languages
            For Each language In config.Languages.Value
                languages.Add(language)
            Next

            Return languages
        End Function

        ''' <summary>
        ''' The module argument supplies the enumeration manager whose system enumerations are
        ''' collected; the compilation data is not used. The hash set removes duplicates returned by
        ''' the manager.
        ''' </summary>
        Public Function GatherSystemEnumerations(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource) As IEnumerable(Of SmartSenseEnumeration)
            Dim enumerations As HashSet(Of SmartSenseEnumeration) = New HashSet(Of SmartSenseEnumeration)

            'Adds the system enumerations to the list of values to compile
            For Each enumeration In [module].EnumerationManager.GetSystemEnumerations()
                enumerations.Add(enumeration)
            Next

            Return enumerations
        End Function

        ''' <summary>
        ''' Builds the set of values to compile for a module from two sources: internal values of
        ''' the configuration's common resource, and non-internal values referenced through the
        ''' configuration's value holders. The hash set removes a value that is reached more than
        ''' once, for example through several holders.
        ''' </summary>
        Public Function GatherModuleConfigurationValues(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal config As SmartSenseConfigurationResource) As IEnumerable(Of SmartSenseValue)
            Dim values As HashSet(Of SmartSenseValue) = New HashSet(Of SmartSenseValue)

            ' Add the internal values of the configuration to the list of values to compile
            For Each value In config.GetCommonResource.ValueManager.GetInternalValues
                ' An internal value needs two kinds of support: its index must be supported by the
                ' module, and, when the index maps to an input type, that input type too. Example:
                ' an index the module supports that maps to an input type the module lacks is left
                ' out; ValidateModuleConfigurationUnsupportedInputs warns about it when the
                ' configuration references it.
                If [module].SupportsInternalValue(value.Index) Then
                    Dim inputType As SmartSenseInputType

                    ' An index with no input type mapping passes on the first clause, so it is
                    ' kept on index support alone.
                    If SmartSenseInputTypeHelper.TryGetSmartSenseInputTypeFromInternalValue(value.Index, inputType) = False OrElse [module].SupportsInputType(inputType) = True Then
                        ' Add the value to the analysis
                        values.Add(value)
                    End If
                End If
            Next

            ' Add the value holders of the configuration which have a specific 'value'
            For Each valueHolder In config.GetValueHolders(True)
                ' Holders without a value are ignored.
                Dim value As SmartSenseValue = valueHolder.GetValue
                ' Internal values are excluded here because the first loop already decided which
                ' internal values to include, with the module's support rules applied.
                If value IsNot Nothing AndAlso value.DataSourceType.Value <> SmartSenseValueDataSourceType.Internal Then
                    ' Static system values are kept only if the module supports their index; every
                    ' other non-internal value is kept unconditionally.
                    If value.IsStaticSystem = False OrElse [module].SupportsSystemValue(value.Index) Then
                        values.Add(value)
                    End If
                End If
            Next

            Return values
        End Function

#Region "Values"

        ''' <summary>
        ''' Gathers every value from the common output and from each module's output into one hash
        ''' set, so a value shared by the common output and several modules is validated once and
        ''' reports its errors once.
        ''' </summary>
        Private Sub AnalyseValues(ByVal compilationData As SmartSenseConfigurationCompilationData)
            Dim values As HashSet(Of SmartSenseValue) = New HashSet(Of SmartSenseValue)

            ' Fill the values to analyze
            For Each commonValue In compilationData.Output.CommonOutput.Values
                values.Add(commonValue.Value)
            Next

            For Each moduleOutput In compilationData.Output.ModuleOutputs
                For Each moduleValue In moduleOutput.Values
                    values.Add(moduleValue.Value)
                Next
            Next

            ' Analyze each value separatly
            For Each value In values
                ' Values are validated in whatever order the hash set enumerates them, so the
                ' order of the resulting errors is not fixed.
                AnalyseValue(compilationData, value)
            Next

        End Sub

        ''' <summary>
        ''' Validation failures become critical errors on the value through ValidateEntity; they do
        ''' not stop the loop in AnalyseValues.
        ''' </summary>
        Private Sub AnalyseValue(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal value As SmartSenseValue)
            ' Validate the value
            Me.ValidateEntity(compilationData, value)
        End Sub

#End Region

        ''' <summary>
        ''' Collects the distinct custom images referenced by the configuration's image holders,
        ''' skipping holders that have no image assigned.
        ''' </summary>
        Public Function GatherModuleConfigurationImages(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal config As SmartSenseConfigurationResource) As IEnumerable(Of SmartSenseCustomImage)
            Dim images As HashSet(Of SmartSenseCustomImage) = New HashSet(Of SmartSenseCustomImage)

            For Each customImageholder In config.GetCustomImageHolders
                Dim customImage As SmartSenseCustomImage = customImageholder.GetCustomImage
                If customImage IsNot Nothing Then
                    images.Add(customImage)
                End If
            Next

            Return images
        End Function

#End Region

#Region "Output"

        ''' <summary>
        ''' Runs only after analysis reported no critical errors. It fetches the module list again
        ''' and lets the extension that matches each configuration's runtime type build that
        ''' module's output; modules without a configuration or without a matching extension add
        ''' nothing. Critical errors recorded here without an exception are turned into a Failed
        ''' result by the check after the phase loop in Compile.
        ''' </summary>
        Private Sub BuildOutput(ByVal compilationData As SmartSenseConfigurationCompilationData)
            ' 1) Build the modules
            Dim modules As List(Of SmartSenseModuleResource) = compilationData.Project.ResourceManager.GetResources(Of SmartSenseModuleResource)(True)

            ' Modules are built one by one with no exception handling here, so an exception from
            ' one extension ends the phase, leaving the later modules unbuilt, and Compile records
            ' it as a failure of Build Output.
            For Each [module] In modules
                Dim config As SmartSenseConfigurationResource = [module].GetConfigurationResource

                If config IsNot Nothing Then
                    ' Get the relevant extension for the configuration
                    Dim extension As ISmartSenseConfigurationCompilerExtension = Me.GetExtensionApplicableToConfigurationType(config.GetType)

                    ' The same lookup as in analysis is used, so a configuration is built by the
                    ' extension that analysed it.
                    If extension IsNot Nothing Then
                        ' Call upon the relevant extension for the configuration type
                        extension.BuildModuleOutput(compilationData, [module], config)
                    End If
                End If
            Next

        End Sub

#End Region

#Region "Extensions"

        ''' <summary>
        ''' Creates one extension per registered type, in registration order, passing this compiler
        ''' to each constructor. A type registered twice gives two instances. A type without a
        ''' constructor accepting the compiler makes Activator.CreateInstance throw, which escapes
        ''' the compiler's constructor.
        ''' </summary>
        Public Function CreateExtensions() As List(Of ISmartSenseConfigurationCompilerExtension)
            Dim list As List(Of ISmartSenseConfigurationCompilerExtension) = New List(Of ISmartSenseConfigurationCompilerExtension)

            For Each extensionType In _ExtensionTypes
                ' The object returned by Activator.CreateInstance is assigned to the interface
                ' variable; RegisterExtension already checked that each type implements the
                ' interface.
                Dim extension As ISmartSenseConfigurationCompilerExtension = Activator.CreateInstance(extensionType, Me)
                list.Add(extension)
            Next

            Return list
        End Function

        ''' <summary>
        ''' Returns the first extension, in registration order, whose declared configuration types
        ''' contain the given type, or Nothing if none does. The runtime type itself is looked up,
        ''' so a configuration type is handled only by an extension that lists that exact type, and
        ''' when two extensions list it the earlier registration wins.
        ''' </summary>
        Public Function GetExtensionApplicableToConfigurationType(ByVal configType As Type) As ISmartSenseConfigurationCompilerExtension
            Return Me.Extensions.FirstOrDefault(Function(e) e.CompilableConfigurationTypes.Contains(configType))
        End Function

        ''' <summary>
        ''' Adds a type to the process-wide list used by compilers constructed afterwards. Only the
        ''' interface is checked; a type registered twice stays in the list twice.
        ''' </summary>
        Public Shared Sub RegisterExtension(ByVal extensionType As Type)

            ' IsAssignableFrom returns False for Nothing, so a Nothing type is rejected with the
            ' same ArgumentException as a type that does not implement the interface.
            If GetType(ISmartSenseConfigurationCompilerExtension).IsAssignableFrom(extensionType) = False Then
                Throw New ArgumentException("Invalid BLE Room Device configuration compiler extension type", "extensionType")
            End If

            _ExtensionTypes.Add(extensionType)
        End Sub

        ''' <summary>
        ''' Returns False when the type is not registered. List.Remove drops only the first
        ''' occurrence, so a type registered twice stays active until it is removed twice, and
        ''' compilers already constructed keep their extension instances.
        ''' </summary>
        Public Shared Function UnregisterExtension(ByVal extensionType As Type) As Boolean
            Return _ExtensionTypes.Remove(extensionType)
        End Function

#End Region

    End Class
End Namespace
