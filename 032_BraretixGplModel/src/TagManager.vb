' Keeps a name-indexed registry of reference hubs (outgoing tags) and reference targets (incoming
' tags), and converts between direct links and hub/target pairs. Names are trimmed and lowercased
' before every registry lookup, so matching ignores case and surrounding spaces. For a selection,
' GetLinkActions or GetObjectsAction picks an action. The Validate methods and CheckErrors throw
' when that action cannot be applied. The OnTransform methods then queue DeleteLink, AddShape,
' RemoveShape and CreateLink steps into one CompositeCommand, hand it to the document and execute
' it. Hub and target relationships are read while the commands are built, before any of them runs.
Imports System.Drawing
Imports Braretix.Gpl.Model.Commands
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks

Public Class TagManager
	''' <summary>
	''' Maps a normalized name to every target carrying it, since several targets may share one
	''' name. A key is removed once its list empties, so a present key never maps to an empty list.
	''' </summary>
	Private m_IncomingTags As New Dictionary(Of String, List(Of IncomingTag))()
	''' <summary>
	''' Maps a normalized name to the single hub that owns it. A later registration under the same
	''' name replaces the earlier hub.
	''' </summary>
	Private m_OutgoingTags As New Dictionary(Of String, OutgoingTag)()

	''' <summary>
	''' Passes no batch-reserved names, so only names already registered count as taken.
	''' </summary>
	Public Function GenerateUniqueOutgoingTagName(ByVal fromPort As IOutputPort) As String
		Return GetUniqueOutgoingTagName(GetBaseTagName(fromPort), Nothing)
	End Function

	''' <summary>
	''' Gets the base name for the tag.
	''' </summary>
	''' <param name="fromPort">port that originated the link to the tag.</param>
	''' <returns></returns>
	Private Function GetBaseTagName(ByVal fromPort As IOutputPort) As String
		Dim baseTagName As String
		' An exported input port is named after itself. Any other port uses its block name,
		' suffixed with "." and the port name unless the port is called exactly "Output"
		' (case-sensitive). For example, block Mixer with port Speed gives "Mixer.Speed", and with
		' port Output gives "Mixer".
		If TypeOf fromPort Is ExportedInputPort Then
			baseTagName = fromPort.Name
		Else
			baseTagName = fromPort.Block.Name
			If Not [String].Equals("Output", fromPort.Name) Then
				baseTagName = baseTagName & "." & fromPort.Name
			End If
		End If
		Return baseTagName
	End Function

	''' <summary>
	''' Gets the base name of the string part without the index.
	''' </summary>
	Private Function GetStringBaseName(ByVal name As String) As String
		Dim str = name.Trim()
		While str Like "*#"
			str = str.Substring(0, str.Length - 1)
		End While
		Return str
	End Function

	''' <summary>
	''' Tries to get the base name of the string part of it and the index of the trailing digits.
	''' </summary>
	''' <returns>-1 if there was digits at the end of the string, otherwise returns 0.</returns>
	Private Function TryGetBaseNameWithIndex(ByVal value As String, ByRef baseName As String, ByRef index As Integer) As Integer
		' Walks i back past every trailing digit, since Like "*#" matches a string ending in a
		' digit. "Pump12" stops at i=4, giving baseName "Pump" and index 12. "Pump" leaves i at
		' its full length. An all-digit "123" stops at 0, giving an empty baseName and index 123.
		Dim i As Integer = value.Length
		While value.Substring(0, i) Like "*#"
			i -= 1
		End While
		If i < value.Length Then
			index = CInt(value.Substring(i))
			baseName = value.Substring(0, i)
			Return -1
		Else
			baseName = value
			Return 0
		End If
	End Function

	Public Sub RegisterIncomingTag(ByVal tag As IncomingTag, ByVal oldTagName As String)
		' Both names are trimmed and lowercased before any empty check, so oldTagName must not be
		' Nothing; pass an empty string when the tag had no earlier name.
		Dim tagName = tag.TagName.Trim().ToLower()
		oldTagName = oldTagName.Trim().ToLower()
		SyncLock m_IncomingTags
			' The tag is moved out of its old name's list first, and the key is dropped when the
			' list empties, so a rename leaves no stale entry.
			If Not String.IsNullOrEmpty(oldTagName) AndAlso m_IncomingTags.ContainsKey(oldTagName) Then
				m_IncomingTags(oldTagName).Remove(tag)
				If m_IncomingTags(oldTagName).Count = 0 Then
					m_IncomingTags.Remove(oldTagName)
				End If
			End If

			If Not String.IsNullOrEmpty(tagName) Then
				If Not m_IncomingTags.ContainsKey(tagName) Then
					m_IncomingTags.Add(tagName, New List(Of IncomingTag)())
				End If
				' The Contains check stops repeated registration of the same tag under one name
				' from adding it twice.
				If Not m_IncomingTags(tagName).Contains(tag) Then
					m_IncomingTags(tagName).Add(tag)
				End If
			End If
		End SyncLock
	End Sub

	Public Sub RegisterOutgoingTag(ByVal tag As OutgoingTag, ByVal oldTagName As String)
		Dim tagName = tag.TagName.Trim().ToLower()
		oldTagName = oldTagName.Trim().ToLower()
		SyncLock m_OutgoingTags
			' The old key is dropped only while it still points to this tag, so renaming a hub
			' does not unregister a different hub that took over that name.
			If Not [String].IsNullOrEmpty(oldTagName) AndAlso m_OutgoingTags.ContainsKey(oldTagName) AndAlso m_OutgoingTags(oldTagName) Is tag Then
				m_OutgoingTags.Remove(oldTagName)
			End If

			If Not [String].IsNullOrEmpty(tagName) Then
				' allow overwrite if already exists
				m_OutgoingTags(tagName) = tag
			End If
		End SyncLock
	End Sub

	Public Sub UnregisterIncomingTag(ByVal tag As IncomingTag)
		' Lookup uses the tag's current name, so it must match the name the tag was last
		' registered under, or nothing is removed.
		Dim tagName = tag.TagName.Trim().ToLower()
		SyncLock m_IncomingTags
			If m_IncomingTags.ContainsKey(tagName) Then
				m_IncomingTags(tagName).Remove(tag)
				If m_IncomingTags(tagName).Count = 0 Then
					m_IncomingTags.Remove(tagName)
				End If
			End If
		End SyncLock
	End Sub

	Public Sub UnregisterOutgoingTag(ByVal tag As OutgoingTag)
		' The entry is removed only if it still belongs to this tag; another hub registered later
		' under the same name is left in place.
		Dim tagName As String = tag.TagName.Trim().ToLower()
		SyncLock m_OutgoingTags
			If m_OutgoingTags.ContainsKey(tagName) AndAlso m_OutgoingTags(tagName) Is tag Then
				m_OutgoingTags.Remove(tagName)
			End If
		End SyncLock
	End Sub

	Public Sub UnregisterTagsOfDocument(ByVal document As IDrawingDocument)
		' Unregisters each hub and target in the document by its current name; all other shapes
		' are ignored.
		For Each shape As Shape In document.Shapes
			If TypeOf shape Is OutgoingTag Then
				UnregisterOutgoingTag(TryCast(shape, OutgoingTag))
			ElseIf TypeOf shape Is IncomingTag Then
				UnregisterIncomingTag(TryCast(shape, IncomingTag))
			End If
		Next
	End Sub

	Public Function GetIncomingTags(ByVal tagName As String) As List(Of IncomingTag)
		tagName = tagName.Trim().ToLower()
		SyncLock m_IncomingTags
			If m_IncomingTags.ContainsKey(tagName) Then
				' Returns a copy, so callers can iterate or change it after the lock is released
				' without touching the registry list. An unknown name gives an empty list, never
				' Nothing.
				Return New List(Of IncomingTag)(m_IncomingTags(tagName))
			Else
				Return New List(Of IncomingTag)()
			End If
		End SyncLock
	End Function

	Public Function GetOutgoingTag(ByVal tagName As String) As OutgoingTag
		tagName = tagName.Trim().ToLower()
		SyncLock m_OutgoingTags
			' Falls through to Nothing when no hub owns the name.
			If m_OutgoingTags.ContainsKey(tagName) Then
				Return m_OutgoingTags(tagName)
			End If
		End SyncLock
		Return Nothing
	End Function

	Public Function GetObjectsAction(ByVal objects As Object()) As TagAction
		' Any object that is neither kind of tag makes the whole selection unsupported. A
		' selection made only of tags, or an empty one, maps to RemoveHubAndTargets.
		For Each obj As Object In objects
			If Not (TypeOf obj Is IncomingTag) AndAlso Not (TypeOf obj Is OutgoingTag) Then
				Return TagAction.None
			End If
		Next

		Return TagAction.RemoveHubAndTargets
	End Function

	Public Function GetLinkActions(ByVal links As Link()) As TagAction

		Dim isLinkToTagLink As Boolean = False
		Dim isLinkFromTagLink As Boolean = False
		Dim isLinkFromRegularLink As Boolean = False
		Dim isLinkToRegularLink As Boolean = False
		For Each link As Link In links

			' Each link is classified by its source end (a target tag or a regular port) and by
			' its destination end (a hub or a regular port).
			If TypeOf link.FromPort.Block Is IncomingTag Then
				' Link from a tag
				isLinkFromTagLink = True
			Else
				' Link from a regular port
				isLinkFromRegularLink = True
			End If

			If TypeOf link.ToPort.Block Is OutgoingTag Then
				' Link to a tag
				isLinkToTagLink = True
			Else
				' Link to a regular port
				isLinkToRegularLink = True
			End If
			'  If links of opposite type are found; invalid selection
			If (isLinkToRegularLink AndAlso isLinkToTagLink) OrElse (isLinkFromTagLink AndAlso isLinkFromRegularLink) Then
				Return TagAction.None
			End If
		Next
		' Check for case where both types are found
		Dim retVal = TagAction.None
		Dim testValue = True

		' Regular port to regular port gives AddHubAndTargets, regular port into a hub gives
		' RemoveHubAndTargets, and target to regular port gives RemoveTargets. Target into a hub,
		' or an empty array where every flag is False, stays None. Comparing with testValue is a
		' plain True test.
		If testValue = (isLinkToRegularLink AndAlso isLinkFromRegularLink) Then
			retVal = TagAction.AddHubAndTargets

		ElseIf testValue = (isLinkToTagLink AndAlso isLinkFromRegularLink) Then
			retVal = TagAction.RemoveHubAndTargets

		ElseIf testValue = (isLinkToRegularLink AndAlso isLinkFromTagLink) Then
			retVal = TagAction.RemoveTargets
		End If

		Return retVal
	End Function

	''' <summary>
	''' Validates if the transformation is possible for all objects. Throws expection if a transformation is not possible.
	''' </summary>
	Public Sub ValidateObjectsOperation(ByVal shapes As Object())
		' Every object must be a tag and pass CheckErrors; the first failure throws and stops the
		' loop.
		For Each value As Object In shapes
			If TypeOf value Is OutgoingTag OrElse TypeOf value Is IncomingTag Then
				CheckErrors(TryCast(value, Shape))
			Else
				Throw New Exception("Wrong shape type error '{0}': this type of the shape couldn't be transformed to links.")
			End If
		Next
	End Sub

	Public Sub ValidateLinkOperation(ByVal links As Link())
		Dim isHubToTargetSelected As Boolean = False
		Dim isHubFromTargetSelected As Boolean = False
		Dim isRegularToTargetSelected As Boolean = False
		Dim isRegularFromTargetSelected As Boolean = False
		For Each link As Link In links

			' Uses the same source and destination classification as GetLinkActions. Any tag end
			' is also run through CheckErrors, and a selection mixing both kinds on either end
			' throws.
			If TypeOf link.FromPort.Block Is IncomingTag Then
				' Link from a tag
				CheckErrors(link.FromPort.Block)
				isRegularFromTargetSelected = True
			Else
				' Link from a regular port
				isHubFromTargetSelected = True
			End If
			If TypeOf link.ToPort.Block Is OutgoingTag Then
				' Link to a tag
				CheckErrors(link.ToPort.Block)
				isHubToTargetSelected = True
			Else
				' Link to a regular port
				isRegularToTargetSelected = True
			End If

			'  If links of oposite type are found; invalid selection
			If (isRegularToTargetSelected AndAlso isHubToTargetSelected) OrElse (isRegularFromTargetSelected AndAlso isHubFromTargetSelected) Then
				Throw New Exception("No operation existes to apply to all the links.")
			End If
		Next
	End Sub

	Private Function GetSupportedActionsOnLinks(ByVal links As Link()) As TagAction

		' Check for compatible actions
		Dim retVal = TagAction.None
		Dim isHubToTargetSelected As Boolean = False
		Dim isHubFromTargetSelected As Boolean = False
		Dim isRegularToTargetSelected As Boolean = False
		Dim isRegularFromTargetSelected As Boolean = False
		' Unlike GetLinkActions, this loop does not stop at mixed selections; it only records
		' which kinds of ends appear.
		For Each link As Link In links
			If TypeOf link.FromPort.Block Is IncomingTag Then
				' Link from a tag
				isRegularFromTargetSelected = True
			Else
				' Link from a regular port
				isHubFromTargetSelected = True
			End If
			' Check ToPort
			If TypeOf link.ToPort.Block Is OutgoingTag Then
				' Link to a tag
				isHubToTargetSelected = True
			Else
				' Link to a regular port
				isRegularToTargetSelected = True
			End If

		Next
		Dim testValue = True

		' Branches are tried in order, so a mixed selection takes the first match. A
		' regular-to-regular link plus a regular-into-hub link sets both a regular destination and
		' a regular source, giving AddHubAndTargets.
		If testValue = (isRegularToTargetSelected AndAlso isHubFromTargetSelected) Then
			retVal = TagAction.AddHubAndTargets
		ElseIf testValue = (isHubToTargetSelected AndAlso isHubFromTargetSelected) Then
			retVal = TagAction.RemoveHubAndTargets
		ElseIf testValue = (isRegularToTargetSelected AndAlso isRegularFromTargetSelected) Then
			retVal = TagAction.RemoveTargets
		End If
		Return retVal
	End Function

	''' <summary>
	''' Checks if the hub can be replaced by a direct link.
	''' </summary>
	''' <param name="value">Shape to be checked.</param>
	''' <exception cref="System.Exception">Throws Exception if the Outgoing or Incoming tag value cannot be transformed into link.</exception>
	Public Sub CheckErrors(ByVal value As Shape)

		Dim isHub As Boolean = True
		' A hub passes only if it has at least one target, has an incoming link feeding it, and
		' has all its targets on its own document.
		If isHub = (TypeOf value Is OutgoingTag) Then
			Dim obj As OutgoingTag = DirectCast(value, OutgoingTag)
			Dim incomings As List(Of IncomingTag) = obj.GetIncomingTags()
			If incomings.Count = 0 Then
				Throw New Exception("Cannot transform a reference Hub to link because it does not connect to a reference target.")
			End If
			If obj.IncomingLinks.Count = 0 Then
				Throw New Exception([String].Format("Cannot transform to direct link because it does not have an incoming link."))
			End If
			For Each incoming As IncomingTag In incomings
				If incoming.Document IsNot obj.Document Then
					Throw New Exception([String].Format("Cannot transform to direct link because some reference targets are on another programming sheet."))
				End If
			Next
		ElseIf isHub = (TypeOf value Is IncomingTag) Then
			' A target passes only if it resolves to a hub on the same document, has an outgoing
			' link, and that hub has an incoming link to take the signal from.
			Dim obj As IncomingTag = DirectCast(value, IncomingTag)
			Dim outgoing As OutgoingTag = obj.GetOutgoingTag()
			If outgoing Is Nothing Then
				Throw New Exception("Cannot transform to direct link because it does not connect to a reference Hub.")
			End If
			If outgoing.Document IsNot obj.Document Then
				Throw New Exception([String].Format("Cannot transform to direct link because the reference hub is on another programming sheet."))
			End If
			If obj.OutgoingLinks.Count = 0 Then
				Throw New Exception([String].Format("Cannot transform to direct link because it does not have an outgoing link."))
			End If
			If outgoing.IncomingLinks.Count = 0 Then
				Throw New Exception([String].Format("Cannot transform to direct link because the linked reference hub does not have an incoming link."))
			End If
		Else
			Throw New Exception("Wrong shape type error '{0}': this type of the shape couldn't be transformed to links.")
		End If
	End Sub

	''' <summary>
	''' Creates the commands to transform links to a HUB with an incoming and outgoing targets.
	''' </summary>
	''' <returns>OFFPAGE DrawingDocument has been returned</returns>
	Private Function CreateCommandsToAddHubAndTargetOnLinks(ByVal action As ObjectActionInfo, ByVal obj As Object, ByVal command As CompositeCommand) As IDrawingDocument

		Dim links As Link() = DirectCast(obj, Link())
		' The document comes from the first link's destination, and every new target shape in the
		' batch is added to it.
		Dim document As IDrawingDocument = GetDocumentFromPort(links(0).ToPort, False)
		Dim tagsDictionary As New Dictionary(Of IOutputPort, OutgoingTag)()
		Dim outgoingTagNames As New List(Of String)()
		Dim outgoing As OutgoingTag = Nothing
		For Each link As Link In links

			' Links sharing a source port reuse one hub, so three links from Mixer.Speed yield one
			' hub and three targets.
			If tagsDictionary.ContainsKey(link.FromPort) Then
				outgoing = tagsDictionary(link.FromPort)
			Else
				' Commands are only queued here, so names chosen earlier in this batch are passed
				' as reserved; this keeps two new hubs from getting the same name.
				outgoing = GetOutgoingTag(link.FromPort, command, outgoingTagNames)
				If Not outgoingTagNames.Contains(outgoing.TagName.Trim().ToLower()) Then
					outgoingTagNames.Add(outgoing.TagName.Trim().ToLower())
				End If
				tagsDictionary(link.FromPort) = outgoing
			End If
			command.Commands.Add(New DeleteLink(link))
			' Each target takes the hub's name, is placed 180 units left of the destination block
			' or exported port, and is then linked into the original destination.
			Dim incoming As IncomingTag = New IncomingTag() With {.TagName = outgoing.TagName, .Location = GetIncomingTagLocation(-180, link.ToPort)}
			command.Commands.Add(New AddShape(document, incoming))
			command.Commands.Add(New CreateLink(New Link(DirectCast(incoming.OutputPorts(0), IOutputPort), link.ToPort)))
		Next

		Return document
	End Function

	''' <summary>
	''' Creates the commands to replace HUBS by links.
	''' </summary>
	''' <returns>OFFPAGE DrawingDocument has been returned</returns>
	Private Function CreateCommandsToRemoveHubsOnLinks(ByVal action As ObjectActionInfo, ByVal obj As Object, ByVal command As CompositeCommand) As IDrawingDocument

		Dim links As Link() = DirectCast(obj, Link())
		Dim document As IDrawingDocument = GetDocumentFromPort(links(0).ToPort, False)
		For Each link As Link In links

			' For each selected link into a hub, the link and the hub are removed. Each target's
			' outgoing link is then replaced by a direct link from the hub's source port to that
			' link's destination, and the target is removed.
			command.Commands.Add(New DeleteLink(link))
			command.Commands.Add(New RemoveShape(document, link.ToPort.Block))
			For Each incoming As IncomingTag In DirectCast(link.ToPort.Block, OutgoingTag).GetIncomingTags()
				' Create new links
				For Each outgoingLink As Link In incoming.OutgoingLinks
					command.Commands.Add(New DeleteLink(outgoingLink))
					command.Commands.Add(New CreateLink(New Link(link.FromPort, outgoingLink.ToPort)))
				Next
				command.Commands.Add(New RemoveShape(document, incoming))
			Next
		Next

		Return document
	End Function

	''' <summary>
	''' Creates the commands to convert the incomming links to linked to regular targets
	''' </summary>
	''' <returns>OFFPAGE DrawingDocument has been returned</returns>
	Private Function CreateCommandsToRemoveTargetOnLinks(ByVal action As ObjectActionInfo, ByVal obj As Object, ByVal existingCommand As CompositeCommand) As IDrawingDocument
		Dim command As CompositeCommand = If(existingCommand IsNot Nothing, existingCommand, New CompositeCommand())
		Dim links As Link() = DirectCast(obj, Link())
		Dim document As IDrawingDocument = GetDocumentFromPort(links(0).ToPort, False)
		Dim hubPortsCount As New Dictionary(Of OutgoingTag, Integer)()
		Dim TargetPortCount As New Dictionary(Of IncomingTag, Integer)()
		For Each link As Link In links
			Dim incoming As IncomingTag = DirectCast(link.FromPort.Block, IncomingTag)
			Dim outgoing As OutgoingTag = incoming.GetOutgoingTag()
			' The signal source is the FromPort of the hub's first incoming link; CheckErrors
			' requires that link to exist.
			Dim portSource As IPort = outgoing.IncomingLinks(0).FromPort
			Dim portTarget As IPort = link.ToPort

			' The counters start, the first time each tag is seen, from the hub's target count and
			' the target's outgoing-link count. They then drop as links are deleted.
			If Not hubPortsCount.ContainsKey(outgoing) Then
				hubPortsCount(outgoing) = outgoing.GetIncomingTags().Count
			End If
			If Not TargetPortCount.ContainsKey(incoming) Then
				TargetPortCount(incoming) = incoming.OutgoingLinks.Count
			End If

			command.Commands.Add(New DeleteLink(link))
			' Worked case: hub H has target T1 with two links and T2 with one. Selecting all three
			' drives T1 to zero (T1 removed, H to 1), then T2 to zero (T2 removed, H to 0, so H
			' and its feeding link are removed). Selecting only T2's link removes T2 and leaves H
			' with T1.
			TargetPortCount(incoming) -= 1
			If TargetPortCount(incoming) = 0 Then
				' Delete tagTarget
				command.Commands.Add(New RemoveShape(document, incoming))
				hubPortsCount(outgoing) -= 1
				If hubPortsCount(outgoing) = 0 Then
					' Delete tagHive
					command.Commands.Add(New DeleteLink(outgoing.IncomingLinks(0)))
					command.Commands.Add(New RemoveShape(document, outgoing))
				End If
			End If
			' Create new links
			command.Commands.Add(New CreateLink(New Link(DirectCast(portSource, IOutputPort), DirectCast(portTarget, IInputPort))))
		Next
		Return document
	End Function

	''' <summary>
	''' Transform objects to links.
	''' </summary>
	Public Sub OnTransformObjectstoLinks(ByVal action As ObjectActionInfo, ByVal obj As Object)

		Dim hubRemovedlinks As New List(Of Link)()
		Dim targetRemovedlinks As New List(Of Link)()
		Dim outgoingTags As New List(Of OutgoingTag)()
		Dim objects As Object() = DirectCast(obj, Object())
		' Selected targets contribute their outgoing links and selected hubs their incoming links;
		' other objects are ignored.
		For Each value As Object In objects

			Dim isIncomo As Boolean = True

			If isIncomo = (TypeOf value Is IncomingTag) Then
				targetRemovedlinks.AddRange(DirectCast(value, IncomingTag).OutgoingLinks.ToArray())

			ElseIf isIncomo = (TypeOf value Is OutgoingTag) Then
				hubRemovedlinks.AddRange(DirectCast(value, OutgoingTag).IncomingLinks.ToArray())
				outgoingTags.Add(DirectCast(value, OutgoingTag))

			End If
		Next

		' A target's links are dropped when its hub is also selected, because removing that hub
		' already rewires all of its targets. Targets without a hub are kept. Iterating over a
		' copy lets the list be changed inside the loop.
		For Each link As Link In targetRemovedlinks.ToArray().Where(Function(lk) DirectCast(lk.FromPort.Block, IncomingTag).GetOutgoingTag() IsNot Nothing)
			If outgoingTags.Contains(DirectCast(link.FromPort.Block, IncomingTag).GetOutgoingTag()) Then
				targetRemovedlinks.Remove(link)
			End If
		Next

		Dim command As New CompositeCommand()
		Dim document As IDrawingDocument = Nothing
		' Both passes add to the same command. When both run, the document returned by the hub
		' pass is the one that receives it.
		If targetRemovedlinks.Count > 0 Then
			document = CreateCommandsToRemoveTargetOnLinks(action, targetRemovedlinks.ToArray(), command)
		End If
		If hubRemovedlinks.Count > 0 Then
			document = CreateCommandsToRemoveHubsOnLinks(action, hubRemovedlinks.ToArray(), command)
		End If
		document.AddCommand(command)
		command.Execute()
	End Sub


	''' <summary>
	''' Transform links to the supported type of tags.
	''' </summary>
	Public Sub OnTransformLinks(ByVal action As ObjectActionInfo, ByVal obj As Object)

		' The action is recomputed from the links. A selection with no supported action returns
		' without building or running any command.
		Dim supportedAction As TagAction = GetSupportedActionsOnLinks(DirectCast(obj, Link()))
		Dim command As New CompositeCommand()
		Dim document As IDrawingDocument = Nothing

		If supportedAction = TagAction.AddHubAndTargets Then
			document = CreateCommandsToAddHubAndTargetOnLinks(action, obj, command)
		ElseIf supportedAction = TagAction.RemoveHubAndTargets Then
			document = CreateCommandsToRemoveHubsOnLinks(action, obj, command)
		ElseIf supportedAction = TagAction.RemoveTargets Then
			document = CreateCommandsToRemoveTargetOnLinks(action, obj, command)
		Else
			Return
		End If
		' The whole batch goes to the document as a single CompositeCommand and is then executed.
		document.AddCommand(command)
		command.Execute()
	End Sub

	Private Function GetOutgoingTag(ByVal port As IOutputPort, ByVal command As CompositeCommand, ByVal names As List(Of String)) As OutgoingTag
		Dim outgoing As OutgoingTag = Nothing

		' An existing hub on the port is reused; a new one is created only when none is linked
		' yet.
		If Not TryGetOutGoingTag(port, outgoing) Then
			outgoing = CreateOutgoingTag(port, command, names)
		End If

		Return outgoing
	End Function

	Private Function TryGetOutGoingTag(ByVal port As IOutputPort, ByRef outgoing As OutgoingTag) As Boolean
		outgoing = Nothing

		' Get the outgoing Tag connected to a given port, only one outgoing per port can exist
		For Each link As Link In port.GetOutgoingLinks()
			' If several links from the port end in hubs, the last one found is returned.
			If TypeOf link.ToPort.Block Is OutgoingTag Then
				outgoing = DirectCast(link.ToPort.Block, OutgoingTag)
			End If
		Next

		Return outgoing IsNot Nothing
	End Function

	Private Function CreateOutgoingTag(ByVal port As IOutputPort, ByVal command As CompositeCommand, ByVal names As List(Of String)) As OutgoingTag

		' Create an outgoing Tag connected to a given port,
		Dim document As IDrawingDocument = GetDocumentFromPort(port, True)
		' The hub sits 90 units right of the source block or exported port. The document is
		' resolved with isInput True, so an exported input port's own block serves as the
		' document.
		Dim outgoing As OutgoingTag = New OutgoingTag() With {.Location = GetOutgoingTagLocation(90, port)}
		Dim oldName As String = ""
		' The name is unique against registered hubs and against names reserved in the batch; for
		' example, a taken base "Mixer" becomes "Mixer 1".
		outgoing.TagName = GetUniqueOutgoingTagName(GetBaseTagName(port), names)
		command.Commands.Add(New AddShape(document, outgoing))
		command.Commands.Add(New CreateLink(New Link(port, DirectCast(outgoing.InputPorts(0), IInputPort))))
		command.Commands.Add(New ChangeShapeProperty(New PropertyChangedEventArgs(outgoing, "TagName", oldName, outgoing.TagName)))
		Return outgoing
	End Function

	''' <summary>
	''' Gets a unique name for a tag based on a given itinitial name.
	''' </summary>
	Private Function GetUniqueOutgoingTagName(ByVal initialname As String, ByVal reservedNames As List(Of String)) As String
		Dim baseName As String = ""
		Dim index As Integer = 0
		' A name ending in digits is split and its number incremented, so a taken "Pump3" tries
		' "pump4", then "pump5". Otherwise the bare name is tried first, then a space and a
		' counter, so a taken "Pump" tries "pump 1", then "pump 2".
		Dim substitute As Boolean = TryGetBaseNameWithIndex(initialname, baseName, index) <> 0

		Dim names As List(Of String) = If(reservedNames IsNot Nothing, reservedNames, New List(Of String)())
		' Candidates are lowercased to match registry keys, while the returned name keeps the
		' original casing. TrimEnd before appending the space keeps exactly one separator however
		' often the loop runs.
		While IsNameInUse(String.Format("{0}{1}", baseName.ToLower(), If(index = 0 AndAlso Not substitute, "", CType(index, Object))), names)
			index += 1
			If Not substitute Then
				baseName = baseName.TrimEnd() & " "
			End If
		End While
		Return String.Format("{0}{1}", baseName, If(index = 0 AndAlso Not substitute, "", CType(index, Object)))
	End Function

	Private Function IsNameInUse(name As String, names As List(Of String)) As Boolean
		' Registry keys are lowercased, so callers pass lowercased names; the reserved list is
		' filled with lowercased names by its builder.
		Return m_OutgoingTags.ContainsKey(name) OrElse names.Contains(name)
	End Function

	''' <summary>
	''' Gets the document that contains the given port.
	''' </summary>
	Private Function GetDocumentFromPort(ByVal port As IPort, ByVal isInput As Boolean) As IDrawingDocument
		' An exported port belongs to a block that is itself a document, so that block is
		' returned. isInput chooses which exported kind counts, and every other port yields its
		' block's document.
		Return If((isInput AndAlso TypeOf port Is ExportedInputPort) OrElse (Not isInput AndAlso TypeOf port Is ExportedOutputPort), DirectCast(port.Block, IDrawingDocument), port.Block.Document)
	End Function
	''' <summary>
	''' Gets the location of the tag from a given port and offset.
	''' </summary>
	Private Function GetOutgoingTagLocation(ByVal offset As Integer, ByVal port As IPort) As Point
		' For a regular port, x is the block's right edge plus offset (Right 200 with offset 90
		' gives 290) and y is the port's row. An exported input port uses its own bounds instead.
		Return If(TypeOf port Is ExportedInputPort, New Point(DirectCast(port, ExportedPort).Bounds.Right + offset, DirectCast(port, ExportedPort).Bounds.Top), New Point(port.Block.Bounds.Right + offset, GetPortTopPosition(port, True)))
	End Function
	''' <summary>
	''' Gets the location of the tag from a given port and offset.
	''' </summary>
	Private Function GetIncomingTagLocation(ByVal offset As Integer, ByVal port As IPort) As Point
		' Mirrors the outgoing case from the left edge: with offset -180 and block Left 400, the
		' target sits at x 220.
		Return If(TypeOf port Is ExportedOutputPort, New Point(DirectCast(port, ExportedPort).Bounds.Left + offset, DirectCast(port, ExportedPort).Bounds.Top), New Point(port.Block.Left + offset, GetPortTopPosition(port, False)))
	End Function

	''' <summary>
	''' Gets the vertical location of the given port.
	''' </summary>
	Private Function GetPortTopPosition(ByVal port As IPort, ByVal isOutput As Boolean) As Integer
		' Rows are 12 units apart below the header, and only visible ports count toward the index.
		' For example, Top 100, the third visible port (index 2) and a header of 24 give 148.
		Return port.Block.Top + (If(isOutput, port.Block.OutputPorts.GetVisiblePorts().IndexOf(port), port.Block.InputPorts.GetVisiblePorts().IndexOf(port))) * 12 + GetHeaderHeight(port.Block)
	End Function

	''' <summary>
	''' Gets the heihgt of the block title.
	''' </summary>
	Private Function GetHeaderHeight(ByVal value As Block) As Integer

		Dim retVal As Integer = 0
		Dim falg As Boolean = True
		' Each falg <> test means that type check is False. Tags and single-input or single-output
		' blocks get 0, and any other block gets a 24-unit header.
		If falg <> (TypeOf value Is IncomingTag) AndAlso falg <> (TypeOf value Is OutgoingTag) AndAlso falg <> (TypeOf value Is ISingleOutput) AndAlso falg <> (TypeOf value Is ISingleInput) AndAlso falg = (TypeOf value Is Block) Then
			retVal += 24
		End If
		Return retVal
	End Function

End Class
