' Serializes the network resource that IP2ModbusRS485NetworkResourceGfxJsonWriter registers on the
' resolver for the resource's runtime type. The class only narrows the inherited ObjectToWrite and
' its CanWrite test. The resource it is given is held in the base class and is written from there.
Namespace Configuration.IP2.Synchronization


    ''' <summary>
    ''' Writes an IP2ModbusRS485NetworkResource. The JSON names come from
    ''' IP2ModbusRS485NetworkResourceJsonAttributeProvider, and all other behaviour comes from
    ''' IPResourceJsonWriter.
    ''' </summary>
    <Braretix.Shared.Properties.ObjectAttributeProviderAttribute(GetType(IP2ModbusRS485NetworkResourceJsonAttributeProvider))> _
    Public Class IP2ModbusRS485NetworkResourceJsonWriter
        Inherits IPResourceJsonWriter

        '/////////////////////////////////////////////////////////////////////////
        ' Constructor
        '/////////////////////////////////////////////////////////////////////////

        Public Sub New()
        End Sub

        '/////////////////////////////////////////////////////////////////////////
        ' Properties
        '/////////////////////////////////////////////////////////////////////////

        Public Shadows Property ObjectToWrite As Global.Braretix.Gpl.Model.Configuration.IP2.IP2ModbusRS485NetworkResource
            Get
                ' Nothing is returned as Nothing. A base-stored object that is not a network
                ' resource makes DirectCast throw InvalidCastException.
                Return DirectCast(MyBase.ObjectToWrite, Global.Braretix.Gpl.Model.Configuration.IP2.IP2ModbusRS485NetworkResource)
            End Get
            Set(ByVal value As Global.Braretix.Gpl.Model.Configuration.IP2.IP2ModbusRS485NetworkResource)
                ' Writes through to the base property, which is where the inherited writing code
                ' finds the object.
                MyBase.ObjectToWrite = value
            End Set
        End Property

        '/////////////////////////////////////////////////////////////////////////
        ' Methods
        '/////////////////////////////////////////////////////////////////////////

        Public Overrides Function CanWrite(ByVal objectType As System.Type) As Boolean
            ' Any type derived from IP2ModbusRS485NetworkResource is accepted as well.
            Return GetType(Global.Braretix.Gpl.Model.Configuration.IP2.IP2ModbusRS485NetworkResource).IsAssignableFrom(objectType)
        End Function

    End Class
End Namespace
