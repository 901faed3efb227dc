' Links a provider's state-text bindings to entries in one shared state text enumeration resource.
' For each binding, it either reuses an enumeration id that the binding already finds, or adds the
' binding's own enumeration by name. It then writes the resulting key into the binding's resource
' property.
Option Strict On
Option Explicit On
Option Infer Off

Imports RALNEZO.Gpl.Info.Common
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Properties
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common.Discovery
Imports System.IO.Ports
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model.Basic
Imports Braretix.Network.Data
Imports Braretix.Gpl.Model.Configuration.Common.Resources
Imports Braretix.Gpl.Model.Configuration.Common.Controller
Imports Braretix.Shared.Tools

Namespace Configuration.Bacnet
    ''' <summary>
    ''' Used by the <see cref="StateTextEnumeration"/> Create &amp; Update functions.
    ''' </summary>
    Public Class StateTextEnumerationBinder
#Region " Constructor & Property "

        ''' <summary>
        ''' Set once in the constructor and never replaced.
        ''' </summary>
        Private m_Provider As IStateTextEnumerationProvider

        ''' <summary>
        ''' Provides access to the Provider
        ''' </summary>
        Public ReadOnly Property Provider() As IStateTextEnumerationProvider
            Get
                Return m_Provider
            End Get
        End Property

#End Region
        ''' <summary>
        ''' Initializes a new instance of the <see cref="StateTextEnumerationBinder"/> class.
        ''' </summary>
        ''' <param name="provider">The resource owner.</param>
        Public Sub New(ByVal provider As IStateTextEnumerationProvider)
            m_Provider = provider
        End Sub

#Region " Methods "

        ''' <summary>
        ''' Does nothing when there is no provider or no bindings. The provider must also be a
        ''' BacnetResource, because its ResourceManager is reached through that cast.
        ''' </summary>
        Public Sub Bind()
            If Not Provider Is Nothing AndAlso Not Provider.StateTextEnumerationBindings Is Nothing Then
                ' Get or create a States Text enumeration resource.
                Dim enumerationsResource As StateTextResource = DirectCast(DirectCast(Provider, BacnetResource).ResourceManager.CreateInactiveResource(GetType(StateTextResource), 0), StateTextResource)
                For Each binding As StateTextEnumerationBindingInfo In Provider.StateTextEnumerationBindings
                    Dim resourceEnumerationId As Integer = binding.FindStateTextEnumerationId()
                    ' A found id is applied only if the store has that key. Otherwise the property
                    ' is left unchanged and nothing is created, because the ElseIf branch is
                    ' skipped.
                    If (resourceEnumerationId > -1) Then
                        'Assign the resource enumeration id.
                        If enumerationsResource.GetEnumerationFromKey(CStr(resourceEnumerationId)) IsNot Nothing Then
                            binding.ResourceProperty.Value = resourceEnumerationId
                        End If
                    ElseIf binding.StateTextEnumeration IsNot Nothing Then
                        'Create a new enumeration if necessary.
                        If enumerationsResource.GetEnumerationFromName(binding.StateTextEnumeration.Name) Is Nothing Then
                            enumerationsResource.Enumerations.Add(binding.StateTextEnumeration)
                            enumerationsResource.Save()
                            enumerationsResource.ConfigureDeviceAsync(enumerationsResource.DevicePlatform)
                        End If
                        'Get the resource enumeration id.
                        binding.ResourceProperty.Value = enumerationsResource.GetEnumerationFromName(binding.StateTextEnumeration.Name).Key
                    End If
                Next
            End If
        End Sub

#End Region
    End Class
End Namespace
