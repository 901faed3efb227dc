' Reads an nLight device resource from XML, with the options limiting model changes for the
' duration of one ReadFromXmlNode call. The read moves the device to the index from ResourceNumber
' and reads the properties. It restores a generated name and then brings the related BACnet
' objects in line with the BacnetObject descendant nodes. UniqueIdentifier comes from its own
' configuration node. AllowModelChanges governs three things: reading the Model property, creating
' missing BACnet objects, and deleting unmatched ones. Unlike the channel reader, this read opens
' no BeginUpdate/EndUpdate scope.
Namespace Model.Configuration.IP.NLight
    Public Class NLightDeviceResourceXmlReader
        Inherits IPResourceXmlReader

#Region "Methods"
        ''' <summary>
        ''' Typed view of the base ObjectToRead; the cast throws if the base holds something other
        ''' than an NLightDeviceResource.
        ''' </summary>
        Public Overloads Property ObjectToRead() As NLightDeviceResource
            Get
                Return DirectCast(MyBase.ObjectToRead, NLightDeviceResource)
            End Get
            Set(ByVal value As NLightDeviceResource)
                MyBase.ObjectToRead = value
            End Set
        End Property
#End Region


#Region "Properties"
        Private m_XmlReadOptions As NLightDeviceXmlReadOptions
        Private Property XmlReadOptions() As NLightDeviceXmlReadOptions
            Get
                ' With no stored options, every access returns a new default instance, so reads
                ' without options use the defaults of NLightDeviceXmlReadOptions.
                If m_XmlReadOptions Is Nothing Then Return New NLightDeviceXmlReadOptions()

                Return m_XmlReadOptions
            End Get
            Set(ByVal value As NLightDeviceXmlReadOptions)
                m_XmlReadOptions = value
            End Set
        End Property
