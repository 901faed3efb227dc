' Produces the BACnet JSON form of an IP2BacnetHardwareInputResource, using the same
' BACnet-context attribute provider as the matching reader for JSON names and visibility.
' ShouldWriteProperty picks the properties that fit the resource's object type and signal
' interpretation. WritePropertyToJObject swaps the minimum and maximum for infinities when range
' checking is off. WriteVirtualPropertiesToJObject adds text values that have no backing property:
' a state-text array for multi-state inputs, or inactive and active texts for binary inputs.
Option Explicit On
Option Infer Off
Option Strict On

Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Guards
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Imports Newtonsoft.Json.Linq

Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.Synchronization
Imports Braretix.Gpl.Model.Configuration.Common

Namespace Configuration.IP2.Synchronization
    <ObjectAttributeProviderAttribute(GetType(IP2HardwareInputResourceJsonAttributeProvider), IP2HardwareInputResourceJsonAttributeProvider.BacnetContext)>
    Public Class IP2HardwareInputResourceBacnetJsonWriter
        Inherits IP2ObjectResourceBacnetJsonWriter

#Region " Public Properties "
        ''' <summary>
        ''' Typed view of the base ObjectToWrite; the getter casts and throws InvalidCastException
        ''' if another kind of object was stored.
        ''' </summary>
        Public Shadows Property ObjectToWrite As IP2BacnetHardwareInputResource
            Get
                Return CType(MyBase.ObjectToWrite, IP2BacnetHardwareInputResource)
            End Get
            Set(value As IP2BacnetHardwareInputResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property
#End Region

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2BacnetHardwareInputResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Unlike the reader, units, minimum and maximum are written, but only for analog inputs,
        ''' like the COV increment; persist-binary-stats needs Digital interpretation and the alarm
        ''' needs a non-Nothing value.
        ''' </summary>
        Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean
            If MyBase.ShouldWriteProperty(prop) Then
                Select Case True
                    Case prop Is ObjectToWrite.ObjectUnit : Return ObjectToWrite.ObjectType = ObjectType.AnalogInput
                    Case prop Is ObjectToWrite.CovIncrement : Return ObjectToWrite.ObjectType = ObjectType.AnalogInput
                    Case prop Is ObjectToWrite.PersistBinaryStats : Return ObjectToWrite.SignalInterpretation.Value = BacnetIPInputSignalInterpretation.Digital
                    Case prop Is ObjectToWrite.Minimum, prop Is ObjectToWrite.Maximum : Return ObjectToWrite.ObjectType = ObjectType.AnalogInput
                    Case prop Is ObjectToWrite.AlarmProperty : Return ObjectToWrite.AlarmProperty.Value IsNot Nothing
                    Case Else : Return True
                End Select
            End If
            Return False
        End Function

        ''' <summary>
        ''' For example, with CheckOutOfRange False and Digital interpretation, the minimum goes out
        ''' as negative infinity and the maximum as positive infinity under their resolved JSON
        ''' names. If CheckOutOfRange is True or the interpretation is CurrentLoop, the base writer
        ''' emits the stored limits instead.
        ''' </summary>
        Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As JContainer)
            Select Case True
                Case prop Is ObjectToWrite.Minimum
                    If Not ObjectToWrite.CheckOutOfRange.Value AndAlso ObjectToWrite.SignalInterpretation.Value <> BacnetIPInputSignalInterpretation.CurrentLoop Then
                        JsonTools.WriteElementValueFromPath(node, AttributeResolver.GetJsonPropertyFullName(prop), Single.NegativeInfinity)
                    Else
                        MyBase.WritePropertyToJObject(prop, node)
                    End If

                Case prop Is ObjectToWrite.Maximum
                    If Not ObjectToWrite.CheckOutOfRange.Value AndAlso ObjectToWrite.SignalInterpretation.Value <> BacnetIPInputSignalInterpretation.CurrentLoop Then
                        JsonTools.WriteElementValueFromPath(node, AttributeResolver.GetJsonPropertyFullName(prop), Single.PositiveInfinity)
                    Else
                        MyBase.WritePropertyToJObject(prop, node)
                    End If

                Case Else
                    MyBase.WritePropertyToJObject(prop, node)
            End Select
        End Sub

        ''' <summary>
        ''' Base virtual properties are written first; both helpers add keys only for their own
        ''' object type, so at most one of them writes anything.
        ''' </summary>
        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As JContainer)
            MyBase.WriteVirtualPropertiesToJObject(rootNode)

            'state-text array for multi-state resource
            WriteStateTexts(rootNode)
            WriteTrueAndFalseTexts(rootNode)
        End Sub

        Private Sub WriteStateTexts(rootNode As JContainer)
            If ObjectToWrite.ObjectType = ObjectType.MultiStateInput Then
                ' The whole array replaces the value of the "state-text" property created at the
                ' root.
                Dim stateTextArray As JArray = GetStateTextArray()
                CType(JsonTools.CreatePropertyFromPath(rootNode, "state-text"), JProperty).Value = stateTextArray
            End If
        End Sub

        ''' <summary>
        ''' Binary inputs get a pair of texts from the resource format and project; the first entry
        ''' becomes inactive-text and the second active-text, so the helper's list must hold at
        ''' least two items or the indexing throws.
        ''' </summary>
        Private Sub WriteTrueAndFalseTexts(rootNode As JContainer)
            If ObjectToWrite.ObjectType = ObjectType.BinaryInput Then
                Dim bacnetStates As List(Of String) = EnumStatesHelper.GetBinaryStatesFromFormat(CType(ObjectToWrite, ResourceUsageInfo).ResourceFormat, CType(ObjectToWrite, ResourceUsageInfo).Project)
                JsonTools.WriteElementValueFromPath(rootNode, "inactive-text", bacnetStates(0))
                JsonTools.WriteElementValueFromPath(rootNode, "active-text", bacnetStates(1))
            End If
        End Sub

        ''' <summary>
        ''' The states come from the resource format and project, with the {"Inactive", "Active"}
        ''' array handed to the helper as given; each string is copied into the JArray in list
        ''' order.
        ''' </summary>
        Private Function GetStateTextArray() As JArray

            Dim stateTextArray As New JArray()

            Dim states As List(Of String) = EnumStatesHelper.GetStatesFromFormat(CType(ObjectToWrite, ResourceUsageInfo).ResourceFormat, CType(ObjectToWrite, ResourceUsageInfo).Project, {"Inactive", "Active"})

            For Each state As String In states
                stateTextArray.Add(state)
            Next

            Return stateTextArray
        End Function


    End Class
End Namespace
