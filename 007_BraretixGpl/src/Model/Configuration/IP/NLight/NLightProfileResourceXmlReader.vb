Imports Braretix.Gpl.Model.Configuration.IP.NLight
Imports Braretix.Shared.Properties

Namespace Model.Configuration.IP.NLight
	''' <summary>
	''' Renumbers the profile from its ResourceNumber, then matches its BACnet object children to
	''' the BacnetObject nodes. Missing children are created, listed ones are updated, and unlisted
	''' ones are deleted.
	''' </summary>
	Public Class NLightProfileResourceXmlReader
		Inherits IPResourceXmlReader

		Public Overloads Property ObjectToRead() As NLightProfileResource
			Get
				Return DirectCast(MyBase.ObjectToRead, NLightProfileResource)
			End Get

			Set
				MyBase.ObjectToRead = Value
			End Set
		End Property



		Public Overrides Function CanRead(ByVal objectType As Type) As Boolean
			Return GetType(NLightProfileResource).IsAssignableFrom(objectType)
		End Function

		Protected Overrides Sub InternalReadFromXmlNode(ByVal node As Xml.XmlNode, ByVal inContainerNode As Boolean)
			Try
				DirectCast(ObjectToRead, Braretix.Shared.ObjectRead.IReadableAware).NotifyBeginRead(Me)

				Me.ReadResourceNumberFromXmlNode(node)

				' This must be taken before the base read overwrites the name. Only a name that
				' still equalled the generated one is regenerated afterwards, so a custom name is
				' kept.
				Dim hasDefaultName As Boolean = (String.Equals(ObjectToRead.Name, ObjectToRead.GetGeneratedResourceName()))
				MyBase.InternalReadFromXmlNode(node, inContainerNode)

				' HACK : the base container node has its name overwritten by the name of its resource, so we need to re-set the correct name here
				If hasDefaultName Then
					Me.ObjectToRead.Name = Me.ObjectToRead.GetGeneratedResourceName()
				End If

				' Get a list of currently configured nLightResources.  We remove items from
				' this list as they are found in the XML.  After the list is reconciled with
				' the XML, everything leftover gets deleted
				Dim resourceToDelete = Me.ObjectToRead.GetRelationsAsSource(GetType(NLightBacnetObjectResource))

				For Each bacnetNode As Xml.XmlNode In node.SelectNodes("descendant::BacnetObject")

					Dim resourceType As Xml.XmlNode = bacnetNode.SelectSingleNode("ResourceType")
					' ObjectInstance is 1-based, so instance 1 maps to resource index 0. A missing
					' ObjectInstance node or non-numeric text throws here.
					Dim objectInstance As Integer = Convert.ToInt32(bacnetNode.SelectSingleNode("ObjectInstance").InnerText)

					NLightResourceHelper.MoveNLightDefinitionUnderConfigationNode(bacnetNode)

					Dim resourceClass As Type = Nothing
					Select Case resourceType.InnerText
						Case "nLightProfileState"
							resourceClass = GetType(NLightProfileStateResource)

						Case Else
							' Any other type aborts the whole read. Nodes handled before it stay
							' saved, the status is not set and nothing is deleted.
							Throw New InvalidConfigurationException(String.Format("Unknown nLight resource type of '{0}'", resourceType.InnerText))
					End Select

					Dim target = DirectCast(Me.ObjectToRead.ResourceManager.GetResourceInfo(resourceClass, objectInstance - 1, True), NLightBacnetObjectResource)
					If target Is Nothing Then
						' No resource exists with this index, so create it
						target = DirectCast(Me.ObjectToRead.ResourceManager.CreateInactiveResource(resourceClass, objectInstance - 1), NLightBacnetObjectResource)
						' add the relationship with owning resource
						Me.ObjectToRead.ResourceManager.AddRelation(Me.ObjectToRead, target, ResourceRelationshipType.Configuration)
					End If

					' Indicate that this resource is still needed in the XML
					resourceToDelete.RemoveAll(Function(r) r.ToResource.Index = target.Index)

					ObjectXmlHelper.ReadFromXmlNode(target, bacnetNode, Me.ReaderResolver)
					target.Save()

				Next

				' This is reached only after every node was read. A failure above leaves the
				' status unchanged and deletes nothing.
				Me.ObjectToRead.SetInSyncStatus(NLightConfigurationInSyncStatus.InSync)

				' Delete any resources that no longer exists in the XML file
				For Each bacnetInfo In resourceToDelete
					bacnetInfo.ToResource.Delete()
				Next

			Finally
				' This always pairs with NotifyBeginRead, even when a node throws.
				DirectCast(ObjectToRead, Braretix.Shared.ObjectRead.IReadableAware).NotifyEndRead(Me)
			End Try
		End Sub

		Private Sub ReadResourceNumberFromXmlNode(node As Xml.XmlNode)
			Dim resourceNumberNode As Xml.XmlNode = node.SelectSingleNode("Configuration/ResourceNumber")
			' Without a ResourceNumber the profile keeps its current index.
			If resourceNumberNode Is Nothing Then Return

			' ResourceNumber is 1-based: ResourceNumber 3 gives index 2.
			Dim resourceIndex As Integer = Convert.ToInt32(resourceNumberNode.InnerText) - 1
			If Me.ObjectToRead.Index <> resourceIndex Then
				' we need to change index of current object
				' change existing resource to the first index available:
				Dim existingResource = DirectCast(Me.ObjectToRead.ResourceManager.GetResourceInfo(GetType(NLightProfileResource), resourceIndex, True), NLightProfileResource)
				' Another profile holding the target index is first moved to the first free index,
				' so the two never share an index.
				If existingResource IsNot Nothing Then
					Dim newObjectInstance = Me.ObjectToRead.ResourceManager.GetFirstResourceIndex(GetType(NLightProfileResource), True)
					Me.ObjectToRead.ResourceManager.ChangeResourceIndex(existingResource, newObjectInstance)
				End If

				' perform change of resource number
				Me.ObjectToRead.ResourceManager.ChangeResourceIndex(Me.ObjectToRead, resourceIndex)
			End If
		End Sub


	End Class

End Namespace
