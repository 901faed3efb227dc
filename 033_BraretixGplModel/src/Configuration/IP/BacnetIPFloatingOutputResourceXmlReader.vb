Imports Braretix.Shared.Properties
Imports System.Xml


Namespace Configuration.IP
''' <summary>
'''     The <see cref="BacnetIPFloatingOutputResource" /> xml reader
''' </summary>
Public Class BacnetIPFloatingOutputResourceXmlReader
    Inherits IPResourceXmlReader
    ''' <summary>
    '''     Gets or sets the object to read.
    ''' </summary>
    ''' <value>The object to read.</value>
    Public Overloads Property ObjectToRead() As BacnetIPFloatingOutputResource
        Get
            Return DirectCast(MyBase.ObjectToRead, BacnetIPFloatingOutputResource)
        End Get
        Set(ByVal value As BacnetIPFloatingOutputResource)
            MyBase.ObjectToRead = value
        End Set
    End Property

    ''' <summary>
    '''     Determines if this reader instance can read or not an object of the type
    '''     <paramref name="objectType" /> .
    ''' </summary>
    ''' <param name="objectType">The type of an object.</param>
    ''' <returns><c>True</c>If this instance can read <paramref name="objectType" />, <c>False</c> otherwise.</returns>
    Public Overrides Function CanRead(objectType As Type) As Boolean
        Return GetType(BacnetIPFloatingOutputResource).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    '''     Reads the properties from <paramref name="node" /> and store their values.
    ''' </summary>
    ''' <param name="node">The <see cref="XmlNode" /> to read from.</param>
    Protected Overrides Sub ReadVirtualPropertiesFromXmlNode(node As XmlNode)
        MyBase.ReadVirtualPropertiesFromXmlNode(node)
        ' Runs after the base read, so the shared IP resource values are already set.
        ReadOutputsResourceNumberFromXmlNode(node)
    End Sub

    ''' <summary>
    '''     Reads the output Resources number from xml node.
    ''' </summary>
    ''' <param name="node">The Xml node to read from.</param>
    Private Sub ReadOutputsResourceNumberFromXmlNode(node As XmlNode)
        ' The XML holds 1-based output numbers and the model holds 0-based ones, so "3" is stored
        ' as 2.
        Dim xmlCloseOutputNode As XmlNode = node.SelectSingleNode("Configuration/CloseOutput")
        If xmlCloseOutputNode IsNot Nothing Then
            Dim number As Integer = -1
            ' Missing or non-numeric text leaves CloseOutput unchanged, because TryParse fails and
            ' no value is set. "0" in the XML is stored as -1.
            If Integer.TryParse(xmlCloseOutputNode.InnerText, number) Then
                ObjectToRead.CloseOutput.FastSetValue(number - 1)
            End If
        End If

        ' The same 1-based to 0-based rule applies to OpenOutput: "1" is stored as 0.
        Dim xmlOpenOutputNode As XmlNode = node.SelectSingleNode("Configuration/OpenOutput")
        If xmlOpenOutputNode IsNot Nothing Then
            Dim number As Integer = -1
            If Integer.TryParse(xmlOpenOutputNode.InnerText, number) Then
                ObjectToRead.OpenOutput.FastSetValue(number - 1)
            End If
        End If
    End Sub
End Class
End Namespace
