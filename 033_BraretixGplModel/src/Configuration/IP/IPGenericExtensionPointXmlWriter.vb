Imports Braretix.Shared


Namespace Configuration.IP
''' <summary>
'''     The <see cref="IPGenericExtensionPoint" /> xml writer
''' </summary>
Public Class IPGenericExtensionPointXmlWriter
    Inherits [Shared].Properties.ComponentXmlWriter
    ''' <summary>
    '''     Gets or sets the object to write.
    ''' </summary>
    ''' <value>The object to write.</value>
    Public Overloads Property ObjectToWrite() As IPGenericExtensionPoint
        Get
            Return DirectCast(MyBase.ObjectToWrite, IPGenericExtensionPoint)
        End Get
        Set(ByVal value As IPGenericExtensionPoint)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    ''' <summary>
    '''     Determines if this <see cref="ComponentXmlWriter" /> instance can write or not an object of the type
    '''     <paramref name="objectType" /> .
    ''' </summary>
    ''' <param name="objectType">The type of an object.</param>
    ''' <returns><c>True</c>If this instance can write <paramref name="objectType" />, <c>False</c> otherwise.</returns>
    Public Overrides Function CanWrite(objectType As Type) As Boolean
        Return GetType(IPGenericExtensionPoint).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    '''     Writes the property prop to the <paramref name="node" />. The
    '''     property value is serialized in a specific way if necessary.
    ''' </summary>
    ''' <param name="prop">The property to write.</param>
    ''' <param name="node">The <see cref="System.Xml.XmlNode" /> to write to.</param>
    Protected Overrides Sub WritePropertyToXmlNode(prop As [Shared].Properties.ObjectProperty, node As System.Xml.XmlNode)
        ' Offset and Length are written only for the BitField and Update data types. For any other
        ' data type they are skipped, and no element is produced for them.
        If prop Is ObjectToWrite.Offset OrElse prop Is ObjectToWrite.Length Then
            If ObjectToWrite.DataType.Value <> ModbusPointDataType.BitField AndAlso ObjectToWrite.DataType.Value <> ModbusPointDataType.Update Then
                Exit Sub
            End If
        End If
        ' All other properties, and Offset and Length for those two data types, use the default
        ' writing.
        MyBase.WritePropertyToXmlNode(prop, node)
    End Sub
End Class
End Namespace
