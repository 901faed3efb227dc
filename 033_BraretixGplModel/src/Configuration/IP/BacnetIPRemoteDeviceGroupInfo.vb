' Groups remote device information under a read-only name given at construction. The group keeps
' its devices in a collection property that is hidden from the browser and marked read-only.
Imports System.ComponentModel
Imports Braretix.Shared.Properties

Namespace Configuration.IP
    Public Class BacnetIPRemoteDeviceGroupInfo
        Inherits Braretix.Shared.Properties.Component

        <Category("General")>
        <ReadOnlyProperty(True)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property


        <Browsable(False)>
        <ReadOnlyProperty(True)>
        Public ReadOnly Property RemoteDevices As GenericProperty(Of ObjectPropertyContainerCollection(Of BacnetIPRemoteDeviceInfo))
            Get
                Return Properties("RemoteDevices")
            End Get
        End Property

        ''' <summary>
        ''' The name passed in goes straight to the base constructor.
        ''' </summary>
        Sub New(name As String)
            MyBase.New(name)
        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' Each group gets its own new, initially empty collection as the property's initial
            ' value.
            AddProperty(New GenericProperty(Of ObjectPropertyContainerCollection(Of BacnetIPRemoteDeviceInfo))(Me, "RemoteDevices",
                        New ObjectPropertyContainerCollection(Of BacnetIPRemoteDeviceInfo)()))
        End Sub
    End Class
End Namespace
