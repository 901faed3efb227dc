' Models a BACnet notification class object whose destinations carry names that are mirrored into
' an XML string property. Saving first writes the destination names into that XML. Cancelling,
' deserializing or changing the XML reads the names back into the destinations by position, which
' keeps the names and the XML in step. When serialized, the XML is paired with a file path for
' each index rather than stored as a plain value. Instance numbers in the identifier are Index +
' 1, and the object type is Hidden.
Imports System.Runtime.Serialization
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization.Xml

Namespace Configuration.Bacnet

    <Serializable()> _
    <System.ComponentModel.Description("Notification")> _
    <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic)> _
    <ResourceConfigurationInfo("Notification")> _
    Public Class BacnetNotificationClassResource

        Inherits BacnetObjectResource

        ''' <summary>
        ''' Backs SynchronizationLifeCycleOnly; marked NonSerialized, and nothing in this class
        ''' reads or sets it apart from the property.
        ''' </summary>
        <NonSerialized()> Private m_SynchronizationLifeCycleOnly As Boolean

        ' The synchronization that occurs should only impact the Life Cycle properties and not the others.
        ' Used to avoid multi-synchronization of the Notification-Class (which is used for both inputs and outputs binaries, pulse-counter
        ' and algorithms.
        Public Property SynchronizationLifeCycleOnly As Boolean
            Get
                Return m_SynchronizationLifeCycleOnly
            End Get
            Set(value As Boolean)
                m_SynchronizationLifeCycleOnly = value
            End Set
        End Property


        Public Overrides ReadOnly Property ObjectName As StringProperty
            Get
                Return Me.Properties.Item("ObjectName")
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType As ScalarProperty
            Get
                Return Properties.Item("ObjectType")
            End Get
        End Property
        Public Overrides ReadOnly Property Visible As BooleanProperty
            Get
                Return Properties.Item("Visible")
            End Get
        End Property

        ''' <summary>
        ''' Three unsigned 8-bit entries, each initialized to 255 in InitializeProperties.
        ''' </summary>
        Public ReadOnly Property Priority As ArrayProperty(Of ScalarProperty)
            Get
                Return Me.Properties.Item("Priority")
            End Get
        End Property

        ''' <summary>
        ''' Eight-bit field; bits 5, 6 and 7 are set at initialization.
        ''' </summary>
        Public ReadOnly Property AckRequired As BitFieldProperty
            Get
                Return Me.Properties.Item("AckRequired")
            End Get
        End Property

        Public ReadOnly Property Destinations As DynamicArrayProperty(Of BacnetDestinationProperty)
            Get
                Return Me.Properties.Item("Destinations")
            End Get
        End Property

        ''' <summary>
        ''' XML copy of the destination names, kept out of the binary stream and synchronized with
        ''' Destinations in both directions.
        ''' </summary>
        Public ReadOnly Property DestinationRecipientNamesXml As StringProperty
            Get
                Return Me.Properties.Item("DestinationRecipientNamesXml")
            End Get
        End Property


        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub


        Protected Overrides Sub InitializeProperties()

            Me.Properties.Add(New StringProperty(Me, "ObjectName", 32))
            Me.Properties.Add(New ArrayProperty(Of ScalarProperty)(Me, "Priority", 3, ScalarPropertyType.UnsignedInteger8Bits))
            Me.Properties.Add(New BitFieldProperty(Me, "AckRequired", 8))
            Me.Properties.Add(New DynamicArrayProperty(Of BacnetDestinationProperty)(Me, "Destinations", 0, 5))
            Me.Properties.Add(New ScalarProperty(Me, "ObjectType", ScalarPropertyType.UnsignedInteger8Bits))
            Me.Properties.Add(New BooleanProperty(Me, "Visible"))

            Me.Properties.Add(New StringProperty(Me, "DestinationRecipientNamesXml"))

            ObjectType.Value = 0
            ' Index 0 yields the display name of the type followed by " 1", so the numbering is
            ' 1-based and matches the identifier instance.
            ObjectName.Value = String.Format("{0} {1}", ResourceManager.GetResourceDisplayName(Me.GetType()), Me.Index + 1)
            Visible.IncludeInBinaryStream = False
            Visible.Value = False
            DestinationRecipientNamesXml.IncludeInBinaryStream = False

            ' Only bits 5 to 7 of the eight are set; bits 0 to 4 keep their default.
            AckRequired.Bits(5).Value = True
            AckRequired.Bits(6).Value = True
            AckRequired.Bits(7).Value = True

            ' Init Priority
            For Each priorityProperty As ScalarProperty In Priority.Elements
                priorityProperty.Value = 255
            Next

            ' Saving here also runs InternalSave, which writes the destination names into the XML.
            Save()
        End Sub

        Public Overrides Function GetObjectType() As BacnetObjectType
            Return BacnetObjectType.Hidden
        End Function

        Public Overrides Function GetObjectIdentifier() As ObjectIdentifier
            ' Instance numbers are 1-based: index 0 gives instance 1 and index 4 gives instance 5.
            Return New ObjectIdentifier(Global.Braretix.Network.Data.Bacnet.ObjectType.NotificationClass, Me.Index + 1)
        End Function
        Protected Overrides Sub InternalSave()
            ' Refreshes the XML from the current names before the base save, so that the saved XML
            ' matches the destinations.
            Me.SaveDestinationRecipientNamesToXml()
            MyBase.InternalSave()
        End Sub

        Public Overrides Sub Cancel()
            MyBase.Cancel()

            ' The base must restore the saved values first; the names are then reloaded from the
            ' restored XML, whereas the opposite order would read the XML that has not yet been
            ' reverted.
            Me.LoadDestinationRecipientNamesFromXml()
        End Sub

        Private Sub LoadDestinationRecipientNamesFromXml()
            Dim recipientList As XmlNodeList = Nothing
            Dim notifyClass As XmlDocument = Nothing

            ' <Recipients>
            '	<Recipient name ="name"/>
            '	<Recipient name ="name 2"/>
            ' </Recipients>

            notifyClass = New XmlDocument
            ' LoadXml throws XmlException if the stored string is not well-formed XML.
            notifyClass.LoadXml(Me.DestinationRecipientNamesXml.Value)
            recipientList = notifyClass.SelectNodes("/Recipients/Recipient")
            ' Names are matched by position: destination i takes the name of the i-th Recipient.
            ' With 3 destinations and 2 recipients, the third destination keeps its current name,
            ' and any surplus recipients are ignored.
            For iDest As Integer = 0 To Me.Destinations.Elements.Count - 1
                If (iDest < recipientList.Count) Then
                    DirectCast(Me.Destinations.Elements.Item(iDest), BacnetDestinationProperty).DestinationName.Value = recipientList.Item(iDest).Attributes.Item("name").InnerText
                End If
            Next
        End Sub

        Private Sub SaveDestinationRecipientNamesToXml()
            Dim xmlString As String

            ' Writes one Recipient element per destination, in list order, which is the order that
            ' the load relies on.
            Using stringWriter As StringWriter = New StringWriter()
                Using xmlWriter As XmlTextWriter = New XmlTextWriter(stringWriter)
                    xmlWriter.Formatting = Formatting.Indented
                    xmlWriter.WriteStartElement("Recipients")
                    For Each dest As BacnetDestinationProperty In Me.Destinations.Elements
                        xmlWriter.WriteStartElement("Recipient")
                        xmlWriter.WriteAttributeString("name", dest.DestinationName.Value)
                        xmlWriter.WriteEndElement()
                    Next
                    ' With no destinations, this closes an empty Recipients element.
                    xmlWriter.WriteEndElement()
                End Using
                xmlString = stringWriter.ToString()
            End Using

            ' If this assignment raises a property change, OnResourcePropertyChanged reads the
            ' same names straight back into the destinations.
            Me.DestinationRecipientNamesXml.Value = xmlString
        End Sub

        Protected Overrides Sub SerializeProperty(prop As ObjectProperty, info As SerializationInfo)
            ' The XML value is wrapped together with the path
            ' Config\Bacnet\Alarms\NotificationClass{Index+1}.xml, so index 2 gives
            ' NotificationClass3.xml; all other properties use the base serialization.
            If (prop Is Me.DestinationRecipientNamesXml) Then
                info.AddValue(Me.DestinationRecipientNamesXml.Name, _
                   New OuterableObject(String.Format("Config\Bacnet\Alarms\NotificationClass{0}.xml", Me.Index + 1), Me.DestinationRecipientNamesXml.GetSerializedValue(String.Empty)))
            Else
                MyBase.SerializeProperty(prop, info)
            End If

        End Sub
        Protected Overrides Sub DeserializeProperty(prop As ObjectProperty, info As SerializationInfo)
            ' The base restores the value first, so the load that follows reads the deserialized
            ' XML.
            MyBase.DeserializeProperty(prop, info)

            If (prop Is Me.DestinationRecipientNamesXml) Then
                LoadDestinationRecipientNamesFromXml()
            End If
        End Sub

        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            MyBase.OnResourcePropertyChanged(e)

            ' Any change to the XML string pushes the names back into Destinations by position.
            If (e.Property Is Me.DestinationRecipientNamesXml) Then
                LoadDestinationRecipientNamesFromXml()
            End If
        End Sub
    End Class


End Namespace
