Imports System.Globalization
Imports System.Xml
Imports Braretix.Network.Data

Namespace Configuration.IP

    ''' <summary>
    ''' Provides a class to write a <see cref="BacnetIPTrendLogResource"/> in an xml node
    ''' </summary>
    Public Class BacnetIPTrendLogResourceXmlWriter
        Inherits BacnetIPObjectResourceXmlWriter

#Region "Public Properties"

        ''' <summary>
        ''' Object being written
        ''' </summary>
        ''' <value>The object to write.</value>
        ''' <returns>The object to write.</returns>
        Public Overloads Property ObjectToWrite() As BacnetIPTrendLogResource
            Get
                Return CType(MyBase.ObjectToWrite, BacnetIPTrendLogResource)
            End Get

            Set(ByVal value As BacnetIPTrendLogResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

#End Region

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(BacnetIPTrendLogResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Writes the property to xml node.
        ''' </summary>
        ''' <param name="prop">The object property.</param>
        ''' <param name="node">The node in which the xml fragment related to this object will be written.</param>
        Protected Overrides Sub WritePropertyToXmlNode(prop As [Shared].Properties.ObjectProperty, node As XmlNode)
            ' Override the following code to handle specific properties directly in this class
            ' In other case, the base class will or will not handle the writing of the property depending of the implementation of the base class.
            Select Case True
                ' Each handled case returns, so the base class does not write the same property a
                ' second time.
                Case prop Is Me.ObjectToWrite.LogInterval
                    Select Case Me.ObjectToWrite.LoggingType.Value
                        Case BacnetIPTrendLoggingType.Polled
                            ' Scaled to hundredths to match the reader, so 15 is written as
                            ' "1500". Non-polling types write 0, which the reader ignores, so the
                            ' stored interval survives a round trip.
                            [Shared].Xml.XmlTools.WriteElementValueFromPath(node, "Configuration\LogInterval", (Me.ObjectToWrite.LogInterval.Value * 100).ToString(CultureInfo.InvariantCulture))
                        Case Else
                            [Shared].Xml.XmlTools.WriteElementValueFromPath(node, "Configuration\LogInterval", 0)
                    End Select
                    Return
                Case prop Is Me.ObjectToWrite.FallbackPollInterval
                    Select Case Me.ObjectToWrite.LoggingType.Value
                        Case BacnetIPTrendLoggingType.Cov
                            ' Written unscaled, unlike the other intervals. Any logging type other
                            ' than Cov writes the fixed value 900.
                            [Shared].Xml.XmlTools.WriteElementValueFromPath(node, "Configuration\FallbackPollInterval", Me.ObjectToWrite.FallbackPollInterval.Value.ToString(CultureInfo.InvariantCulture))
                        Case Else
                            [Shared].Xml.XmlTools.WriteElementValueFromPath(node, "Configuration\FallbackPollInterval", 900)
                    End Select
                    Return
                Case prop Is Me.ObjectToWrite.IntervalOffset
                    ' Written for every logging type and scaled to hundredths like LogInterval, so
                    ' 3 becomes "300".
                    [Shared].Xml.XmlTools.WriteElementValueFromPath(node, "Configuration\IntervalOffset", (Me.ObjectToWrite.IntervalOffset.Value * 100).ToString(CultureInfo.InvariantCulture))
                    Return
                Case prop Is Me.ObjectToWrite.CovIncrement
                    ' A zero increment is written as an empty DefaultIncrement element instead of
                    ' a RealIncrement of 0. The reader turns the absent RealIncrement back into 0.
                    If Me.ObjectToWrite.CovIncrement.Value <> 0 Then
                        [Shared].Xml.XmlTools.WriteElementValueFromPath(node, "Configuration\ClientCovIncrement\RealIncrement", Me.ObjectToWrite.CovIncrement.Value.ToString(CultureInfo.InvariantCulture))
                    Else
                        [Shared].Xml.XmlTools.WriteElementValueFromPath(node, "Configuration\ClientCovIncrement\DefaultIncrement", "")
                    End If
                    Return
            End Select

            ' Let the base class try to write the property
            MyBase.WritePropertyToXmlNode(prop, node)
        End Sub

    End Class

End Namespace
