Imports System.Globalization
Imports System.Xml
Imports Braretix.Network.Data

Namespace Configuration.IP
    ''' <summary>
    ''' Provides a class to read a <see cref="BacnetIPTrendLogResource"/> from an xml node
    ''' </summary>
    Public Class BacnetIPTrendLogResourceXmlReader
        Inherits BacnetIPObjectResourceXmlReader

#Region "Public Properties"

        ''' <summary>
        ''' Object being read
        ''' </summary>
        ''' <value>The object to read.</value>
        ''' <returns>The object to read.</returns>
        Public Overloads Property ObjectToRead() As BacnetIPTrendLogResource
            Get
                Return MyBase.ObjectToRead
            End Get

            Set(ByVal value As BacnetIPTrendLogResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

#End Region

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(BacnetIPTrendLogResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Reads the property from xml node.
        ''' </summary>
        ''' <param name="prop">The object property.</param>
        ''' <param name="parentNode">The parent node to read the xml fragment to find the related data.</param>
        Protected Overrides Sub ReadPropertyFromXmlNode(prop As [Shared].Properties.ObjectProperty, parentNode As XmlNode)
            ' Override the following code to handle property reading from xml
            Select Case True
                ' Each handled case returns, so the base class does not also read the same
                ' property. Matching is by reference to the resource's own property objects.
                Case prop Is Me.ObjectToRead.LogInterval
                    Dim logInterval As Integer = 0
                    Dim logIntervalNode As XmlNode = parentNode.SelectSingleNode("Configuration/LogInterval")
                    If Not logIntervalNode Is Nothing Then
                        ' The file stores hundredths. The Double quotient is rounded into an
                        ' Integer, so "1500" gives 15 and "250" gives 2 (halves round to even).
                        logInterval = Convert.ToInt32(logIntervalNode.InnerText) / 100
                    End If

                    ' Zero leaves the current value in place. Zero comes from a missing node or a
                    ' value under 0.5 after scaling, and the writer emits 0 whenever the logging
                    ' type is not polling.
                    If logInterval <> 0 Then
                        prop.FastSetValue(logInterval)
                        prop.Save()
                    End If
                    Return
                Case prop Is Me.ObjectToRead.IntervalOffset
                    Dim intervalOffsetNode As XmlNode = parentNode.SelectSingleNode("Configuration/IntervalOffset")
                    If Not intervalOffsetNode Is Nothing Then
                        ' Also stored in hundredths, but unlike LogInterval a zero is applied. A
                        ' missing node leaves the property untouched.
                        prop.FastSetValue(Convert.ToInt32(intervalOffsetNode.InnerText) / 100)
                        prop.Save()
                    End If

                    Return
                Case prop Is Me.ObjectToRead.CovIncrement
                    Dim covIncrementNode As XmlNode = parentNode.SelectSingleNode("Configuration/ClientCovIncrement/RealIncrement")
                    ' Invariant culture makes "0.5" parse the same on any machine locale. A
                    ' missing RealIncrement, which is what a zero increment is written as, reads
                    ' back as 0.
                    prop.FastSetValue(If(covIncrementNode IsNot Nothing, Convert.ToSingle(covIncrementNode.InnerText, CultureInfo.InvariantCulture), 0.0F))
                    prop.Save()
                    Return
            End Select

            ' Let the base class try to read the property
            MyBase.ReadPropertyFromXmlNode(prop, parentNode)
        End Sub
    End Class
End Namespace
