' Pairs a resource property with a query path and, on request, resolves that path into a
' configuration property through the Lon service of the device that owns the property. The path
' can be replaced after construction, but the paired property cannot.
Imports Braretix.Network.Data


Namespace Configuration.ShortStack

    Public Class ConfigurationPropertyBindingInfo

#Region "Fields"

            Private m_ResourceProperty As ResourceProperty
            Private m_ConfigurationPropertyQueryPath As String

#End Region

#Region "Properties"

            Public ReadOnly Property ResourceProperty As ResourceProperty
                Get
                    Return m_ResourceProperty
                End Get
            End Property

            Public Property ConfigurationPropertyQueryPath As String
                Get
                    Return m_ConfigurationPropertyQueryPath
                End Get
                Set(value As String)
                    m_ConfigurationPropertyQueryPath = value
                End Set
            End Property

#End Region

#Region "Ctors"

            Public Sub New(resourceProperty As ResourceProperty, configurationPropertyQueryPath As String)
                MyBase.New()

                m_ResourceProperty = resourceProperty
                m_ConfigurationPropertyQueryPath = configurationPropertyQueryPath
            End Sub

#End Region

#Region "Methods"

            Public Function GetConfigurationProperty() As Lon.IConfigurationProperty
                ' Walks from the property to its owning resource, then to that resource's platform
                ' and device, and asks the device's Lon service to run the current path; each call
                ' asks the service again, so a changed path is used at once.
                Return ResourceProperty.ResourceOwner.DevicePlatform.Device.GetService(Of Lon.ILonService)().GetObjectFromQuery(Me.ConfigurationPropertyQueryPath, False)
            End Function

#End Region

    End Class


End Namespace
