Imports Braretix.Shared.ObjectWrite.Xml

''' <summary>
''' Writes a <see cref="SmartSenseLayoutControl"/>: the component writing with the Id, for SmartSenseLayoutControl and its subclasses.
''' </summary>
Public Class SmartSenseLayoutControlXmlWriter
    Inherits SmartSenseLayoutComponentXmlWriter

    Public Overloads Property [ObjectToWrite] As SmartSenseLayoutControl
        Get
            Return MyBase.ObjectToWrite
        End Get
        Set
            MyBase.ObjectToWrite = Value
        End Set
    End Property

    Public Overrides Function CanWrite(objectType As System.Type) As Boolean
        Return GetType(SmartSenseLayoutControl).IsAssignableFrom(objectType)
    End Function

End Class
