' Ties a SmartSense value holder to the sensor entity that owns it. The holder takes its value
' manager from that entity's common resource and reports the entity's name as its user name.
' SetOwningEntity is the only way to change the owner, and OnOwningEntityChanged then resolves the
' value manager again.
Imports Braretix.Shared.Properties
Imports System.Runtime.Serialization

Namespace Configuration.IP.SmartSense
    ''' <summary>
    ''' Value holder placed as a property value of a sensor entity. The owner is not serialized, so
    ''' after deserialization it has no value manager until an owner is set again.
    ''' </summary>
    <Serializable()> _
    <Braretix.Shared.ObjectWrite.Xml.ObjectXmlWriterAttribute(GetType(SmartSenseValueHolderXmlWriter))> _
    Public Class SmartSenseEntityValueHolder
        Inherits SmartSenseValueHolder
        Implements ISmartSenseEntityOwnable

#Region " Properties "

#Region " OwningEntity Property Name "

        'Important note: Take care this one is not serialized.
        <NonSerialized()> _
        Private m_OwningEntity As ISmartSenseEntity

        ReadOnly Property OwningEntity As ISmartSenseEntity Implements ISmartSenseEntityOwnable.OwningEntity
            Get
                Return Me.m_OwningEntity
            End Get
        End Property

#End Region

#End Region

#Region " Constructors "

        Public Sub New(ByVal name As String, ByVal valueType As SmartSenseValueType)
            MyBase.New(name, valueType)
        End Sub

        Public Sub New(ByVal name As String, ByVal valueType As SmartSenseValueType, ByVal valueCategory As SmartSenseCategory, ByVal canUseInvisibleValue As Boolean, ByVal valueTemplateName As String)
            MyBase.New(name, valueType, valueCategory, canUseInvisibleValue, valueTemplateName)
        End Sub

        Public Sub New(ByVal name As String, ByVal valueType As SmartSenseValueType, ByVal valueCategory As SmartSenseCategory, ByVal canUseInvisibleValue As Boolean, ByVal valueTemplateNameMetric As String, ByVal valueTemplateNameUs As String)
            MyBase.New(name, valueType, valueCategory, canUseInvisibleValue, valueTemplateNameMetric, valueTemplateNameUs)
        End Sub

        Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Methods "

#Region " Public "

        Public Sub SetOwningEntity(entity As ISmartSenseEntity) Implements ISmartSenseEntityOwnable.SetOwningEntity
            ' Reference comparison makes reassigning the same owner a no-op, including Nothing to
            ' Nothing, so the value manager is not reset and overrides are not notified.
            If Me.m_OwningEntity Is entity Then
                Return
            End If

            ' The previous owner is kept so that an override of OnOwningEntityChanged can see both
            ' ends of the change.
            Dim oldValue As ISmartSenseEntity = Me.m_OwningEntity

            Me.m_OwningEntity = entity

            Me.OnOwningEntityChanged(oldValue, entity)
        End Sub

#End Region

#Region " Protected "

        Protected Overridable Sub OnOwningEntityChanged(ByVal oldEntity As ISmartSenseEntity, ByVal newEntity As ISmartSenseEntity)
            ' A Nothing owner, or an owner without a common resource, leads to
            ' SetValueManager(Nothing) and detaches the holder. An override that skips the base
            ' call leaves the value manager unchanged.
            Dim commonResource = If(newEntity Is Nothing, Nothing, newEntity.GetCommonResource())

            Me.SetValueManager(If(commonResource Is Nothing, Nothing, commonResource.ValueManager))
        End Sub

        Protected Overrides Function GetUserEntityName() As String
            ' Falls back to the base name when no owner is set, as after deserialization.
            If Not Me.OwningEntity Is Nothing Then
                Return Me.OwningEntity.Name
            End If

            Return MyBase.GetUserEntityName()
        End Function

#End Region

#Region " Overrides "

        Public Overrides Function Clone() As Component
            ' The clone is built from its six defining property values, and CopyTo then copies the
            ' rest. The constructor sets no owner.
            Dim clonedComponent As Component = New SmartSenseEntityValueHolder(Me.Name.Value, Me.ValueType.Value, Me.ValueCategory.Value, Me.CanUseInvisibleValue.Value, Me.ValueTemplateNameMetric.Value, Me.ValueTemplateNameUS.Value)

            Me.CopyTo(clonedComponent)

            Return clonedComponent
        End Function

#End Region

#End Region

    End Class


End Namespace
