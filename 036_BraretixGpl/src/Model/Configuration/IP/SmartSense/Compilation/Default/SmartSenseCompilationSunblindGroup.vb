' Declares the compiled sunblind group and sunblind group definition, the builder that fills them
' and their XML writers. The builder copies names and modes from the simple configuration. It maps
' each global and per-group translation and rotation command/feedback value to a register index in
' the module output. Register properties default to -1. The writers omit any register property
' still at -1, so only assigned registers appear in the XML.
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Tools
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Default

Namespace Model.Configuration.IP.SmartSense.Compilation.Default
#Region "SmartSenseCompilationSunblindGroup"
    ''' <summary>
    ''' Instances are written as a SunblindGroup element by
    ''' SmartSenseCompilationSunblindGroupXmlWriter.
    ''' </summary>
    <XmlElementName("SunblindGroup")>
    <ObjectXmlWriter(GetType(SmartSenseCompilationSunblindGroupXmlWriter))>
    Public Class SmartSenseCompilationSunblindGroup
        Inherits SmartSenseCompilationGroupComponent

        Public Sub New()
            MyBase.New()

        End Sub

        ''' <summary>
        ''' Deserialization constructor, passing the serialized state straight to the base class.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)

        End Sub

        ''' <summary>
        ''' Written as an enum under the element name Mode on every write, with default 0.
        ''' </summary>
        <ValueRepresentation(ValueRepresentation.Enum)>
        <XmlRepresentation(XmlRepresentation.Always)>
        <XmlElementName("Mode")>
        <DefaultValue(0)>
        Public ReadOnly Property SunblindMode As GenericProperty(Of SmartSenseSunblindMode)
            Get
                ' The key must match the name given to AddProperty in InitializeProperties, or the
                ' lookup finds no property.
                Return Me.Properties("SunblindMode")
            End Get
        End Property

        ''' <summary>
        ''' A default of -1 means no register is assigned, and the group writer then leaves this
        ''' element out.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.Always)>
        <XmlElementName("TranslationCommandRegisterIndex")>
        <DefaultValue(-1)>
        Public ReadOnly Property TranslationCommandRegister As GenericProperty(Of Integer)
            Get
                Return Me.Properties("TranslationCommandRegister")
            End Get
        End Property

        <XmlRepresentation(XmlRepresentation.Always)>
        <XmlElementName("TranslationFeedbackRegisterIndex")>
        <DefaultValue(-1)>
        Public ReadOnly Property TranslationFeedbackRegister As GenericProperty(Of Integer)
            Get
                Return Me.Properties("TranslationFeedbackRegister")
            End Get
        End Property

        <XmlRepresentation(XmlRepresentation.Always)>
        <XmlElementName("RotationCommandRegisterIndex")>
        <DefaultValue(-1)>
        Public ReadOnly Property RotationCommandRegister As GenericProperty(Of Integer)
            Get
                Return Me.Properties("RotationCommandRegister")
            End Get
        End Property

        <XmlRepresentation(XmlRepresentation.Always)>
        <XmlElementName("RotationFeedbackRegisterIndex")>
        <DefaultValue(-1)>
        Public ReadOnly Property RotationFeedbackRegister As GenericProperty(Of Integer)
            Get
                Return Me.Properties("RotationFeedbackRegister")
            End Get
        End Property

        ''' <summary>
        ''' Registers the four register properties and the mode after the base properties, under the
        ''' same names the getters look up.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            MyBase.AddProperty(New GenericProperty(Of SmartSenseSunblindMode)(Me, "SunblindMode"))
            MyBase.AddProperty(New GenericProperty(Of Integer)(Me, "TranslationCommandRegister"))
            MyBase.AddProperty(New GenericProperty(Of Integer)(Me, "TranslationFeedbackRegister"))
            MyBase.AddProperty(New GenericProperty(Of Integer)(Me, "RotationCommandRegister"))
            MyBase.AddProperty(New GenericProperty(Of Integer)(Me, "RotationFeedbackRegister"))

            Me.Save()
        End Sub

    End Class
#End Region

#Region "SmartSenseCompilationSunblindGroupDefinition"
    ''' <summary>
    ''' Written as a SunblindGroups element by
    ''' SmartSenseCompilationSunblindGroupDefinitionXmlWriter.
    ''' </summary>
    <XmlElementName("SunblindGroups")>
    <ObjectXmlWriter(GetType(SmartSenseCompilationSunblindGroupDefinitionXmlWriter))>
    Public Class SmartSenseCompilationSunblindGroupDefinition
        Inherits SmartSenseCompilationGroupDefinition

#Region "Attributes"

        ''' <summary>
        ''' Shared, so one collection is cached for the type and reused by every instance.
        ''' </summary>
        Private Shared _SupportedComponentTypes As SmartSenseCompilationGroupComponentTypeCollection

