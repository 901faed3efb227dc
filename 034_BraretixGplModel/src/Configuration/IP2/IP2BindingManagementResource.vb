' IP2 platform resource, fixed at one instance, that owns the bindings collection of a
' configuration. The collection is registered as the Bindings property during InitializeProperties
' and read back by that name. A shared helper creates owner identifiers for bindings.
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties

Namespace Configuration.IP2
  ''' <summary>
  ''' Handles custom binding configuration
  ''' </summary>
  <Serializable>
  <DefaultResourceMode(ResourceMode.V0V2)>
  <PlatformResource(GetType(IP2Platform))>
  <FixedResourceQuantity(1)>
  Public Class IP2BindingManagementResource
    Inherits IPResource

    Public Overridable ReadOnly Property Bindings As GenericProperty(Of BindingCollection)
      Get
        Return CType(MyBase.Properties("Bindings"), GenericProperty(Of BindingCollection))
      End Get
    End Property

    Public Sub New(index As Integer)
      MyBase.New(index)
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    ''' <inheritdoc/>
    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()
      ' Each resource starts with its own empty BindingCollection.
      MyBase.Properties.Add(New GenericProperty(Of BindingCollection)(Me, "Bindings", New BindingCollection()))
      Me.Save()
    End Sub

    Public Shared Function GenerateBindingOwnerGuid() As String
      ' The D format gives 32 hex digits in 8-4-4-4-12 hyphenated groups, 36 characters in all,
      ' upper-cased here.
      Return Guid.NewGuid().ToString("D").ToUpper()
    End Function

  End Class
End Namespace
