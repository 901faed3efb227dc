' Writes the BACnet view of an IP2SmartSenseObjectResource. It uses
' IP2SmartSenseObjectResourceJsonAttributeProvider in its "Bacnet" context, which shows the COV,
' broadcast-mode and alarm properties and hides the input type. The gfx writer registers this
' class for its "WriteBacnet" request. Units and COV increment are written only for analog inputs.
' After the base virtual properties, binary inputs also get inactive and active texts taken from
' the resource format.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization.SmartSense
    ''' <summary>
    ''' The json writer for the input SmartSense properties in the gfx file
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2SmartSenseObjectResourceJsonAttributeProvider), "Bacnet")>
    Public Class IP2SmartSenseObjectResourceBacnetJsonWriter
        Inherits IP2ObjectResourceBacnetJsonWriter

#Region "Object properties"
        ''' <summary>
        ''' Gets or Sets the IP2SmartSenseObjectResource object.
        ''' </summary>
        Public Shadows Property ObjectToWrite As IP2SmartSenseObjectResource
            Get
                ' DirectCast throws if the base holds another type; CanWrite restricts this writer
                ' to IP2SmartSenseObjectResource and its subtypes.
                Return DirectCast(MyBase.ObjectToWrite, IP2SmartSenseObjectResource)
            End Get
            Set(ByVal value As IP2SmartSenseObjectResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property
#End Region

#Region "Overriden methods"
        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2SmartSenseObjectResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean
            ' A property the base writer rejects is never written, whatever the object type.
            If MyBase.ShouldWriteProperty(prop) = False Then
                Return False
            End If

            Select Case True
                Case prop Is ObjectToWrite.ObjectUnit
                    ' Units are written only for analog inputs. A binary input, for example, has
                    ' no "units" entry.
                    Return ObjectToWrite.ObjectType = ObjectType.AnalogInput
                Case prop Is ObjectToWrite.CovIncrement
                    ' The COV increment follows the same rule and appears only for analog inputs.
                    Return ObjectToWrite.ObjectType = ObjectType.AnalogInput
                Case Else
                    Return True
            End Select
        End Function

        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As Newtonsoft.Json.Linq.JContainer)
            ' The base virtual properties are written before the state texts, so the texts are
            ' added to a root node the base has already filled.
            MyBase.WriteVirtualPropertiesToJObject(rootNode)

            WriteTrueAndFalseTexts(rootNode)
        End Sub

        ''' <summary>
        ''' Override the writing method for the true and false text values
        ''' </summary>
        ''' <param name="rootNode">The root Json node</param>
        Private Sub WriteTrueAndFalseTexts(ByVal rootNode As Newtonsoft.Json.Linq.JContainer)
            ' Only binary inputs get state texts; for any other object type nothing is added here.
            If ObjectToWrite.ObjectType = ObjectType.BinaryInput Then
                ' The helper resolves the states from the resource format and the project. Index 0
                ' is used as the inactive text and index 1 as the active text.
                Dim binaryStates = EnumStatesHelper.GetBinaryStatesFromFormat(ObjectToWrite.ResourceFormat, ObjectToWrite.Project)
                ' Write the properties
                JsonTools.WriteElementValueFromPath(rootNode, "inactive-text", binaryStates(0))
                JsonTools.WriteElementValueFromPath(rootNode, "active-text", binaryStates(1))
            End If
        End Sub

#End Region
    End Class

End Namespace
