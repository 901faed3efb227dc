' Reads a ResourceProperty from XML. CanRead accepts ResourceProperty and derived types. The
' string found in the XML goes through the property's own SetSerializedValue rather than the base
' conversion, and a value-changed notification follows.
Option Strict On
Option Explicit On


Imports Braretix.Shared.Properties

Namespace Configuration
    ''' <summary>
    ''' Describes resource property xml reader handling resource configuration.
    ''' </summary>
    Public Class ResourcePropertyXmlReader
        Inherits ObjectPropertyXmlReader
#Region "properties"

        ''' <summary>
        ''' Get the <see cref="ResourceProperty"/> to read.
        ''' </summary>
        Public Shadows Property ObjectToRead As ResourceProperty
            Get
                ' Casts the base object, so the type check done by CanRead keeps this valid.
                Return CType(MyBase.ObjectToRead, ResourceProperty)
            End Get
            Set(value As ResourceProperty)
                MyBase.ObjectToRead = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Create a new <see cref="ResourcePropertyXmlReader"/> instance.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(ResourceProperty).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub SetStringValueFromXml(value As String)
            ' The event args are built before the value changes, so they hold the old value
            ' together with the raw XML string, not the parsed value.
            Dim eArgs As New Braretix.Shared.Properties.PropertyValueChangedEventArgs(ObjectToRead, ObjectToRead.Value, value)
            ObjectToRead.SetSerializedValue(value)
            ' The notification is raised only after SetSerializedValue has completed.
            ObjectToRead.NotifyValueChanged(ObjectToRead, eArgs)
        End Sub

    End Class
End Namespace
