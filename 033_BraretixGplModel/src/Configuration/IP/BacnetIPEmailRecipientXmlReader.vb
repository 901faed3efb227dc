Namespace Configuration.IP
''' <summary>
''' Reads BacnetIPEmailRecipient components. The days, times and transitions are read from the
''' elements and formats the writer gives them; every other element goes through the default
''' ComponentXmlReader handling.
''' </summary>
Public Class BacnetIPEmailRecipientXmlReader
    Inherits [Shared].Properties.ComponentXmlReader
    ''' <summary>
    '''     Gets or sets the object to read.
    ''' </summary>
    ''' <value>The object to read.</value>
    Public Overloads Property ObjectToRead() As BacnetIPEmailRecipient
        Get
            ' DirectCast throws InvalidCastException if the base object is not a
            ' BacnetIPEmailRecipient.
            Return DirectCast(MyBase.ObjectToRead, BacnetIPEmailRecipient)
        End Get
        Set(ByVal value As BacnetIPEmailRecipient)
            MyBase.ObjectToRead = value
        End Set
    End Property


    ''' <summary>
    '''     Determines if this <see cref="ComponentXmlReader" /> instance can allocate or not an object of the type
    '''     <paramref name="objectType" /> .
    ''' </summary>
    ''' <param name="objectType">The type of the object to allocate.</param>
    ''' <returns><c>True</c>If this instance can allocate <paramref name="objectType" />, <c>False</c> otherwise.</returns>
    Public Overrides Function CanRead(objectType As Type) As Boolean
        Return GetType(BacnetIPEmailRecipient).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub ReadPropertyFromXmlNode(prop As [Shared].Properties.ObjectProperty, node As System.Xml.XmlNode)
        Dim valueNode As System.Xml.XmlNode
        Select Case True
            Case prop Is ObjectToRead.DayOfWeek
                valueNode = node.SelectSingleNode("ValidDays")
                If valueNode IsNot Nothing Then
                    ObjectToRead.DayOfWeek.Value.SetValuesFromBitString(valueNode.InnerText)
                End If

            Case prop Is ObjectToRead.StartTime, prop Is ObjectToRead.EndTime
                valueNode = node.SelectSingleNode(If(prop Is ObjectToRead.StartTime, "FromTime", "ToTime"))
                If valueNode IsNot Nothing Then
                    ' The seconds the writer appends are dropped, so "08:30:00.00" reads back as "08:30".
                    prop.FastSetValue(valueNode.InnerText.Substring(0, valueNode.InnerText.LastIndexOf(":"c)))
                End If

            Case prop Is ObjectToRead.TransitionEnable
                valueNode = node.SelectSingleNode("Transitions")
                If valueNode IsNot Nothing Then
                    ObjectToRead.TransitionEnable.Value.SetValuesFromBitString(valueNode.InnerText)
                End If

            Case Else
                MyBase.ReadPropertyFromXmlNode(prop, node)
        End Select
    End Sub
End Class
End Namespace
