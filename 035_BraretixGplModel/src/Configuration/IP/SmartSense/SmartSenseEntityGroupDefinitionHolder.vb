' Group definition holder that an owning SmartSense entity connects to the group definition
' manager of its common resource. A real change of owner goes through OnOwningEntityChanged to
' SetGroupDefinitionManager. When reference management is on and an index is set, that releases
' the group definition at the old manager, acquires it at the new one and moves the event
' subscriptions. The owner reference is non-serialized, so after deserialization the holder has no
' manager until an owner is set. The owner's name is used as the user entity name.
Imports Braretix.Shared.Properties
Imports System.Runtime.Serialization

Namespace Configuration.IP.SmartSense
    <Serializable()> _
    <Braretix.Shared.ObjectWrite.Xml.ObjectXmlWriterAttribute(GetType(SmartSenseGroupDefinitionHolderXmlWriter))> _
    Public Class SmartSenseEntityGroupDefinitionHolder
        Inherits SmartSenseGroupDefinitionHolder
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

        Public Sub New(ByVal name As String, ByVal groupDefintionType As Type)
            MyBase.New(name, groupDefintionType)
        End Sub

        Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Methods "

#Region " Public "

        Public Sub SetOwningEntity(entity As ISmartSenseEntity) Implements ISmartSenseEntityOwnable.SetOwningEntity
            ' The same owner twice is a no-op, which avoids a second release and acquire at the
            ' manager.
            If Me.m_OwningEntity Is entity Then
                Return
            End If

            Dim oldValue As ISmartSenseEntity = Me.m_OwningEntity

            Me.m_OwningEntity = entity

            Me.OnOwningEntityChanged(oldValue, entity)
        End Sub

#End Region

#Region " Protected "

        Protected Overridable Sub OnOwningEntityChanged(ByVal oldEntity As ISmartSenseEntity, ByVal newEntity As ISmartSenseEntity)
            ' Clearing the owner, or an owner without a common resource, passes Nothing. The base
            ' then releases any acquired group definition and unsubscribes from the old manager.
            Dim commonResource = If(newEntity Is Nothing, Nothing, newEntity.GetCommonResource())

            Me.SetGroupDefinitionManager(If(commonResource Is Nothing, Nothing, commonResource.GroupDefinitionManager))
        End Sub

        ''' <summary>
        ''' With no owner, the base searches up the ownership chain for the nearest
        ''' ISmartSenseEntity and returns an empty string if there is none.
        ''' </summary>
        Protected Overrides Function GetUserEntityName() As String
            If Not Me.OwningEntity Is Nothing Then
                Return Me.OwningEntity.Name
            End If

            Return MyBase.GetUserEntityName()
        End Function

#End Region

#Region " Overrides "

        Public Overrides Function Clone() As Component
            ' GroupDefinitionType is passed to the constructor because the copy needs it. Other
            ' state comes from CopyTo.
            Dim clonedComponent As Component = New SmartSenseEntityGroupDefinitionHolder(Me.Name.Value, Me.GroupDefinitionType)

            Me.CopyTo(clonedComponent)

            Return clonedComponent
        End Function

#End Region

#End Region

    End Class


End Namespace
