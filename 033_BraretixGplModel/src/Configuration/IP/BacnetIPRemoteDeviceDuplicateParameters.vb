' Holds the settings for duplicating a remote device as a component with a hidden, fixed name and
' three integer properties: the step between device instances, the number of copies and a start
' number. Each property is registered by key in InitializeProperties and read back by that key in
' its getter; the range and default attributes on each getter state the allowed values.
Imports System.ComponentModel
Imports Braretix.Shared.Properties

Namespace Configuration.IP
    Public Class BacnetIPRemoteDeviceDuplicateParameters
        Inherits Braretix.Shared.Properties.Component

        <Browsable(False)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        ''' <summary>
        ''' All three settings default to 1 and have a lower bound of 1; the upper bounds are 10000
        ''' for the step, 100 for copies and 100000 for the start number.
        ''' </summary>
        <DisplayName("Device Instance Increment Step")>
        <DefaultValue(1)>
        <Braretix.Shared.Properties.Range(1, 10000)>
        Public ReadOnly Property DeviceInstanceIncrementStep As [Shared].Properties.GenericProperty(Of Integer)
            Get
                Return Properties("DeviceInstanceIncrementStep")
            End Get
        End Property

        <DisplayName("Number Of Copies")>
        <DefaultValue(1)>
        <Braretix.Shared.Properties.Range(1, 100)>
        Public ReadOnly Property NumberOfCopies As [Shared].Properties.GenericProperty(Of Integer)
            Get
                Return Properties("NumberOfCopies")
            End Get
        End Property

        <DisplayName("Start Number")>
        <DefaultValue(1)>
        <Braretix.Shared.Properties.Range(1, 100000)>
        Public ReadOnly Property StartNumber As [Shared].Properties.GenericProperty(Of Integer)
            Get
                Return Properties("StartNumber")
            End Get
        End Property

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            Name.Value = "Duplicate Remote Device"
            Name.Save()

            AddProperty(New GenericProperty(Of Integer)(Me, "DeviceInstanceIncrementStep"))
            AddProperty(New GenericProperty(Of Integer)(Me, "NumberOfCopies"))
            AddProperty(New GenericProperty(Of Integer)(Me, "StartNumber"))
        End Sub
    End Class
End Namespace
