Imports Braretix.Shared.ObjectWrite.Xml

''' <summary>
''' Writes a <see cref="SmartSenseLayoutContainer"/>: the component writing with the Id, for SmartSenseLayoutContainer and its subclasses.
''' </summary>
Public Class SmartSenseLayoutContainerXmlWriter
    Inherits SmartSenseLayoutComponentXmlWriter

    Public Overloads Property [ObjectToWrite] As SmartSenseLayoutContainer
        Get
            Return MyBase.ObjectToWrite
        End Get
        Set
            MyBase.ObjectToWrite = Value
        End Set
    End Property

    Public Overrides Function CanWrite(objectType As System.Type) As Boolean
        Return GetType(SmartSenseLayoutContainer).IsAssignableFrom(objectType)
    End Function

End Class
