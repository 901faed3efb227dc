' Custom action holder that can be owned by a SmartSense entity and takes its custom action
' manager from that owner's common resource. SetOwningEntity stores the owner and, only when the
' reference actually changes, OnOwningEntityChanged looks up the owner's common resource and
' passes its CustomActionManager, or Nothing, to SetCustomActionManager. The owner field is not
' serialized, so a deserialized holder has no owner or manager link until SetOwningEntity is
' called. While it is owned, the user-facing entity name is the owner's name.
Imports Braretix.Shared.Properties
Imports System.Runtime.Serialization

Namespace Configuration.IP.SmartSense
    <Serializable()> _
    <System.ComponentModel.DisplayName("")> _
    <Braretix.Shared.ObjectWrite.Xml.ObjectXmlWriter(GetType(SmartSenseCustomActionHolderXmlWriter))> _
    Public Class SmartSenseEntityCustomActionHolder
        Inherits SmartSenseCustomActionHolder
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

        Public Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub

        Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region


#Region " Methods "

#Region " Public "

        Public Sub SetOwningEntity(ByVal entity As ISmartSenseEntity) Implements ISmartSenseEntityOwnable.SetOwningEntity
            ' Reference comparison: setting the same owner again, or Nothing when there is already
            ' none, returns without touching the manager.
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
            ' A Nothing owner and an owner with no common resource both end with
            ' SetCustomActionManager(Nothing), which detaches the holder.
            Dim commonResource = If(newEntity Is Nothing, Nothing, newEntity.GetCommonResource())

            Me.SetCustomActionManager(If(commonResource Is Nothing, Nothing, commonResource.CustomActionManager))
        End Sub

        ''' <summary>
        ''' Without an owner, the name comes from the base lookup.
        ''' </summary>
        Protected Overrides Function GetUserEntityName() As String
            If Not Me.OwningEntity Is Nothing Then
                Return Me.OwningEntity.Name
            End If

            Return MyBase.GetUserEntityName()
        End Function

#End Region

#Region " Overrides "

        ''' <summary>
        ''' The clone is built from the name alone and then filled by CopyTo. The constructor gives
        ''' it no owning entity.
        ''' </summary>
        Public Overrides Function Clone() As Component
            Dim clonedComponent As Component = New SmartSenseEntityCustomActionHolder(Me.Name.Value)

            Me.CopyTo(clonedComponent)

            Return clonedComponent
        End Function

#End Region

#End Region

    End Class
End Namespace
