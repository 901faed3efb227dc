' A property-grid drop-down editor that picks a resource property path from a tree built from the
' device's memory map. EditValue builds the tree for the command being edited and shows it through
' the editor service. The drop-down closes as soon as a leaf property is selected, and the dotted
' full path of that leaf is then written back to the command. For write commands it also sets the
' input type and bit mask from the chosen property. The edited instance must implement
' ISpecifyResourcePropertyPath and also be a DynamicConfigCommand whose holder has an owner,
' because BuildTreeView casts to that type.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports System.Windows.Forms.Design

Namespace Configuration.Common.Dynamic
	Public Class ResourcePropertyNameEditor
		Inherits UITypeEditor

		Public Sub New()

		End Sub

		Public Overrides ReadOnly Property IsDropDownResizable() As Boolean
			Get
				Return True
			End Get
		End Property

		Public Overloads Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
			Return UITypeEditorEditStyle.DropDown
		End Function

		Public Overloads Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
			Dim propertyPathProvider As ISpecifyResourcePropertyPath = CType(context.Instance, ISpecifyResourcePropertyPath)
			Dim tv As TreeView = Me.BuildTreeView(propertyPathProvider)
			Dim dropDownHolder As IWindowsFormsEditorService = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)

			' The tree's Tag carries the editor service, so the AfterSelect handler can close the
			' drop-down without any editor field.
			tv.Tag = dropDownHolder
			AddHandler tv.AfterSelect, AddressOf Me.OnTreeViewAfterSelect

			' DropDownControl blocks until the drop-down closes, whether by a selection or by the
			' user dismissing it.
			dropDownHolder.DropDownControl(tv)

			RemoveHandler tv.AfterSelect, AddressOf Me.OnTreeViewAfterSelect
			' Only leaf nodes tagged with a property are accepted. Memory map entry nodes carry a
			' MemoryMapEntry tag, so choosing one or cancelling leaves the value unchanged.
			If tv.SelectedNode IsNot Nothing AndAlso tv.SelectedNode.Nodes.Count = 0 AndAlso TypeOf tv.SelectedNode.Tag Is [Shared].Properties.ObjectProperty Then
				Dim prop As ResourceProperty = CType(tv.SelectedNode.Tag, ResourceProperty)
				' FullPath joins node texts with the "." separator and starts with the memory map
				' entry name, for example Entry.Group.Property.
				propertyPathProvider.PropertyPathProperty.Value = tv.SelectedNode.FullPath

				If TypeOf propertyPathProvider Is WriteResourcePropertyCommand Then
					Me.AssignCommandValuesForProperty(prop, CType(propertyPathProvider, WriteResourcePropertyCommand))
				End If
			End If

			tv.Dispose()
			Return propertyPathProvider.PropertyPathProperty.Value
		End Function

		Private Sub OnTreeViewAfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs)
			' Uses the same leaf test as EditValue, so the drop-down closes exactly when a
			' selection will be accepted.
			If e.Node.Nodes.Count = 0 AndAlso TypeOf e.Node.Tag Is [Shared].Properties.ObjectProperty Then
				CType(CType(sender, TreeView).Tag, IWindowsFormsEditorService).CloseDropDown()
			End If
		End Sub

		''' <summary>
		''' A depth-first search in pre-order that compares full paths case-insensitively and
		''' returns the first match.
		''' </summary>
		Private Function GetNodeFromPath(ByVal path As String, ByVal fromNodeCollection As TreeNodeCollection) As TreeNode
			For Each node As TreeNode In fromNodeCollection
				If String.Equals(node.FullPath, path, StringComparison.InvariantCultureIgnoreCase) Then
					Return node
				Else
					Dim childNode As TreeNode = Me.GetNodeFromPath(path, node.Nodes)
					If childNode IsNot Nothing Then
						Return childNode
					End If
				End If
			Next

			Return Nothing
		End Function

		''' <summary>
		''' The bit-field checks come first, so a member of a bit field gets its own bit mask
		''' instead of the full-byte Boolean or scalar case. Scalar types not listed leave InputType
		''' as it was, and a property matching no branch leaves the command unchanged. Enumerations
		''' are written as unsigned 16-bit values.
		''' </summary>
		Private Sub AssignCommandValuesForProperty(ByVal prop As ResourceProperty, ByVal command As WriteResourcePropertyCommand)
			If TypeOf prop Is BooleanProperty AndAlso TypeOf DirectCast(prop, [Shared].Properties.ObjectMember).Owner Is BitFieldProperty Then
				command.InputType.Value = DynamicDataInputType.Bits
				' CByte throws OverflowException if the mask returned exceeds 255.
				command.BitMask.Value = CByte(CType(DirectCast(prop, [Shared].Properties.ObjectMember).Owner, BitFieldProperty).GetBitMask(CType(prop, BooleanProperty)))
			ElseIf TypeOf DirectCast(prop, [Shared].Properties.ObjectMember).Owner Is ExtendedBitFieldProperty Then
				command.InputType.Value = DynamicDataInputType.Bits
				command.BitMask.Value = CByte(CType(DirectCast(prop, [Shared].Properties.ObjectMember).Owner, ExtendedBitFieldProperty).GetBitMask(CType(prop, ScalarProperty)))
			ElseIf TypeOf prop Is ScalarProperty Then
				command.BitMask.Value = &HFF
				Select Case CType(prop, ScalarProperty).Type
					Case ScalarPropertyType.UnsignedInteger8Bits
						command.InputType.Value = DynamicDataInputType.UnsignedInteger8Bits
					Case ScalarPropertyType.SignedInteger8Bits
						command.InputType.Value = DynamicDataInputType.SignedInteger8Bits
					Case ScalarPropertyType.UnsignedInteger16Bits
						command.InputType.Value = DynamicDataInputType.UnsignedInteger16Bits
					Case ScalarPropertyType.SignedInteger16Bits
						command.InputType.Value = DynamicDataInputType.SignedInteger16Bits
					Case ScalarPropertyType.UnsignedInteger32Bits
						command.InputType.Value = DynamicDataInputType.UnsignedInteger32Bits
					Case ScalarPropertyType.SignedInteger32Bits
						command.InputType.Value = DynamicDataInputType.SignedInteger32Bits
					Case ScalarPropertyType.Real32Bits
						command.InputType.Value = DynamicDataInputType.Real32Bits
				End Select
			ElseIf TypeOf prop Is BooleanProperty Then
				command.BitMask.Value = &HFF
				command.InputType.Value = DynamicDataInputType.Boolean
			ElseIf prop.GetType().IsGenericType AndAlso prop.GetType().GetGenericTypeDefinition() Is GetType(EnumerationProperty(Of )) Then
				command.BitMask.Value = &HFF
				command.InputType.Value = DynamicDataInputType.UnsignedInteger16Bits
			End If
		End Sub

		Private Function BuildTreeView(ByVal command As ISpecifyResourcePropertyPath) As TreeView
			Dim tree As New TreeView
			' Follows the command to its holder, the holder's owner and the owner's resource,
			' whose platform supplies the memory map.
			Dim resource As AdvancedConfigurableResource = DirectCast(command, DynamicConfigCommand).Holder.Owner.Resource
			Dim memMapCpt As Platforms.Common.DeviceTemplates.MemoryMapComponent = CType(CType(resource.DevicePlatform, Platforms.Common.DeviceTemplates.ISupportsDeviceTemplate).DeviceTemplate.GetComponent(GetType(Platforms.Common.DeviceTemplates.MemoryMapComponent)), Platforms.Common.DeviceTemplates.MemoryMapComponent)

			tree.PathSeparator = "."
			For Each entry As Platforms.Common.DeviceTemplates.MemoryMapEntry In memMapCpt.Entries.Values
				' Only entries marked for synchronization are listed. Each one creates a fresh
				' resource for the platform so its properties can be listed.
				If entry.IncludeInSynchronization Then
					Dim node As TreeNode = tree.Nodes.Add(entry.Name)
					node.Tag = entry

					Dim instance As AdvancedConfigurableResource = entry.CreateResource(resource.DevicePlatform)
					Me.AddProperties(node, instance, command)
				End If
			Next

			' One row per top-level entry plus 12 pixels; for example, 5 entries with 16-pixel
			' rows give a height of 92. Expanded nodes rely on the resizable drop-down.
			tree.Height = tree.ItemHeight * tree.Nodes.Count + 12

			' Preselects the command's current path so the drop-down opens at the existing value.
			Dim selectedNode As TreeNode = Me.GetNodeFromPath(CStr(command.PropertyPathProperty.Value), tree.Nodes)
			If selectedNode IsNot Nothing Then
				tree.SelectedNode = selectedNode
				selectedNode.EnsureVisible()
			End If
			Return tree
		End Function

		''' <summary>
		''' A leaf is kept if it is a ResourceProperty included in the binary stream and the command
		''' supports it. A property with children is kept only if at least one of its descendants
		''' survives.
		''' </summary>
		Private Sub AddProperties(ByVal parentNode As TreeNode, ByVal container As [Shared].Properties.IObjectPropertyContainer, ByVal command As ISpecifyResourcePropertyPath)
			For Each property_ As [Shared].Properties.ObjectProperty In container.Properties
				Dim supported As Boolean = False

				If TypeOf property_ Is ResourceProperty AndAlso DirectCast(property_, ResourceProperty).IncludeInBinaryStream Then
					supported = True
				ElseIf property_.HasChildren Then
					supported = True
				End If

				' The command's IsPropertySupported is consulted only for leaves; groups are
				' judged by their children.
				If Not property_.HasChildren AndAlso Not command.IsPropertySupported(property_) Then
					supported = False
				End If

				If supported Then
					Dim pNode As TreeNode = parentNode.Nodes.Add(container.GetPropertyName(property_))
					pNode.Tag = property_

					Me.AddProperties(pNode, property_, command)
					' Removes groups whose recursion added no nodes, so no empty branch appears.
					If property_.HasChildren AndAlso pNode.Nodes.Count = 0 Then
						pNode.Remove()
					End If
				End If
			Next

		End Sub
	End Class
End Namespace
