' Collects SmartSenseLayout objects in a plain generic list whose XML element name is "Layouts".
' It is marked as writable and tied to a writer class that takes all of its behaviour from
' GenericCollectionXmlWriter and adds no members of its own.
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Imports System.Collections.Generic

''' <summary>
''' Root element "Layouts". GenericCollectionXmlWriter writes each SmartSenseLayout.
''' </summary>
<XmlElementName("Layouts")>
<ObjectXmlWriter(GetType(SmartSenseLayoutCollectionXmlWriter))>
Public Class SmartSenseLayoutCollection
    Inherits List(Of SmartSenseLayout)
    Implements IWritableObject

#Region " Ctor "

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

End Class

Public Class SmartSenseLayoutCollectionXmlWriter
    Inherits GenericCollectionXmlWriter(Of SmartSenseLayout)


End Class
