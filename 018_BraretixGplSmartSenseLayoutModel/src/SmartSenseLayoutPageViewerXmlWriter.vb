Imports Braretix.Shared.ObjectWrite.Xml

''' <summary>
''' Writes a <see cref="SmartSenseLayoutPageViewer"/>: the component writing with the Id, for SmartSenseLayoutPageViewer and its subclasses.
''' </summary>
Public Class SmartSenseLayoutPageViewerXmlWriter
    Inherits SmartSenseLayoutContainerXmlWriter

    Public Overloads Property [ObjectToWrite] As SmartSenseLayoutPageViewer
        Get
            Return MyBase.ObjectToWrite
        End Get
        Set
            MyBase.ObjectToWrite = Value
        End Set
    End Property

    Public Overrides Function CanWrite(objectType As System.Type) As Boolean
        Return GetType(SmartSenseLayoutPageViewer).IsAssignableFrom(objectType)
    End Function

End Class
