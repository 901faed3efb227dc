Imports System.ComponentModel
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectWrite.Json

Namespace Configuration.IP2.Synchronization
    ''' <summary>
    ''' Property definition for IP2 network resources that are linked to bacnet objects.
    ''' </summary>
    <ObjectJsonWriter(GetType(IP2NetworkValueResourceBacnetRemotePropertyJsonWriter))>
    Public Class IP2NetworkValueRemoteProperty
        Inherits Braretix.Shared.Properties.Component
        Implements IComponentFormatParameterProvider

#Region "Properties"

        ''' Isn't used, but overridden in order to be hidden
        <Browsable(False)>
        Public Overrides ReadOnly Property Name() As GenericProperty(Of String)
            Get
                ' Name is overridden only so that Browsable(False) hides it.
                Return MyBase.Name
            End Get
        End Property
        ''' <summary>
        ''' Bacnet identifier of the monitored property
        ''' </summary>
        Public ReadOnly Property Identifier() As GenericProperty(Of PropertyIdentifier)
            Get
                Return m_IdentifierProp
            End Get
        End Property
        Private m_IdentifierProp As GenericProperty(Of PropertyIdentifier)

        ''' <summary>
        ''' Operation to apply to the identified value in order to obtain the data value of the resource.
        ''' </summary>
        <DefaultValue(IP2NetworkValueRemotePropertyOperation.None)>
        <ValueRepresentation(ValueRepresentation.Configuration)>
        Public ReadOnly Property Operation() As GenericProperty(Of IP2NetworkValueRemotePropertyOperation)
            Get
                Return m_OperationProp
            End Get
        End Property
        Private m_OperationProp As GenericProperty(Of IP2NetworkValueRemotePropertyOperation)

        ''' <summary>
        ''' Base bacnet type. Used for specifying formats in Bacnet templates
        ''' </summary>
        <DefaultValue(AsnPrimitiveType.Real)>
        <ValueRepresentation(ValueRepresentation.Configuration)>
        Public ReadOnly Property DataType() As GenericProperty(Of AsnPrimitiveType)
            Get
                Return m_DataTypeProp
            End Get
        End Property
        Private m_DataTypeProp As GenericProperty(Of AsnPrimitiveType)

        Public Property IsDataTypeEffective As Boolean = True

        ''' <summary>
        ''' <para>Value used by the resource when the current property holds <see cref="PropertyManagerReliability.Faulty"/>.</para>
        ''' <para>Note: if <see cref="Resource.IsUsing"/> is set to False, <see cref="FallbackValue"/> is unaffected by set operations.</para>
        ''' </summary>
        <DefaultValue(Single.NaN)>
        Public ReadOnly Property FallbackValue() As GenericProperty(Of Single)
            Get
                Return m_FallbackValueProp
            End Get
        End Property
        Private m_FallbackValueProp As GenericProperty(Of Single)

        Public Property IsFallbackValueEffective As Boolean = True

        ''' <summary>
        ''' Determine if the value should be sent to the output in order to be synchronized with the Energy Supervisor.
        ''' </summary>
        <DefaultValue(False)>
        Public ReadOnly Property Synchronized() As GenericProperty(Of Boolean)
            Get
                Return m_SynchronizedProp
            End Get
        End Property
        Private m_SynchronizedProp As GenericProperty(Of Boolean)

        Public Property IsSynchronizedEffective As Boolean = True

#End Region

#Region "Overrides"

        ''' <summary>
        ''' All five properties are created and added before Save, so the saved state includes every
        ''' one of them.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()

            MyBase.InitializeProperties()

            m_IdentifierProp = New GenericProperty(Of PropertyIdentifier)(Me, "Identifier")
            AddProperty(m_IdentifierProp)

            m_OperationProp = New GenericProperty(Of IP2NetworkValueRemotePropertyOperation)(Me, "Operation")
            AddProperty(m_OperationProp)

            m_DataTypeProp = New GenericProperty(Of AsnPrimitiveType)(Me, "DataType")
            AddProperty(m_DataTypeProp)

            m_FallbackValueProp = New GenericProperty(Of Single)(Me, "FallbackValue")
            AddProperty(m_FallbackValueProp)

            m_SynchronizedProp = New GenericProperty(Of Boolean)(Me, "Synchronized")
            AddProperty(m_SynchronizedProp)

            'Save the property states
            Save()

        End Sub

#End Region

#Region "IComponentFormatParameterProvider Implementation"

        ''' <summary>
        ''' The Identifier enum goes through CStr, which gives its numeric value (an underlying
        ''' value of 85 becomes "85"). A new dictionary is built on each call, so changes made by a
        ''' caller are not kept.
        ''' </summary>
        Private ReadOnly Property FormatParameters As Dictionary(Of String, ComponentFormatParameter) Implements IComponentFormatParameterProvider.FormatParameters
            Get
                Return New Dictionary(Of String, ComponentFormatParameter) From {
                    {"propertyIdentifier", New ComponentFormatParameter(CStr(Me.Identifier.Value))}
                }
            End Get
        End Property

#End Region


    End Class
End Namespace
