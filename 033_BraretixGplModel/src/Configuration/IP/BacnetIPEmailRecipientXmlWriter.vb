Imports System.Xml
Imports Braretix.Shared


Namespace Configuration.IP
Public Class BacnetIPEmailRecipientXmlWriter
    Inherits [Shared].Properties.ComponentXmlWriter

    ''' <summary>
    '''     Gets or sets the object to write.
    ''' </summary>
    ''' <value>The object to write.</value>
    Public Overloads Property ObjectToWrite() As BacnetIPEmailRecipient
        Get
            Return DirectCast(MyBase.ObjectToWrite, BacnetIPEmailRecipient)
        End Get
        Set(ByVal value As BacnetIPEmailRecipient)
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
        Return GetType(BacnetIPEmailRecipient).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    '''     Writes the property prop to the <paramref name="node" />. The
    '''     property value is serialized in a specific way if necessary.
    ''' </summary>
    ''' <param name="prop">The property to write.</param>
    ''' <param name="node">The <see cref="System.Xml.XmlNode" /> to write to.</param>
    Protected Overrides Sub WritePropertyToXmlNode(prop As [Shared].Properties.ObjectProperty, node As XmlNode)

        ' Each Case compares property object references, not values. The first match wins, and any
        ' other property falls through to the base writer.
        Select Case True
            Case prop Is ObjectToWrite.DayOfWeek
                ' The selected days are written as a bit string under ValidDays.
                XmlTools.WriteElementValueFromPath(node, "ValidDays", ObjectToWrite.DayOfWeek.Value.GetValuesAsBitString())

            Case prop Is ObjectToWrite.StartTime
                ' Seconds are padded to the start of the minute, so a value like "08:30" becomes
                ' "08:30:00.00".
                XmlTools.WriteElementValueFromPath(node, "FromTime", ObjectToWrite.StartTime.Value & ":00.00")

            Case prop Is ObjectToWrite.EndTime
                ' Seconds are padded to the last hundredth of the minute, so "17:45" becomes
                ' "17:45:59.99" and the whole final minute falls inside the window.
                XmlTools.WriteElementValueFromPath(node, "ToTime", ObjectToWrite.EndTime.Value & ":59.99")

            Case prop Is ObjectToWrite.TransitionEnable
                ' Transitions is written as a bit string, like ValidDays.
                XmlTools.WriteElementValueFromPath(node, "Transitions", ObjectToWrite.TransitionEnable.Value.GetValuesAsBitString())

            Case Else
                MyBase.WritePropertyToXmlNode(prop, node)
        End Select
    End Sub

End Class
End Namespace
