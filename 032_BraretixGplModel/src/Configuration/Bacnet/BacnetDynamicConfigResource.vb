' Keeps a dynamic configuration model for a BACnet resource and turns it into device bytes on
' demand. The DynamicConfigHolder sits outside the resource's property list and is serialized
' explicitly under the "Holder" key. The ConfigurationData binary property is not serialized; each
' time it is written to the stream, it is refilled by compiling the holder for the device
' platform. The holder's owner is set to this resource when it is created and when it is restored
' through SetObjectData.
Option Strict On
Option Explicit On
Option Infer On

Imports System.Runtime.Serialization
Imports System.ComponentModel

Imports Braretix.Network.Data
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Common.Dynamic
Imports Braretix.Gpl.Model.Basic
Imports Braretix.Shared.Properties

Namespace Configuration.Bacnet


    ''' <summary>
    ''' Dynamic configuration container for GenI-based controllers.
    ''' </summary>
    <Serializable()> _
    <Description("Dynamic Configuration Data")> _
    <IncludeInStatistics(False)> _
    <DefaultResourceMode(ResourceMode.SingleIndex Or ResourceMode.SingleResource Or ResourceMode.InactiveAllowed)> _
    <ResourceConfigurationInfo("DynamicConfig")> _
    Public Class BacnetDynamicConfigResource
        Inherits BacnetResource
        Implements IDynamicConfigurationContainerResource

#Region " Fields "

        ''' <summary>
        ''' Excluded from default serialization because GetObjectData and SetObjectData store it
        ''' under "Holder" themselves.
        ''' </summary>
        <NonSerialized()> _
        Private m_ConfigurationHolder As DynamicConfigHolder

#End Region

#Region " Properties "

        ''' <summary>
        ''' Creates and owns a holder on first access if the field is empty, so callers never
        ''' receive Nothing.
        ''' </summary>
        Public ReadOnly Property ConfigurationHolder As DynamicConfigHolder Implements IDynamicConfigurationContainerResource.ConfigurationHolder
            Get
                If (m_ConfigurationHolder Is Nothing) Then
                    m_ConfigurationHolder = New DynamicConfigHolder()
                    m_ConfigurationHolder.SetOwner(Me)
                End If
                Return m_ConfigurationHolder
            End Get
        End Property

        ''' <summary>
        ''' A private interface implementation that returns this resource itself.
        ''' </summary>
        Private ReadOnly Property Resource As AdvancedConfigurableResource Implements IDynamicConfigurationContainerResource.Resource
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property ConfigurationData As BinaryProperty
            Get
                Return DirectCast(Me.Properties.Item("ConfigurationData"), BinaryProperty)
            End Get
        End Property

#End Region

#Region " Constructor "

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
            m_ConfigurationHolder = New DynamicConfigHolder()
            m_ConfigurationHolder.SetOwner(Me)
        End Sub

        ''' <summary>
        ''' Reads the holder from the "Holder" entry. On this path SetOwner is not called;
        ''' SetObjectData does call it.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            Me.m_ConfigurationHolder = CType(info.GetValue("Holder", GetType(DynamicConfigHolder)), DynamicConfigHolder)
        End Sub

#End Region

#Region " Methods "

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' The property is sized at 10240. Its content is regenerated from the holder on each
            ' write, so it is marked as not serializable.
            Me.Properties.Add(New BinaryProperty(Me, "ConfigurationData", 10240))
            ConfigurationData.CanBeSerialized = False
        End Sub

        Protected Overrides Sub WriteDataPropertyToStream(ByVal stream As System.IO.MemoryStream, ByVal prop As Braretix.Gpl.Model.Configuration.ResourceProperty)
            ' Only ConfigurationData needs this handling; every other property goes straight to
            ' the base writer.
            If (prop Is ConfigurationData) Then
                'special case
                Dim output = ConfigurationHolder.Compile(DevicePlatform)
                ' The compiled bytes are stored in the property before the base call, so the
                ' stream receives freshly compiled data.
                prop.Value = output.GetConfigurationData()

                'Always good to put in the habit of disposing your compilation output.
                output.Dispose()
            End If

            MyBase.WriteDataPropertyToStream(stream, prop)
        End Sub

#Region " Serialization "

        Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)
            ' Goes through the property rather than the field, so a holder is created if needed
            ' and "Holder" is always written.
            info.AddValue("Holder", Me.ConfigurationHolder)
        End Sub

        Protected Overrides Sub SetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo)
            MyBase.SetObjectData(info)
            Me.m_ConfigurationHolder = CType(info.GetValue("Holder", GetType(DynamicConfigHolder)), DynamicConfigHolder)
            ' Rebinds the restored holder to this resource.
            Me.m_ConfigurationHolder.SetOwner(Me)
        End Sub

#End Region

#End Region

    End Class

End Namespace
