Namespace BcpProtocol.v3
    ''' <summary>
    ''' Used to flag for which service type this extension attribute is applicable to
    ''' </summary>
    ''' <remarks></remarks>
    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)> _
    Public NotInheritable Class ServiceClassAttribute
        Inherits Attribute
        Private m_ServiceClass As BcpServiceClass

        Public ReadOnly Property ServiceClass As BcpServiceClass
            Get
                Return m_ServiceClass
            End Get
        End Property

        ''' <summary>
        ''' Only one service class can be given per decorated class, since AllowMultiple is False.
        ''' </summary>
        Public Sub New(serviceClass As BcpServiceClass)
            m_ServiceClass = serviceClass
        End Sub
    End Class
End Namespace
