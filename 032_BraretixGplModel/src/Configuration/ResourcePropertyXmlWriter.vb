Option Strict On
Option Explicit On


Namespace Configuration
    ''' <summary>
    ''' Describes resource property xml writer handling resource configuration.
    ''' </summary>
    Public Class ResourcePropertyXmlWriter
        Inherits Braretix.Shared.Properties.ObjectPropertyXmlWriter
#Region "properties"

        ''' <summary>
        ''' Get the <see cref="ResourceProperty"/> to write.
        ''' </summary>
        Public Shadows Property ObjectToWrite As ResourceProperty
            Get
                Return CType(MyBase.ObjectToWrite, ResourceProperty)
            End Get
            Set(value As ResourceProperty)
                MyBase.ObjectToWrite = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Create a new <see cref="ResourcePropertyXmlWriter"/> instance.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Accepts ResourceProperty and any type derived from it.
        ''' </summary>
        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(ResourceProperty).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Uses the property's own serialized form, the counterpart of SetSerializedValue in
        ''' ResourcePropertyXmlReader.
        ''' </summary>
        Protected Overrides Function GetStringValueForXml() As String
            Return ObjectToWrite.GetSerializedValue()
        End Function

    End Class
End Namespace
