' XML writer for SmartSenseEnumeration objects and their subclasses. On top of the base component
' output, it adds an id attribute from Index, a fullkey attribute from FullKey, and the XML of the
' enumeration returned by GetEnumeration. The id attribute is left out while configuration CRC
' data is being computed.
#Region " Imports "

Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml
Imports System.Xml

#End Region

Namespace Configuration.IP.SmartSense
    ''' <summary>
    ''' Custom Xml writer for SmartSenseEnumeration (Smart Sense enum)
    ''' </summary>
    Public Class SmartSenseEnumerationXmlWriter
        Inherits ComponentXmlWriter


        ''' <summary>
        ''' Typed view of the base ObjectToWrite. The getter casts, so the object assigned through
        ''' the base must be a SmartSenseEnumeration.
        ''' </summary>
        Public Overloads Property ObjectToWrite As SmartSenseEnumeration
            Get
                Return CType(MyBase.ObjectToWrite, SmartSenseEnumeration)
            End Get
            Set(ByVal value As SmartSenseEnumeration)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(ByVal objectType As System.Type) As Boolean
            Return GetType(SmartSenseEnumeration).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub WriteVirtualPropertiesToXmlNode(ByVal node As XmlNode)
            MyBase.WriteVirtualPropertiesToXmlNode(node)

            ' Skipping the id while computing CRC data keeps the index out of the data written in
            ' that mode.
            If Not Me.ObjectToWrite.IsComputingConfigurationCrcData Then
                'Index property
                XmlTools.InsertAttribute("id", node, Me.ObjectToWrite.Index, 0)
            End If

            'FullKey property
            XmlTools.InsertAttribute("fullkey", node, Me.ObjectToWrite.FullKey, 1)

            'Writes enumerations
            Dim enum_const As Enumeration = Me.ObjectToWrite.GetEnumeration
            ' If GetEnumeration returns Nothing, no enumeration content is written; the id and
            ' fullkey attributes are still written.
            If (enum_const IsNot Nothing) Then
                enum_const.WriteToXmlNode(node)
            End If
        End Sub

    End Class
End Namespace
