Imports Braretix.Shared.ObjectWrite.Xml

''' <summary>
''' Writes a <see cref="SmartSenseLayoutView"/>: the component writing with the Id, for SmartSenseLayoutView and its subclasses.
''' </summary>
Public Class SmartSenseLayoutViewXmlWriter
    Inherits SmartSenseLayoutContainerXmlWriter

    Public Overloads Property [ObjectToWrite] As SmartSenseLayoutView
        Get
            Return MyBase.ObjectToWrite
        End Get
        Set
            MyBase.ObjectToWrite = Value
        End Set
    End Property

    Public Overrides Function CanWrite(objectType As System.Type) As Boolean
        Return GetType(SmartSenseLayoutView).IsAssignableFrom(objectType)
    End Function

End Class