#End Region 'Attributes

#Region "Properties"

        Public Overrides ReadOnly Property SupportedComponentTypes As SmartSenseCompilationGroupComponentTypeCollection
            Get
                ' The first read takes the base collection, adds the component types found in the
                ' executing assembly and caches it. Later reads return the cached collection
                ' without scanning again.
                If _SupportedComponentTypes Is Nothing Then
                    _SupportedComponentTypes = MyBase.SupportedComponentTypes
                    _SupportedComponentTypes.AddFromAssembly(Reflection.Assembly.GetExecutingAssembly)
                End If
                Return _SupportedComponentTypes
            End Get
        End Property

        <ValueRepresentation(ValueRepresentation.Enum)>
        <XmlRepresentation(XmlRepresentation.Always)>
        <XmlElementName("Mode")>
        <DefaultValue(0)>
        Public ReadOnly Property SunblindMode As GenericProperty(Of SmartSenseSunblindMode)
            Get
                Return Me.Properties("SunblindMode")
            End Get
        End Property

        ''' <summary>
        ''' Element names drop the Global prefix and match the element names used for the per-group
        ''' registers of SmartSenseCompilationSunblindGroup.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.Always)>
        <XmlElementName("TranslationCommandRegisterIndex")>
        <DefaultValue(-1)>
        Public ReadOnly Property GlobalTranslationCommandRegister As GenericProperty(Of Integer)
            Get
                Return Me.Properties("GlobalTranslationCommandRegister")
            End Get
        End Property

        <XmlRepresentation(XmlRepresentation.Always)>
        <XmlElementName("TranslationFeedbackRegisterIndex")>
        <DefaultValue(-1)>
        Public ReadOnly Property GlobalTranslationFeedbackRegister As GenericProperty(Of Integer)
            Get
                Return Me.Properties("GlobalTranslationFeedbackRegister")
            End Get
        End Property

        <XmlRepresentation(XmlRepresentation.Always)>
        <XmlElementName("RotationCommandRegisterIndex")>
        <DefaultValue(-1)>
        Public ReadOnly Property GlobalRotationCommandRegister As GenericProperty(Of Integer)
            Get
                Return Me.Properties("GlobalRotationCommandRegister")
            End Get
        End Property

        <XmlRepresentation(XmlRepresentation.Always)>
        <XmlElementName("RotationFeedbackRegisterIndex")>
        <DefaultValue(-1)>
        Public ReadOnly Property GlobalRotationFeedbackRegister As GenericProperty(Of Integer)
            Get
                Return Me.Properties("GlobalRotationFeedbackRegister")
            End Get
        End Property

#End Region 'Properties

#Region "Constructors"

        Public Sub New()
            ' The parameterless constructor gives the definition an empty name.
            MyBase.New(String.Empty)
        End Sub

        Public Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region 'Constructors

#Region "Methods"

        ''' <summary>
        ''' Adds the mode and the four global register properties on top of the base properties; the
        ''' names must match the lookups in the getters.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            MyBase.AddProperty(New GenericProperty(Of SmartSenseSunblindMode)(Me, "SunblindMode"))
            MyBase.AddProperty(New GenericProperty(Of Integer)(Me, "GlobalTranslationCommandRegister"))
            MyBase.AddProperty(New GenericProperty(Of Integer)(Me, "GlobalTranslationFeedbackRegister"))
            MyBase.AddProperty(New GenericProperty(Of Integer)(Me, "GlobalRotationCommandRegister"))
            MyBase.AddProperty(New GenericProperty(Of Integer)(Me, "GlobalRotationFeedbackRegister"))

            Me.Save()
        End Sub

#End Region 'Methods
    End Class
#End Region

#Region "SmartSenseCompilationSunblindGroupDefinitionBuilder"
    Public Class SmartSenseCompilationSunblindGroupDefinitionBuilder
        Implements ISmartSenseCompilationGroupDefinitionBuilder

#Region "Attributes"

        Private m_ModuleOutput As SmartSenseModuleCompilationOutput

        Private m_SimpleConfig As SmartSenseSimpleConfigurationResource

#End Region 'Attributes

