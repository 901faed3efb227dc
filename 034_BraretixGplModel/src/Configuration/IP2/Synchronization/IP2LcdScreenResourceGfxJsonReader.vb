' Reads an LCD screen resource out of a GFX configuration response. ReadConfigration hands off to
' a request read named "Read". Its callback registers IP2LcdScreenResourceJsonReader for the
' resource's runtime type, so that reader parses the request's content.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization

    Public Class IP2LcdScreenResourceGfxJsonReader
        Inherits IP2GfxConfigurableResourceJsonReader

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

        Protected Overrides Sub ReadConfigration(node As JToken)
            ReadLcdScreenConfiguration(node)
        End Sub

#Region "JToken"
        Private Sub ReadLcdScreenConfiguration(node As JToken)
            ' Registering against the runtime type means a subclass instance is also handled by
            ' the LCD screen reader. The final True is passed through to the base helper
            ' unchanged.
            ReadRequestConfiguration(node, "Read", Sub(readerResolver As Braretix.Shared.ObjectRead.ObjectReaderResolver)
                                                       readerResolver.RegisterObjectReader(ObjectToRead.GetType(), GetType(IP2LcdScreenResourceJsonReader))
                                                   End Sub, True)
        End Sub
#End Region

#End Region

    End Class

End Namespace
