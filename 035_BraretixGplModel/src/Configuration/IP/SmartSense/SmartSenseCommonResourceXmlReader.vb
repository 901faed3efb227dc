' Reads SmartSenseCommonResource objects, including subclasses, from XML. The actual reading is
' inherited from IPResourceXmlReader. This class only narrows the accepted type and gives a typed
' view of the object being read.
Imports Braretix.Gpl.Model.Configuration.IP

Namespace Configuration.IP.SmartSense
    ''' <summary>
    ''' XML reader creating SmartSense Common Resources.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SmartSenseCommonResourceXmlReader
        Inherits IPResourceXmlReader

#Region " Constructors "

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overloads Property ObjectToRead() As SmartSenseCommonResource
            Get
                ' DirectCast throws InvalidCastException if the base holds an object of another
                ' type.
                Return DirectCast(MyBase.ObjectToRead, SmartSenseCommonResource)
            End Get
            Set(ByVal value As SmartSenseCommonResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(ByVal objectType As System.Type) As Boolean
            ' IsAssignableFrom also accepts types derived from SmartSenseCommonResource.
            Return GetType(SmartSenseCommonResource).IsAssignableFrom(objectType)
        End Function

#End Region

    End Class
End Namespace