#Region "Properties"
        Public ReadOnly Property ModuleOutput As SmartSenseModuleCompilationOutput Implements ISmartSenseCompilationGroupDefinitionBuilder.ModuleOutput
            Get
                Return m_ModuleOutput
            End Get
        End Property

        Private ReadOnly Property ISmartSenseCompilationGroupDefinitionBuilder_Config As SmartSenseConfigurationResource Implements ISmartSenseCompilationGroupDefinitionBuilder.Config
            Get
                Return SimpleConfig
            End Get
        End Property

        Public ReadOnly Property SimpleConfig As SmartSenseSimpleConfigurationResource
            Get
                Return m_SimpleConfig
            End Get
        End Property

#End Region 'Properties

#Region "Constructors"

        Public Sub New(ByVal moduleOutput As SmartSenseModuleCompilationOutput, ByVal simpleConfig As SmartSenseSimpleConfigurationResource)
            m_ModuleOutput = moduleOutput
            m_SimpleConfig = simpleConfig
        End Sub

#End Region 'Constructors

#Region "Methods"

        ''' <summary>
        ''' Mirrors the light builder but handles two axes, translation and rotation, each with a
        ''' command and a feedback register.
        ''' </summary>
        Public Sub BuildGroupDefinition(ByVal compilationGroupDefinition As SmartSenseCompilationGroupDefinition) Implements ISmartSenseCompilationGroupDefinitionBuilder.BuildGroupDefinition
            Dim grpDef = TryCast(compilationGroupDefinition, SmartSenseCompilationSunblindGroupDefinition)
            ' A configured definition of any other type than SmartSenseSunblindGroupDefinition
            ' counts as absent.
            Dim groupDefinition = TryCast(SimpleConfig.SunblindGroupDefinition.Value.GetGroupDefinition(), SmartSenseSunblindGroupDefinition)
            If grpDef IsNot Nothing Then
                ' The definition is filled only when sunblinds are shown and a sunblind definition
                ' exists; all other cases go to the Else branch.
                If SimpleConfig.ShowSunblind.Value AndAlso groupDefinition IsNot Nothing Then
                    grpDef.Enabled.Value = True
                    grpDef.Name.Value = groupDefinition.Name.Value
                    grpDef.SunblindMode.Value = groupDefinition.GetGlobalSunblindMode()
                    ' Global values resolve through the same value register table as the per-group
                    ' values below.
                    grpDef.GlobalTranslationCommandRegister.Value = ModuleOutput.ValueRegisters.GetValueRegisterIndex(groupDefinition.GlobalSunblindTranslationValue.Value.GetValue())
                    grpDef.GlobalTranslationFeedbackRegister.Value = ModuleOutput.ValueRegisters.GetValueRegisterIndex(groupDefinition.GlobalSunblindTranslationFeedbackValue.Value.GetValue())
                    grpDef.GlobalRotationCommandRegister.Value = ModuleOutput.ValueRegisters.GetValueRegisterIndex(groupDefinition.GlobalSunblindRotationValue.Value.GetValue())
                    grpDef.GlobalRotationFeedbackRegister.Value = ModuleOutput.ValueRegisters.GetValueRegisterIndex(groupDefinition.GlobalSunblindRotationFeedbackValue.Value.GetValue())
                    For Each grp In groupDefinition.SunblindGroups.Value
                        Dim group As SmartSenseCompilationSunblindGroup = New SmartSenseCompilationSunblindGroup
                        ' Index is the list position from IndexOf, so the first sunblind group
                        ' gets 0.
                        group.Index.Value = groupDefinition.SunblindGroups.Value.IndexOf(grp)
                        group.GroupId.Value = grp.GroupId
                        group.Name.Value = grp.Name.Value
                        group.SunblindMode.Value = grp.SunblindMode.Value
                        group.TranslationCommandRegister.Value = ModuleOutput.ValueRegisters.GetValueRegisterIndex(grp.SunblindTranslationValue.Value.GetValue())
                        group.TranslationFeedbackRegister.Value = ModuleOutput.ValueRegisters.GetValueRegisterIndex(grp.SunblindTranslationFeedbackValue.Value.GetValue())
                        group.RotationCommandRegister.Value = ModuleOutput.ValueRegisters.GetValueRegisterIndex(grp.SunblindRotationValue.Value.GetValue())
                        group.RotationFeedbackRegister.Value = ModuleOutput.ValueRegisters.GetValueRegisterIndex(grp.SunblindRotationFeedbackValue.Value.GetValue())

                        ' Appends to the target's existing Groups without clearing them first.
                        compilationGroupDefinition.Groups.Value.Add(group)
                    Next
                Else
                    ' Only Enabled is cleared; earlier name, mode, registers and groups stay as
                    ' they were.
                    grpDef.Enabled.Value = False
                End If
            End If
        End Sub

