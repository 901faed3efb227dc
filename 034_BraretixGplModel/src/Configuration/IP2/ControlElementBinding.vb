Imports System.Runtime.Serialization
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace Configuration.IP2
  ''' <summary>
  ''' Handles IP2 Control element bindings
  ''' </summary>
  <Serializable>
  <ObjectJsonWriter(GetType(ControlElementBindingJsonWriter))>
  <ObjectJsonReader(GetType(ControlElementBindingJsonReader))>
  Public Class ControlElementBinding
    Inherits Binding

    ''' <summary>
    ''' Create a binding with an owner
    ''' </summary>
    ''' <param name="owner">Object owner of binding</param>
    Public Sub New(owner As IBindingOwner)
      MyBase.New(owner)
    End Sub

    ''' <summary>
    ''' Constructor used when a new binding is created from the user interface
    ''' </summary>
    ''' <param name="owner">Object owner of binding</param>
    ''' <param name="name">Object name</param>
    Public Sub New(owner As IBindingOwner, name As String)
      MyBase.New(owner, name)
    End Sub

    ''' <summary>
    ''' Constructor used when a new binding is created from the user interface
    ''' </summary>
    ''' <param name="ownerGuid">Object owner guid</param>
    ''' <param name="name">Object name</param>
    Protected Sub New(ownerGuid As String, name As String)
      ' Protected, and used by CreateInstance to build a new binding with the same owner guid and
      ' name.
      MyBase.New(ownerGuid, name)
    End Sub

    Public Sub New(info As SerializationInfo, context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    ''' <inheritdoc/>
    Protected Overrides Function CreateInstance() As Binding
      ' Only the owner guid and name are carried over here. No other property values are set.
      Return New ControlElementBinding(Me.OwnerGuid, Me.Name.Value)
    End Function

    ''' <inheritdoc/>
    Protected Overrides Sub OnPropertyValueChanging(e As PropertyValueChangingEventArgs)

      ' A non-null value for either sync direction must be a ControlElementSynchronization. Any
      ' other BindingSynchronization subclass throws InvalidOperationException. Nothing is
      ' allowed, and the writer outputs it as {}.
      If e.RootEvent.Property Is Me.SyncAToB OrElse
        e.RootEvent.Property Is Me.SyncBToA Then
        If e.RootEvent.NewValue IsNot Nothing AndAlso Not TypeOf (e.RootEvent.NewValue) Is ControlElementSynchronization Then
          Throw New InvalidOperationException(String.Format("Property {0} must be of type {1}", CType(e.RootEvent.Property, ObjectMember).Name, NameOf(ControlElementSynchronization)))
        End If
      End If

      ' Reached only after the type check passes, so a rejected value never reaches the base
      ' handler.
      MyBase.OnPropertyValueChanging(e)
    End Sub
  End Class
End Namespace
