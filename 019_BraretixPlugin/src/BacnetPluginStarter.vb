''' <summary>
''' Starts BACnet applications on a BCP v3 server (a Niagara AX station).
''' </summary>
<PluginStartupType("bcsv3")>
Public MustInherit Class BacnetPluginStarter
    Inherits PluginStarter

    Private m_ModelRegistrations As List(Of BacnetModelRegistrationInfo)

    ''' <summary>
    ''' The device models the application registered for, read when it starts.
    ''' </summary>
    Public ReadOnly Property ModelRegistrations As List(Of BacnetModelRegistrationInfo)
        Get
            Return m_ModelRegistrations
        End Get
    End Property

    Public Overrides Sub Start(parameters As Dictionary(Of String, String))
        m_ModelRegistrations = GetModelRegistrationList()
        MyBase.Start(parameters)
    End Sub

    Protected Overrides Function CreateConnectionContext(parameters As Dictionary(Of String, String)) As ConnectionContext
        Return ObjectServerCreator.CreateAndOpenBacnetObjectServer(parameters)
    End Function

    Protected Overridable Function GetModelRegistrationList() As List(Of BacnetModelRegistrationInfo)
        Return New List(Of BacnetModelRegistrationInfo)
    End Function

End Class

''' <summary>
''' A device model an application handles: who makes it and which executable edits it.
''' </summary>
Public Class BacnetModelRegistrationInfo

    Public Property VendorId As Integer

    Public Property VendorName As String

    Public Property ModelTypeOrName As String

    Public Property ApplicationName As String

    Public Property ExecutablePath As String

End Class
