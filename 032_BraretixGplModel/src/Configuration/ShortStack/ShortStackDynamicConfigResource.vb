' Resource holding a dynamic configuration whose binary form is produced on demand rather than
' stored. A DynamicConfigHolder owned by the resource is compiled for the device platform whenever
' the ConfigurationData property is written to a stream. The holder itself travels through
' serialization under the "Holder" key.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Common.Dynamic
Imports System.Runtime.Serialization

Namespace Configuration.ShortStack
	<Serializable>
	<Description("Dynamic Configuration Data")>
	<IncludeInStatistics(False)>
	<DefaultResourceMode(ResourceMode.SingleIndex Or ResourceMode.SingleResource Or ResourceMode.InactiveAllowed)>
	<Configuration.Common.ResourceConfigurationInfo("DynamicConfig")>
	Public Class ShortStackDynamicConfigResource
		Inherits ShortStackResource
		Implements IDynamicConfigurationContainerResource
	
		#Region "Attributes"
		
		''' <summary>
		''' Left out of automatic serialization because GetObjectData and the restore paths write
		''' and read it explicitly under "Holder".
		''' </summary>
		<NonSerialized>
		Private m_ConfigurationHolder As DynamicConfigHolder
		
		#End Region
		
		#Region "Properties"

        Public ReadOnly Property ConfigurationHolder As DynamicConfigHolder Implements IDynamicConfigurationContainerResource.ConfigurationHolder
            Get
                ' Lazy creation covers an instance whose holder is still missing, so this getter
                ' never returns Nothing.
                If Me.m_ConfigurationHolder Is Nothing Then
                    Me.m_ConfigurationHolder = New DynamicConfigHolder()
                    Me.m_ConfigurationHolder.SetOwner(Me)
                End If
                Return Me.m_ConfigurationHolder
            End Get
        End Property

        Private ReadOnly Property Resource As AdvancedConfigurableResource Implements IDynamicConfigurationContainerResource.Resource
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property ConfigurationData As BinaryProperty
            Get
                Return CType(Me.Properties("ConfigurationData"), BinaryProperty)
            End Get
        End Property
		
		#End Region
		
		#Region "Methods"

        Public Sub New(index As Integer)
            MyBase.New(index)
            Me.m_ConfigurationHolder = New DynamicConfigHolder()
            Me.m_ConfigurationHolder.SetOwner(Me)
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
            Me.m_ConfigurationHolder = CType(info.GetValue("Holder", GetType(DynamicConfigHolder)), DynamicConfigHolder)
        End Sub

		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()

			' Its content is not serialized: the bytes are rebuilt from the holder each time the
			' property is written to a stream.
			Me.Properties.Add(New BinaryProperty(Me, "ConfigurationData", 10240))
			Me.ConfigurationData.CanBeSerialized = False
		End Sub
		
		Protected Overrides Sub WriteDataPropertyToStream(ByVal stream As IO.MemoryStream, ByVal prop As ResourceProperty)
			If prop Is Me.ConfigurationData Then
				' Compiles the current holder for this resource's platform and copies the output
				' bytes into the property before the base writes it. The output is disposed once
				' its data has been taken.
				Dim result As DynamicConfigCompilationOutput = ConfigurationHolder.Compile(Me.DevicePlatform)
				prop.Value = result.GetConfigurationData()

				result.Dispose()
			End If
			MyBase.WriteDataPropertyToStream(stream, prop)
		End Sub

        Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)
            ' Reads through the property rather than the field, so a holder is created if missing
            ' and the "Holder" entry always exists for the restore paths.
            info.AddValue("Holder", Me.ConfigurationHolder)
        End Sub

		Protected Overrides Sub SetObjectData(ByVal info As SerializationInfo)
			MyBase.SetObjectData(info)
            Me.m_ConfigurationHolder = CType(info.GetValue("Holder", GetType(DynamicConfigHolder)), DynamicConfigHolder)
			' Re-attaches the restored holder to this resource, as the constructors do for a new
			' one.
			Me.m_ConfigurationHolder.SetOwner(Me)
		End Sub
		
		#End Region
		
	End Class
End Namespace
