' Reads an LCD screen resource from JSON through the IP resource reader base, guided by the LCD
' screen attribute provider. The class only narrows ObjectToRead and accepts IP2LcdScreenResource
' or its subclasses in CanRead.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization

    <ObjectAttributeProvider(GetType(IP2LcdScreenResourceJsonAttributeProvider))>
    Public Class IP2LcdScreenResourceJsonReader
        Inherits IPResourceJsonReader

#Region "Properties"
        Public Overloads Property ObjectToRead As IP2LcdScreenResource
            Get
                Return DirectCast(MyBase.ObjectToRead, IP2LcdScreenResource)
            End Get
            Set(value As IP2LcdScreenResource)
                MyBase.ObjectToRead = value
            End Set
        End Property
#End Region

#Region "Methods"
        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2LcdScreenResource).IsAssignableFrom(objectType)
        End Function
#End Region

    End Class

End Namespace
