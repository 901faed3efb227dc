Imports Braretix.Shared.ObjectWrite.Xml

''' <summary>
''' Writes a <see cref="SmartSenseLayoutStackContainer"/>: the component writing with the Id, for SmartSenseLayoutStackContainer and its subclasses.
''' </summary>
Public Class SmartSenseLayoutStackContainerXmlWriter
    Inherits SmartSenseLayoutContainerXmlWriter

    Public Overloads Property [ObjectToWrite] As SmartSenseLayoutStackContainer
        Get
            Return MyBase.ObjectToWrite
        End Get
        Set
            MyBase.ObjectToWrite = Value
        End Set
    End Property

    Public Overrides Function CanWrite(objectType As System.Type) As Boolean
        Return GetType(SmartSenseLayoutStackContainer).IsAssignableFrom(objectType)
    End Function

End Class
