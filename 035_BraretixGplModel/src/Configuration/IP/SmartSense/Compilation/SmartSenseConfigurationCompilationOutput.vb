' Collects the results of compiling a SmartSense configuration into one master output, a shared
' common output, and one output per module. Callers feed items through the master output's Add
' methods. Languages, enumerations and custom images are first registered in the common
' collections, and the instance returned there is also listed in the target module's output.
' Definitions and Internal or Program values go only to the module. Module outputs are found or
' created by matching the module reference, and each output keeps a back reference to the master
' so a module can read the common values it uses.
Imports Braretix.Gpl.Model.Configuration.Compilation
Imports Braretix.Gpl.Model.Configuration.Common.Dynamic
Imports Braretix.Gpl.Model.Configuration.Common.BLE


Namespace Configuration.IP.SmartSense.Compilation
    ''' <summary>
    ''' Holds the items shared across modules. Each module output keeps references to the same item
    ''' instances that are stored here.
    ''' </summary>
    Public Class SmartSenseCommonCompilationOutput
        ''' <summary>
        ''' Set once by the constructor and never reassigned, so the common output stays tied to the
        ''' master that created it.
        ''' </summary>
        Private m_MasterOutput As SmartSenseConfigurationCompilationOutput
        ''' <summary>
        ''' The shared collections are created with the object and have no setters, so the
        ''' properties below never return Nothing and callers always add into these same instances.
        ''' </summary>
        Private m_Languages As New SmartSenseCompilationLanguageCollection()
        Private m_Enumerations As New SmartSenseCompilationEnumerationCollection()
        Private m_Values As New SmartSenseCompilationValueCollection()
        Private m_CustomImages As New SmartSenseCompilationCustomImageCollection()

        Public ReadOnly Property MasterOutput As SmartSenseConfigurationCompilationOutput
            Get
                Return m_MasterOutput
            End Get
        End Property

        Public ReadOnly Property Languages As SmartSenseCompilationLanguageCollection
            Get
                Return m_Languages
            End Get
        End Property

        Public ReadOnly Property Enumerations As SmartSenseCompilationEnumerationCollection
            Get
                Return m_Enumerations
            End Get
        End Property

        Public ReadOnly Property Values As SmartSenseCompilationValueCollection
            Get
                Return m_Values
            End Get
        End Property

        Public ReadOnly Property CustomImages As SmartSenseCompilationCustomImageCollection
            Get
                Return m_CustomImages
            End Get
        End Property

        ''' <summary>
        ''' The master is not checked for Nothing; MasterOutput returns whatever was passed here.
        ''' </summary>
        Public Sub New(masterOutput As SmartSenseConfigurationCompilationOutput)
            m_MasterOutput = masterOutput
        End Sub
    End Class

    ''' <summary>
    ''' Result stays Succeeded unless SetResult is called. Definitions and non-shared items are
    ''' routed to per-module outputs, which are created on first use.
    ''' </summary>
    Public Class SmartSenseConfigurationCompilationOutput
        Private m_CompilationData As SmartSenseConfigurationCompilationData
        ''' <summary>
        ''' Result changes only through SetResult, so adding entries to Errors alone leaves it at
        ''' Succeeded.
        ''' </summary>
        Private m_Result As SmartSenseConfigurationCompilationResult = SmartSenseConfigurationCompilationResult.Succeeded
        Private m_Errors As New SmartSenseErrorCollection()
        Private m_CommonOutput As SmartSenseCommonCompilationOutput
        ''' <summary>
        ''' Holds one entry per module reference, created on demand by the Add methods through
        ''' GetOrAddModuleCompilationOutput.
        ''' </summary>
        Private m_ModuleOutputs As SmartSenseModuleCompilationOutputCollection

        Public ReadOnly Property CompilationData As SmartSenseConfigurationCompilationData
            Get
                Return m_CompilationData
            End Get
        End Property

        Public ReadOnly Property Result As SmartSenseConfigurationCompilationResult
            Get
                Return m_Result
            End Get
        End Property

        Public ReadOnly Property Errors As SmartSenseErrorCollection
            Get
                Return m_Errors
            End Get
        End Property

        Public ReadOnly Property CommonOutput As SmartSenseCommonCompilationOutput
            Get
                Return m_CommonOutput
            End Get
        End Property

        Public ReadOnly Property ModuleOutputs As SmartSenseModuleCompilationOutputCollection
            Get
                Return m_ModuleOutputs
            End Get
        End Property

        Public Sub New(compilationData As SmartSenseConfigurationCompilationData)
            m_CompilationData = compilationData
            ' The common output and the module outputs keep a back reference to this master
            ' output.
            m_CommonOutput = New SmartSenseCommonCompilationOutput(Me)
            m_ModuleOutputs = New SmartSenseModuleCompilationOutputCollection(Me)
        End Sub

        ''' <summary>
        ''' Overwrites without comparing, so the last call wins, and a later call can replace a
        ''' failure result with Succeeded.
        ''' </summary>
        Public Sub SetResult(result As SmartSenseConfigurationCompilationResult)
            m_Result = result
        End Sub

        Public Sub AddDefinition(definition As SmartSenseCompilationDefinition, [module] As SmartSenseModuleResource)
            ' A null definition is rejected before a module output is created for it.
            If (definition Is Nothing) Then Throw New ArgumentNullException("definition")
            ' If the module has no output yet, one is created and appended to ModuleOutputs here,
            ' so the first Add for a module fixes that module's position in the list.
            Me.ModuleOutputs.GetOrAddModuleCompilationOutput([module]).Definitions.Add(definition)
        End Sub

        Public Sub AddLanguage([language] As SmartSenseLanguageInfo, [module] As SmartSenseModuleResource)
            ' The item is added to the common collection first. The instance it returns is what
            ' the module records, so both lists share that item.
            Dim compilationLanguage As SmartSenseCompilationLanguage = Me.CommonOutput.Languages.AddLanguage([language], [module])
            ' Because the common add runs first, an exception there means no module output is
            ' created or touched by this call.
            Me.ModuleOutputs.GetOrAddModuleCompilationOutput([module]).Languages.Add(compilationLanguage)
        End Sub

        Public Sub AddEnumeration(enumeration As Braretix.Gpl.Model.CustomEnumerations.Enumeration, [module] As SmartSenseModuleResource)
            ' Same pattern as AddLanguage: the instance returned by the common collection is the
            ' one recorded in the module's list.
            Dim compilationLanguage As SmartSenseCompilationEnumeration = Me.CommonOutput.Enumerations.AddEnumeration(enumeration, [module])
            Me.ModuleOutputs.GetOrAddModuleCompilationOutput([module]).Enumerations.Add(compilationLanguage)
        End Sub

        Public Sub AddValue([value] As SmartSenseValue, [module] As SmartSenseModuleResource)
            ' Resource values are shared and go to the common output. Internal and Program values
            ' are stored per module. Any other data source type throws.
            Select Case [value].DataSourceType.Value
                Case SmartSenseValueDataSourceType.Resource
                    Me.CommonOutput.Values.AddValue([value], [module])

                Case SmartSenseValueDataSourceType.Internal, SmartSenseValueDataSourceType.Program
                    Me.ModuleOutputs.GetOrAddModuleCompilationOutput([module]).Values.AddValue([value], [module])

                Case Else
                    ' Throws before anything is stored, so an unhandled data source type leaves
                    ' both the common and the module collections unchanged.
                    Throw New ArgumentException(String.Format("Unhandled BLE Room Device value {0} data source type", [value].DataSourceType.Value.ToString()), "value")
            End Select
        End Sub

        Public Sub AddCustomImage(customImage As SmartSenseCustomImage, [module] As SmartSenseModuleResource)
            ' As with languages, the common collection's returned instance is what the module
            ' records, so both lists refer to the same image entry.
            Dim compilationLanguage As SmartSenseCompilationCustomImage = Me.CommonOutput.CustomImages.AddImage(customImage, [module])
            Me.ModuleOutputs.GetOrAddModuleCompilationOutput([module]).CustomImages.Add(compilationLanguage)
        End Sub
    End Class

    ''' <summary>
    ''' Gathers everything compiled for one module. Shared items appear here as the common output's
    ''' instances. Groups, custom actions, layouts and BLE profiles are held only here, and because
    ''' the master has no Add methods for them, callers fill them through these properties.
    ''' </summary>
    Public Class SmartSenseModuleCompilationOutput
        ''' <summary>
        ''' 200 = 10 static internal + 190 system dynamic. These match the 10 reserved and 190
        ''' unreserved registers in SmartSenseCompilationValueRegisterCollection.
        ''' </summary>
        Public Const ModuleValuesMaximumCount As Integer = 200
        Public Const StaticInternalValuesMaximumCount As Integer = 10
        Public Const SystemDynamicValuesMaximumCount As Integer = 190

        ''' <summary>
        ''' Both are fixed at construction. Module is the key that
        ''' SmartSenseModuleCompilationOutputCollection compares with Is, so its identity matters,
        ''' not its contents.
        ''' </summary>
        Private m_MasterOutput As SmartSenseConfigurationCompilationOutput
        Private m_Module As SmartSenseModuleResource
        Private m_Definitions As New SmartSenseCompilationDefinitionCollection
        Private m_Languages As New SmartSenseCompilationLanguageCollection
        Private m_Enumerations As New SmartSenseCompilationEnumerationCollection
        Private m_Values As New SmartSenseCompilationValueCollection
        Private m_CustomImages As New SmartSenseCompilationCustomImageCollection
        Private m_GroupDefinitions As New SmartSenseCompilationGroupDefinitionCollection
        Private m_CustomActions As New SmartSenseCompilationCustomActionCollection
        Private m_Layouts As New Braretix.Gpl.SmartSense.Layout.Model.SmartSenseLayoutCollection
        Private m_BLEProfiles As New BLEProfileCollection()

        Public ReadOnly Property MasterOutput As SmartSenseConfigurationCompilationOutput
            Get
                Return m_MasterOutput
            End Get
        End Property

        Public ReadOnly Property [Module] As SmartSenseModuleResource
            Get
                Return m_Module
            End Get
        End Property

        Public ReadOnly Property GroupDefinitions As SmartSenseCompilationGroupDefinitionCollection
            Get
                Return m_GroupDefinitions
            End Get
        End Property

        Public ReadOnly Property CustomActions As SmartSenseCompilationCustomActionCollection
            Get
                Return m_CustomActions
            End Get
        End Property

        Public ReadOnly Property Layouts As Braretix.Gpl.SmartSense.Layout.Model.SmartSenseLayoutCollection
            Get
                Return m_Layouts
            End Get
        End Property

        Public ReadOnly Property Definitions As SmartSenseCompilationDefinitionCollection
            Get
                Return m_Definitions
            End Get
        End Property

        Public ReadOnly Property Languages As SmartSenseCompilationLanguageCollection
            Get
                Return m_Languages
            End Get
        End Property

        Public ReadOnly Property Enumerations As SmartSenseCompilationEnumerationCollection
            Get
                Return m_Enumerations
            End Get
        End Property

        Public ReadOnly Property Values As SmartSenseCompilationValueCollection
            Get
                Return m_Values
            End Get
        End Property

        Public ReadOnly Property CustomImages As SmartSenseCompilationCustomImageCollection
            Get
                Return m_CustomImages
            End Get
        End Property

        Public ReadOnly Property ValueRegisters As SmartSenseCompilationValueRegisterCollection
            Get
                ' The registers are built lazily on first access and then cached. Values added
                ' after that point are not reflected.
                If (m_ValueRegisters IsNot Nothing) Then Return m_ValueRegisters

                ' GetReferredValues also reads the common output's values for this module, so
                ' Resource values added after this first access are missing from the cached
                ' registers as well. Read this only after every value has been added.
                m_ValueRegisters = New SmartSenseCompilationValueRegisterCollection(Me.GetReferredValues())
                Return m_ValueRegisters
            End Get
        End Property

        ''' <summary>
        ''' Stays Nothing until ValueRegisters is first read; nothing here resets it.
        ''' </summary>
        Private m_ValueRegisters As SmartSenseCompilationValueRegisterCollection

        Public ReadOnly Property BLEProfiles As BLEProfileCollection
            Get
                Return m_BLEProfiles
            End Get
        End Property

        Public Sub New(masterOutput As SmartSenseConfigurationCompilationOutput, [module] As SmartSenseModuleResource)
            m_MasterOutput = masterOutput
            m_Module = [module]
        End Sub

        ''' <summary>
        ''' Returns the union of this module's own values and the common values used by this module.
        ''' The HashSet drops duplicates, so the list order is not meaningful. The register
        ''' collection sorts by Index anyway.
        ''' </summary>
        Public Function GetReferredValues() As List(Of SmartSenseValue)
            Dim referredValues As New HashSet(Of SmartSenseValue)()

            ' Each entry wraps a SmartSenseValue in its Value property. Collecting the wrapped
            ' values lets a value present in both sources count once, as judged by
            ' SmartSenseValue's equality.
            For Each value In Me.Values
                referredValues.Add(value.Value)
            Next

            ' Asks the shared collection only for the entries it associates with this module, not
            ' for every common value.
            For Each value In MasterOutput.CommonOutput.Values.GetModuleCompilationValues([Module])
                referredValues.Add(value.Value)
            Next

            ' Returns an empty list when the module has neither its own values nor common values.
            Return referredValues.ToList()
        End Function
    End Class

    ''' <summary>
    ''' Keeps at most one output per module only while entries are added through
    ''' GetOrAddModuleCompilationOutput. Being a List, it also exposes Add directly, and both
    ''' lookups return the first match.
    ''' </summary>
    Public Class SmartSenseModuleCompilationOutputCollection
        Inherits List(Of SmartSenseModuleCompilationOutput)

        Private m_MasterOutput As SmartSenseConfigurationCompilationOutput

        Public ReadOnly Property MasterOutput As SmartSenseConfigurationCompilationOutput
            Get
                Return m_MasterOutput
            End Get
        End Property

        Public Sub New(masterOutput As SmartSenseConfigurationCompilationOutput)
            m_MasterOutput = masterOutput
        End Sub

        Public Function GetOrAddModuleCompilationOutput([module] As SmartSenseModuleResource) As SmartSenseModuleCompilationOutput
            ' Modules are matched by reference, using a linear scan.
            Dim result As SmartSenseModuleCompilationOutput = Me.FirstOrDefault(Function(o As SmartSenseModuleCompilationOutput) o.Module Is [module])
            ' For example, calling twice with module A: the first call finds nothing, appends a
            ' new output and returns it. The second finds that same output and returns it without
            ' adding. A Nothing module is handled the same way, keyed by Nothing.
            If (result Is Nothing) Then
                result = New SmartSenseModuleCompilationOutput(Me.MasterOutput, [module])
                Me.Add(result)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Unlike GetOrAddModuleCompilationOutput, this returns Nothing when the module has no
        ''' output yet.
        ''' </summary>
        Public Function GetModuleCompilationOutput([module] As SmartSenseModuleResource) As SmartSenseModuleCompilationOutput
            ' Suited to read-only queries, since looking up a module here never appends an empty
            ' output to the list.
            Return Me.FirstOrDefault(Function(o As SmartSenseModuleCompilationOutput) o.Module Is [module])
        End Function


    End Class


End Namespace
