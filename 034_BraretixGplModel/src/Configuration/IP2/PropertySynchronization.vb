' A BindingSynchronization with an extra "Triggers" property, which starts as an empty
' BindingSynchronizationTriggerCollection. It is added during property initialization and then
' saved.
Imports System.Runtime.Serialization

Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.ObjectRead.Json

Namespace Configuration.IP2

    <Serializable()>
    <ObjectJsonWriter(GetType(PropertySynchronizationJsonWriter))>
    <ObjectJsonReader(GetType(PropertySynchronizationJsonReader))>
    Public Class PropertySynchronization
        Inherits BindingSynchronization

        Public Overridable ReadOnly Property Triggers As GenericProperty(Of BindingSynchronizationTriggerCollection)
            Get
                ' Looks up the property by the same name used in InitializeProperties, so the two
                ' strings must stay equal.
                Return Me.Properties("Triggers")
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            Me.AddProperty(New GenericProperty(Of BindingSynchronizationTriggerCollection)(Me, "Triggers", New BindingSynchronizationTriggerCollection()))

            ' Save runs after Triggers is added, so the new property is already in place when it
            ' runs.
            Me.Save()

        End Sub


    End Class

End Namespace
