' A Binding that requires both of its synchronization properties to hold a
' PropertySynchronization. A value of any other type is rejected before the change reaches the
' base class, and Nothing is still allowed. The JSON reader and writer attributes set how this
' binding is read and written.
Imports System.Runtime.Serialization

Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2

    <Serializable()>
    <ObjectJsonWriter(GetType(PropertyBindingJsonWriter))>
    <ObjectJsonReader(GetType(PropertyBindingJsonReader))>
    Public Class PropertyBinding
        Inherits Binding

        Public Sub New(ByVal owner As IBindingOwner)
            MyBase.New(owner)
        End Sub

        Public Sub New(ByVal owner As IBindingOwner, ByVal name As String)
            MyBase.New(owner, name)

        End Sub

        Protected Sub New(ByVal ownerGuid As String, ByVal name As String)
            MyBase.New(ownerGuid, name)
        End Sub

        Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' The new instance carries only the owner GUID and the current name value. Anything else
        ''' comes from the constructors.
        ''' </summary>
        Protected Overrides Function CreateInstance() As Binding
            Return New PropertyBinding(Me.OwnerGuid, Me.Name.Value)
        End Function

        ''' <summary>
        ''' The check runs before the base handler, so a wrong-typed value throws and the base never
        ''' sees that change.
        ''' </summary>
        Protected Overrides Sub OnPropertyValueChanging(ByVal e As PropertyValueChangingEventArgs)
            'verify that the synchronization properties are of type PropertySynchronization
            If (Object.ReferenceEquals(e.RootEvent.Property, Me.SyncAToB) OrElse Object.ReferenceEquals(e.RootEvent.Property, Me.SyncBToA)) Then
                If Not e.RootEvent.NewValue Is Nothing Then
                    If Not (TypeOf e.RootEvent.NewValue Is PropertySynchronization) Then
                        Throw New InvalidOperationException(String.Format("Property {0} must be of type {1}", DirectCast(e.RootEvent.Property, ObjectMember).Name, NameOf(PropertySynchronization)))
                    End If
                End If
            End If

            MyBase.OnPropertyValueChanging(e)

        End Sub

    End Class

End Namespace