#End Region 'Methods

    End Class
#End Region

#Region "SmartSenseCompilationSunblindGroupDefinitionXmlWriter"
    ''' <summary>
    ''' Writes a SmartSenseCompilationSunblindGroupDefinition and leaves out global register
    ''' properties that hold -1.
    ''' </summary>
    Public Class SmartSenseCompilationSunblindGroupDefinitionXmlWriter
        Inherits SmartSenseCompilationGroupDefinitionXmlWriter
#Region "Properties"

        ''' <summary>
        ''' Shadows the base property with the definition type, so the register properties can be
        ''' reached without casts; both accessors go through the base property.
        ''' </summary>
        Public Shadows Property ObjectToWrite As SmartSenseCompilationSunblindGroupDefinition
            Get
                Return MyBase.ObjectToWrite
            End Get

            Set(value As SmartSenseCompilationSunblindGroupDefinition)
                MyBase.ObjectToWrite = value
            End Set
        End Property

#End Region 'Properties

#Region "Methods"

        ''' <summary>
        ''' Accepts the definition type and any type derived from it.
        ''' </summary>
        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return (GetType(SmartSenseCompilationSunblindGroupDefinition).IsAssignableFrom(objectType))
        End Function

        Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As System.Xml.XmlNode)
            ' Select Case True runs the first case whose condition is True, and Is compares by
            ' reference, so only the current object's own property instances match. For example,
            ' GlobalRotationCommandRegister at -1 returns early and no
            ' RotationCommandRegisterIndex element is written. At 3 it falls through to the base
            ' write.
            Select Case True
                Case prop Is ObjectToWrite.GlobalTranslationCommandRegister
                    If ObjectToWrite.GlobalTranslationCommandRegister.Value = -1 Then Exit Sub
                Case prop Is ObjectToWrite.GlobalTranslationFeedbackRegister
                    If ObjectToWrite.GlobalTranslationFeedbackRegister.Value = -1 Then Exit Sub
                Case prop Is ObjectToWrite.GlobalRotationCommandRegister
                    If ObjectToWrite.GlobalRotationCommandRegister.Value = -1 Then Exit Sub
                Case prop Is ObjectToWrite.GlobalRotationFeedbackRegister
                    If ObjectToWrite.GlobalRotationFeedbackRegister.Value = -1 Then Exit Sub
            End Select
            ' Every property not matched above, and every matched one not at -1, is written by the
            ' base writer.
            MyBase.WritePropertyToXmlNode(prop, node)
        End Sub

#End Region
    End Class
#End Region

#Region "SmartSenseCompilationSunblindGroupXmlWriter"
    ''' <summary>
    ''' Writes a SmartSenseCompilationSunblindGroup and leaves out per-group register properties
    ''' that hold -1.
    ''' </summary>
    Public Class SmartSenseCompilationSunblindGroupXmlWriter
        Inherits SmartSenseCompilationGroupComponentXmlWriter
#Region "Properties"

        ''' <summary>
        ''' Shadows the base property with the group type, so the register properties are reachable
        ''' without casts.
        ''' </summary>
        Public Shadows Property ObjectToWrite As SmartSenseCompilationSunblindGroup
            Get
                Return MyBase.ObjectToWrite
            End Get

            Set(value As SmartSenseCompilationSunblindGroup)
                MyBase.ObjectToWrite = value
            End Set
        End Property

#End Region 'Properties

#Region "Methods"

        ''' <summary>
        ''' Accepts the group type and any type derived from it.
        ''' </summary>
        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return (GetType(SmartSenseCompilationSunblindGroup).IsAssignableFrom(objectType))
        End Function

        Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As System.Xml.XmlNode)
            ' Matches by reference identity, as in the definition writer. A register still at its
            ' -1 default returns before the base write, so its element is omitted.
            Select Case True
                Case prop Is ObjectToWrite.TranslationCommandRegister
                    If ObjectToWrite.TranslationCommandRegister.Value = -1 Then Exit Sub
                Case prop Is ObjectToWrite.TranslationFeedbackRegister
                    If ObjectToWrite.TranslationFeedbackRegister.Value = -1 Then Exit Sub
                Case prop Is ObjectToWrite.RotationCommandRegister
                    If ObjectToWrite.RotationCommandRegister.Value = -1 Then Exit Sub
                Case prop Is ObjectToWrite.RotationFeedbackRegister
                    If ObjectToWrite.RotationFeedbackRegister.Value = -1 Then Exit Sub
            End Select
            MyBase.WritePropertyToXmlNode(prop, node)
        End Sub

#End Region
    End Class
#End Region
End Namespace
