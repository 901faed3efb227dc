''' <summary>
''' Gives the network time out, in milliseconds, used when a property is read from or written to
''' the device.
''' </summary>
<AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=False)> _
Public NotInheritable Class NetworkTimeOutAttribute
    Inherits Attribute

    Private m_TimeOut As Integer

    Public ReadOnly Property TimeOut() As Integer
        Get
            Return m_TimeOut
        End Get
    End Property

    Public Sub New(ByVal timeOut As Integer)
        m_TimeOut = timeOut
    End Sub

End Class