#End Region

        Public Overloads Overrides Function CanRead(ByVal objectType As Type) As Boolean
            Return GetType(NLightDeviceResource).IsAssignableFrom(objectType)
        End Function


        Public Overloads Sub ReadFromXmlNode(parentNode As Xml.XmlNode, options As NLightDeviceXmlReadOptions)
            ' The options apply only during this call and are cleared in the Finally block even
            ' when the read throws.
            Try
                XmlReadOptions = options
                MyBase.ReadFromXmlNode(parentNode)

            Finally
                XmlReadOptions = Nothing
            End Try

        End Sub

        Protected Overrides Sub InternalReadFromXmlNode(node As System.Xml.XmlNode, inContainerNode As Boolean)

            Try
                ' NotifyBeginRead is always paired with NotifyEndRead in the Finally block.
                DirectCast(ObjectToRead, Braretix.Shared.ObjectRead.IReadableAware).NotifyBeginRead(Me)

                Me.ReadResourceNumberFromXmlNode(node)

                ' This is checked before the base read can replace Name. A device still named with
                ' its generated or default display name is renamed to the generated name
                ' afterwards, which reflects the possibly changed index.
                Dim readDefaultNameAndCleanUpAfterReadingFromXml = String.Equals(ObjectToRead.Name, ObjectToRead.GetGeneratedResourceName()) _
                                                                   OrElse String.Equals(ObjectToRead.Name, ObjectToRead.GetDefaultNameToDisplay())
                MyBase.InternalReadFromXmlNode(node, inContainerNode)

                'The properties will be read in the same order as they are declared in the resource class
                If readDefaultNameAndCleanUpAfterReadingFromXml = True Then
                    'Passes to name invariant
                    ObjectToRead.Name = ObjectToRead.GetGeneratedResourceName()
                End If
                ' BacnetObject nodes are processed after the index and the properties have been
                ' read.
                Me.ReadObjectsFromXmlNodes(node.SelectNodes("descendant::BacnetObject"))

                'set insync status
                ObjectToRead.SetInSyncStatus(NLightConfigurationInSyncStatus.InSync)

            Finally
                DirectCast(ObjectToRead, Braretix.Shared.ObjectRead.IReadableAware).NotifyEndRead(Me)
            End Try
        End Sub


        Protected Overrides Sub ReadPropertyFromXmlNode(prop As Braretix.Shared.Properties.ObjectProperty, parentNode As Xml.XmlNode)

            ' Select Case True runs the first matching case only, and execution then continues to
            ' the base read below, unless the Model case returned.
            Select Case True
                Case prop Is ObjectToRead.UniqueIdentifier
                    ' The identifier is taken from Configuration/UniqueIdentifier and saved when
                    ' present; the base read still runs for this property afterwards.
                    Dim node = parentNode.SelectSingleNode("Configuration/UniqueIdentifier")
                    If node IsNot Nothing Then
                        prop.FastSetValue(node.InnerText)
                        prop.Save()
                    End If

                ' With model changes disallowed, the Model property is never read, so the device
                ' keeps its current model.
                Case prop Is ObjectToRead.Model AndAlso XmlReadOptions.AllowModelChanges = False
                    Return
            End Select

            MyBase.ReadPropertyFromXmlNode(prop, parentNode)
        End Sub

        Private Sub ReadResourceNumberFromXmlNode(deviceNode As Xml.XmlNode)
            'Tries to read resource number
            Dim node = deviceNode.SelectSingleNode("Configuration/ResourceNumber")
            If node Is Nothing Then Return

            ' ResourceNumber is one-based: "3" becomes index 2. Text that is not a number makes
            ' Convert.ToInt32 throw.
            Dim newIndex = Convert.ToInt32(node.InnerText) - 1 'zero base
            If ObjectToRead.Index = newIndex Then Return

            'Move existing resource (if any) out of its place so that we can set our new index
            Dim existingResourceAtDestination = DirectCast(ObjectToRead.ResourceManager.GetResourceInfo(GetType(NLightDeviceResource), newIndex, True), NLightDeviceResource)
            If existingResourceAtDestination IsNot Nothing Then
                'Must move to another place
                Dim destinationIndex = ObjectToRead.ResourceManager.GetFirstResourceIndex(GetType(NLightDeviceResource), True)
                ObjectToRead.ResourceManager.ChangeResourceIndex(existingResourceAtDestination, destinationIndex)
            End If

            ObjectToRead.ResourceManager.ChangeResourceIndex(ObjectToRead, newIndex)
        End Sub

        Private Sub ReadObjectsFromXmlNodes(deviceNodes As Xml.XmlNodeList)

            Dim existingRelations = ObjectToRead.GetRelationsAsSource(GetType(NLightBacnetObjectResource))
            ' Copies the existing relations to BACnet objects; the ones matched by XML nodes are
            ' removed, and the rest are handled after the loop.
            Dim relationsToRemove = New List(Of ResourceRelationship)(existingRelations)

            For Each deviceNode As Xml.XmlNode In deviceNodes

                NLightResourceHelper.MoveNLightDefinitionUnderConfigationNode(deviceNode)

                ' ObjectInstance is one-based; a node without it makes this line throw.
                Dim index = Convert.ToInt32(deviceNode.SelectSingleNode("Configuration/ObjectInstance").InnerText) - 1 'zero base

                ' Indexes this device cannot own are skipped, and their relations remain
                ' candidates for removal.
                If ObjectToRead.CanBeAssociatedToObjectResourceIndex(index) = False Then
                    Continue For
                End If

                Dim deviceResourceNameNode = deviceNode.SelectSingleNode("Configuration/ResourceType")

                Dim bacnetObjectResourceType = ObjectToRead.GetNLightBacnetObjectResourceTypeFromDeviceResourceName(deviceResourceNameNode.InnerText)
                Dim autoDeleteIfNotRecreated = False

                Dim objectToConfigure = DirectCast(ObjectToRead.ResourceManager.GetResourceInfo(bacnetObjectResourceType, index, True), NLightBacnetObjectResource)

                If objectToConfigure Is Nothing Then
                    ' Without AllowModelChanges, a missing object is not created and the node is
                    ' ignored.
                    If XmlReadOptions.AllowModelChanges = False Then
                        Continue For
                    End If

                    ' A newly created object starts inactive. Its relation to the device is added
                    ' in the Finally block, so it is linked even if reading or saving fails.
                    objectToConfigure = DirectCast(ObjectToRead.ResourceManager.CreateInactiveResource(bacnetObjectResourceType, index), NLightBacnetObjectResource)

                    autoDeleteIfNotRecreated = True
                Else
                    'remove relation from the collection that need to be removed
                    relationsToRemove.RemoveAll(Function(r) r.ToResource.Index = objectToConfigure.Index AndAlso r.ToResource.GetType() Is objectToConfigure.GetType())
                End If

                Try
                    Braretix.Shared.Properties.ObjectXmlHelper.ReadFromXmlNode(objectToConfigure, deviceNode, ReaderResolver)
                    DirectCast(objectToConfigure, AdvancedConfigurableResource).Save()
                Finally
                    If autoDeleteIfNotRecreated Then
                        ObjectToRead.ResourceManager.AddRelation(ObjectToRead, objectToConfigure, ResourceRelationshipType.Network)
                    End If
                End Try
            Next

            For Each relationToRemove In relationsToRemove
                ' Unmatched objects are kept and flagged NotInSync when model changes are
                ' disallowed; otherwise they are deleted.
                If XmlReadOptions.AllowModelChanges = False Then
                    DirectCast(relationToRemove.ToResource, NLightBacnetObjectResource).SetInSyncStatus(NLightConfigurationInSyncStatus.NotInSync)
                Else
                    relationToRemove.ToResource.Delete()
                End If
            Next
        End Sub

    End Class

End Namespace
