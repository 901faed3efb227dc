' Writes SmartSenseNumericValue objects to XML, replacing the Minimum and Maximum bounds with
' infinities when the value has no range in use. Also holds a small immutable pair that links a
' resource Type to a description.
Imports System.Globalization
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Configuration.IP.SmartSense

#Region "VALUE XML WRITER"
    Public Class SmartSenseNumericValueXmlWriter
        Inherits SmartSenseValueXmlWriter

#Region "CONSTRUCTORS"

        Public Sub New()
            MyBase.New()
        End Sub

#End Region

#Region "PROPERTIES"

        Public Shadows Property ObjectToWrite As SmartSenseNumericValue
            Get
                Return CType(MyBase.ObjectToWrite, SmartSenseNumericValue)
            End Get
            Set(ByVal value As SmartSenseNumericValue)
                MyBase.ObjectToWrite = value
            End Set
        End Property

#End Region

#Region "METHODS"

        Public Overrides Function CanWrite(ByVal objectType As System.Type) As Boolean
            Return GetType(SmartSenseNumericValue).IsAssignableFrom(objectType)
        End Function
        ''' <summary>
        ''' When UseRange is False, Minimum is written as the invariant-culture text of negative
        ''' infinity and Maximum as positive infinity, and Return skips the base writer. With
        ''' UseRange True, or for any other property, control reaches the base call after End
        ''' Select.
        ''' </summary>
        Protected Overrides Sub WritePropertyToXmlNode(ByVal prop As ObjectProperty, ByVal node As System.Xml.XmlNode)
            Select Case True
                Case prop Is Me.ObjectToWrite.Minimum
                    If Not Me.ObjectToWrite.UseRange.Value Then
                        XmlTools.SetAttributeValue(XmlTools.NormalizeAttributeName(Me.XmlAttributeResolver.GetXmlPropertyName(prop)), node, Double.NegativeInfinity.ToString(CultureInfo.InvariantCulture))
                        Return
                    End If

                Case prop Is Me.ObjectToWrite.Maximum
                    If Not Me.ObjectToWrite.UseRange.Value Then
                        XmlTools.SetAttributeValue(XmlTools.NormalizeAttributeName(Me.XmlAttributeResolver.GetXmlPropertyName(prop)), node, Double.PositiveInfinity.ToString(CultureInfo.InvariantCulture))
                        Return
                    End If

            End Select

            MyBase.WritePropertyToXmlNode(prop, node)
        End Sub

#End Region

    End Class
#End Region

    ''' <summary>
    ''' Immutable pairing of a resource Type with a description string, both set only through the
    ''' constructor.
    ''' </summary>
    Public NotInheritable Class SmartSenseDataSourceResourceType
        Public ReadOnly Property ResourceType As Type
        Public ReadOnly Property ResourceTypeDescription As String

        Public Sub New(resourceType As Type, resourceTypeDescription As String)
            Me.ResourceType = resourceType
            Me.ResourceTypeDescription = resourceTypeDescription
        End Sub
    End Class
End Namespace
