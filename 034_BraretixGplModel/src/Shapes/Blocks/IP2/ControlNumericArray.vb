Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports System.Runtime.Serialization
Imports Braretix.Shared.Collections

Namespace Shapes.Blocks.IP2

	''' <summary>
	''' Represents an IP2 control numeric array block.
	''' </summary>
	''' <remarks>
	''' 	Created	18/08/2015
	''' </remarks>
	''' 
	<Serializable()>
	<SinglePlatformRequirement("IP2")>
	<ContextualHelp(2253)>
	Public Class IP2ControlNumericArray
		Inherits CollapsibleBlock
		Implements ISelfResourceManageable
		Implements ILimitedResource
		Implements IResourceDrivenContent

		''' <summary>
		''' Defines the prefix used for the name of the input ports (the ports are suffixed by their index in the array).
		''' </summary>
		''' <remarks>
		''' 	Created	08/01/2014
		''' </remarks>
		Public Const InputPortNamePrefix As String = "Input"

		''' <summary>
		''' Defines the prefix used for the name of the output ports (the ports are suffixed by their index in the array).
		''' </summary>
		''' <remarks>
		''' 	Created	08/01/2014
		''' </remarks>
		Public Const OutputPortNamePrefix As String = "Output"

		''' <summary>
		''' Defines the prefix used for the name of the tag ports (the ports are suffixed by their index in the array).
		''' </summary>
		''' <remarks>
		''' 	08/01/2014 - Created
		''' </remarks>
		Public Const TagPortNamePrefix As String = "Tag"

		''' <summary>
		''' Not serialized; VB runs the initializer in every constructor, including the
		''' serialization one, so a loaded block starts with management enabled.
		''' </summary>
		<NonSerialized()>
		Private m_ResourceManagementEnabled As Boolean = True

		''' <summary>
		''' Not serialized: set by DeattachFromResource and consumed once by CreatePorts, so a block
		''' saved between the two loses it.
		''' </summary>
		<NonSerialized()>
		Private m_BackupState As BlockState = Nothing

		''' <summary>
		''' Gets the programmatic name of the block.
		''' </summary>
		''' <remarks>
		''' 	Created	07/01/2014
		''' </remarks>
		Public Overrides ReadOnly Property ProgrammaticName() As String
			Get
				' Before the block is in a document, or while no resource is bound, the generic
				' display name of the resource type is shown.
				If Not Me.Document Is Nothing AndAlso Not IndexProperty.Resource Is Nothing Then
					Dim arrayResource As IP2ControlNumericArrayResource = DirectCast(IndexProperty.Resource, IP2ControlNumericArrayResource)
					Return arrayResource.GetDefaultNameToDisplay()
				Else
					Return Configuration.ResourceManager.GetResourceDisplayName(GetType(IP2ControlNumericArrayResource))
				End If
			End Get
		End Property

		''' <summary>
		''' Gets the use of dynamic port creation.
		''' </summary>
		''' <remarks>
		'''     Created	02/04/2014
		''' </remarks>
		Public ReadOnly Property UseDynamicPortCreation() As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
			Get
				' Always True: ports are built from the resource instead of being fixed.
				Return True
			End Get
		End Property

		''' <summary>
		''' Gets this instance's category.
		''' </summary>
		''' <remarks>
		''' 	8/18/2015
		''' </remarks>
		Public Overrides ReadOnly Property Category() As BlockCategory
			Get
				Return BlockCategory.Marathon
			End Get
		End Property

		''' <summary>
		''' Gets the LimitedResourceProperty property named "Index".
		''' </summary>
		''' <value>The LimitedResourceProperty containing the Index.</value>
		''' <remarks>
		''' 	Created	18/08/2015
		'''     1/18/2018 - Convert to Flexible resource
		''' </remarks>
		Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
			Get
				' DirectCast throws unless "Index" holds a LimitedResourceProperty, which
				' CreateProperties adds.
				Return DirectCast(Properties("Index"), LimitedResourceProperty)
			End Get
		End Property

		''' <summary>
		''' Gets or sets Index.
		''' </summary>
		''' <value>An Integer.</value>
		''' <remarks>
		''' 	Created	02/04/2014
		''' </remarks>
		Public Property Index() As Integer Implements ILimitedResource.Index
			Get
				Return CInt(IndexProperty.Value)
			End Get
			Set(ByVal value As Integer)
				IndexProperty.Value = value
			End Set
		End Property

		''' <summary>
		''' Gets the Type of the Resource.
		''' </summary>
		''' <remarks>
		''' 	Created	18/08/2015
		''' </remarks>
		Public ReadOnly Property ResourceType() As Type Implements ILimitedResource.ResourceType
			Get
				Return GetType(IP2ControlNumericArrayResource)
			End Get
		End Property

		<Browsable(False)>
		Private Property ISelfResourceManageable_ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
			Get
				Return m_ResourceManagementEnabled
			End Get
			Set(value As Boolean)
				m_ResourceManagementEnabled = value
			End Set
		End Property

		''' <summary>
		''' Gets the Number output port.
		''' </summary>
		''' <value>The OutputPort.</value>
		''' <remarks>
		''' 	Created	02/04/2014
		''' </remarks>
		<Browsable(False)>
		Public ReadOnly Property NumberOutput As OutputPort
			Get
				Return CType(OutputPorts("Number"), OutputPort)
			End Get
		End Property

		''' <summary>
		''' Initializes a new instance of the Braretix.Gpl.Model.Shapes.Blocks.IP2.IP2ControlNumericArray class.
		''' </summary>
		''' <remarks>
		''' 	Created	02/04/2014
		''' </remarks>
		Public Sub New()
			' No ports are created here; they appear only once UpdateContent receives a resource.
			MyBase.New()
			Width = 132
		End Sub

		''' <summary>
		''' Initializes a new instance of the Braretix.Gpl.Model.Shapes.Blocks.IP2.IP2ControlNumericArray class.
		''' </summary>
		''' <remarks>
		''' 	Created	02/04/2014
		''' </remarks>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub

		''' <summary>
		''' Creates the properties.
		''' </summary>
		''' <remarks>
		''' 	Created	02/04/2014
		'''     12/13/2017 - Project reconfiguration
		'''     1/18/2018 - Convert to Flexible resource
		''' </remarks>
		Protected Overrides Sub CreateProperties()
			MyBase.CreateProperties()

			Properties.Add(New LimitedResourceProperty("Index", ResourceType))
		End Sub

		''' <summary>
		''' Clones this instance.
		''' </summary>
		''' <returns>The cloned control table.</returns>
		''' <remarks>
		''' 	Created	02/04/2014
		'''     12/13/2017 - Project reconfiguration
		''' </remarks>
		Public Overrides Function Clone() As Shape
			' A fresh instance plus copied shape properties; the non-serialized fields start from
			' their initial values.
			Dim clonedShape As New IP2ControlNumericArray()
			CopyShapeProperties(clonedShape)

			Return clonedShape
		End Function

		''' <summary>
		''' Gets the internal image.
		''' </summary>
		''' <returns>The image representing the block.</returns>
		''' <remarks>
		'''     Created    	02/04/2014
		'''      </remarks>
		Protected Overrides Function InternalGetImage() As Image
			Return GetBlockImage("Array")
		End Function

		''' <summary>
		''' Detaches the shape from the resource.
		''' </summary>
		''' <param name="resource">The referenced resource.</param>
		''' <remarks>
		''' 	11/01/2017 - Created
		'''     1/18/2018 - Convert to Flexible resource
		'''     1/22/2018 - Release the associated resource
		''' </remarks>
		Public Sub DeattachFromResource(resource As Configuration.ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource


			' State is snapshotted before the ports are cleared so CreatePorts can reconnect them
			' when the resource content is updated.
			Me.m_BackupState = New BlockState(Me)

			InputPorts.Clear()
			OutputPorts.Clear()
			IndexProperty.ReleaseResource()
		End Sub

		''' <summary>
		'''  Updates the content.
		''' </summary>
		''' <param name="resource">The resource.</param>
		''' <remarks>
		''' 	Created	02/04/2018 - Controls
		''' </remarks>
		Public Sub UpdateContent(resource As Configuration.ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
			' DirectCast throws if resource is of another type; Nothing clears all ports without
			' adding any.
			CreatePorts(DirectCast(resource, IP2ControlNumericArrayResource))
		End Sub

		''' <summary>
		''' Dynamically creates ports and input ports.
		''' </summary>
		''' <param name="resource">The ControlNumericArray resource used to create input and output ports..</param>
		''' <remarks>
		'''     Created	08/01/2014
		'''     1/18/2018 - Convert to Flexible resource
		'''     1/22/2018 - Restore connections to the ports.
		''' </remarks>
		Private Sub CreatePorts(ByVal resource As IP2ControlNumericArrayResource)
			Dim state As BlockState

			' The backup from DeattachFromResource is used only while both port lists are still
			' empty. Otherwise the current ports are snapshotted so their connections survive the
			' rebuild.
			If Me.m_BackupState IsNot Nothing AndAlso Me.InputPorts.Count = 0 AndAlso Me.OutputPorts.Count = 0 Then
				state = Me.m_BackupState
			Else
				state = New BlockState(Me)
			End If

			' Cleared so a backup is applied at most once.
			m_BackupState = Nothing

			InputPorts.Clear()
			OutputPorts.Clear()

			If resource IsNot Nothing Then
				' Per element, numbered from 1: a visible Input and Output plus a hidden Tag in
				' each direction. Size 3 gives six input ports and seven output ports, counting
				' Number. A size below 1 leaves only Number.
				For i As Integer = 1 To resource.Size.Value

					Dim inputPortName As String = String.Format("{0}{1}", InputPortNamePrefix, i)
					Dim outputPortName As String = String.Format("{0}{1}", OutputPortNamePrefix, i)
					Dim tagPortName As String = String.Format("{0}{1}", TagPortNamePrefix, i)

					InputPorts.Add(New InputPort(Me, inputPortName, PortType.Numeric))
					InputPorts(inputPortName).Visible = True

					' Input and output Tag ports share a name; they live in separate collections.
					InputPorts.Add(New InputPort(Me, tagPortName, PortType.Numeric))
					InputPorts(tagPortName).Visible = False

					OutputPorts.Add(New OutputPort(Me, outputPortName, PortType.Numeric))
					OutputPorts(outputPortName).Visible = True

					OutputPorts.Add(New OutputPort(Me, tagPortName, PortType.Numeric))
					OutputPorts(tagPortName).Visible = False
				Next

				OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))
				NumberOutput.Visible = False

			End If

			' Restore runs after the new ports exist, so the saved state can be applied to them.
			state.Restore(Me)

		End Sub


	End Class

	''' <summary>
	''' Represents an IP2 block that takes an array as input and sorts it according to a specified indirect order table.
	''' </summary>
	''' <remarks>
	''' 	02/03/2018 - Created
	''' </remarks>
	''' 
	<Serializable()>
	<SinglePlatformRequirement("IP2")>
	<SinglePlatformRequirement("Template:ControlNumericArray")>
	<ContextualHelp(2254)>
	Public Class IP2SortControlNumericArray
		Inherits CollapsibleBlock
		Implements ISelfResourceManageable
		Implements ILimitedResource
		Implements IResourceDrivenContent

		''' <summary>
		''' Defines the name of the Index property.
		''' </summary>
		''' <remarks>
		'''    02/04/2018 - Created
		''' </remarks>
		Public Const IndexPropertyName As String = "Index"

		''' <summary>
		''' Defines the name of the ArrayIndex property.
		''' </summary>
		''' <remarks>
		'''    02/04/2018 - Created
		''' </remarks>
		Public Const ArrayIndexPropertyName As String = "ArrayIndex"

		''' <summary>
		''' Defines the prefix used for the name of the output ports (the ports are suffixed by their index in the array).
		''' </summary>
		''' <remarks>
		'''    02/04/2018 - Created
		''' </remarks>
		Public Const OutputPortNamePrefix As String = "Output"

		''' <summary>
		''' Defines the prefix used for the name of the tag ports (the ports are suffixed by their index in the array).
		''' </summary>
		''' <remarks>
		'''  02/04/2018 - Created.  
		''' </remarks>
		Public Const TagPortNamePrefix As String = "Tag"

		''' <summary>
		''' Not serialized; VB runs the initializer in every constructor, including the
		''' serialization one, so a loaded block starts with management enabled.
		''' </summary>
		<NonSerialized()>
		Private m_ResourceManagementEnabled As Boolean = True

		''' <summary>
		''' Not serialized: set by DeattachFromResource and consumed once by CreateOutputPorts, so a
		''' block saved between the two loses it.
		''' </summary>
		<NonSerialized()>
		Private m_BackupState As BlockState = Nothing

		''' <summary>
		''' Gets the programmatic name of the block.
		''' </summary>
		''' <remarks>
		'''     02/04/2018 - Controls
		''' </remarks>
		Public Overrides ReadOnly Property ProgrammaticName() As String
			Get
				If Not Document Is Nothing AndAlso Not IndexProperty.Resource Is Nothing Then
					Dim sortResource As IP2SortControlNumericArrayResource = DirectCast(IndexProperty.Resource, IP2SortControlNumericArrayResource)
					Return sortResource.GetDefaultNameToDisplay()
				Else
					Return Configuration.ResourceManager.GetResourceDisplayName(GetType(IP2SortControlNumericArrayResource))
				End If
			End Get
		End Property

		''' <summary>
		''' Gets the use of dynamic port creation.
		''' </summary>
		''' <remarks>
		''' 02/04/2014
		''' </remarks>
		Public ReadOnly Property UseDynamicPortCreation() As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
			Get
				Return True
			End Get
		End Property

		''' <summary>
		''' Gets this instance's category.
		''' </summary>
		''' <remarks>
		''' 	02/04/2014
		''' </remarks>
		Public Overrides ReadOnly Property Category() As BlockCategory
			Get
				Return BlockCategory.Maintain
			End Get
		End Property


		''' <summary>
		''' Gets the LimitedResourceProperty property named "Index".
		''' </summary>
		''' <value>The LimitedResourceProperty containing the Index.</value>
		''' <remarks>
		''' 	02/04/2014
		''' </remarks>
		Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
			Get
				Return DirectCast(Properties(IndexPropertyName), LimitedResourceProperty)
			End Get
		End Property

		''' <summary>
		''' Gets or sets Index.
		''' </summary>
		''' <value>An Integer.</value>
		''' <remarks>
		''' 	02/04/2014
		''' </remarks>
		Public Property Index() As Integer Implements ILimitedResource.Index
			Get
				Return CInt(IndexProperty.Value)
			End Get
			Set(ByVal value As Integer)
				IndexProperty.Value = value
			End Set
		End Property

		''' <summary>
		''' Gets the Type of the Resource.
		''' </summary>
		''' <remarks>
		''' 	02/04/2014
		''' </remarks>
		Public ReadOnly Property ResourceType() As Type Implements ILimitedResource.ResourceType
			Get
				Return GetType(IP2SortControlNumericArrayResource)
			End Get
		End Property

		<Browsable(False)>
		Private Property ISelfResourceManageable_ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
			Get
				Return m_ResourceManagementEnabled
			End Get
			Set(value As Boolean)
				m_ResourceManagementEnabled = value
			End Set
		End Property


		''' <summary>
		''' ArrayIndex of the Resource
		''' </summary>
		<Browsable(False)>
		Public ReadOnly Property ArrayIndexProperty() As IntegerProperty
			Get
				Return DirectCast(Properties(ArrayIndexPropertyName), IntegerProperty)
			End Get
		End Property

		<Browsable(False)>
		Public Property ArrayIndex() As Integer
			Get
				Return CInt(ArrayIndexProperty.Value)
			End Get
			Set(ByVal value As Integer)
				ArrayIndexProperty.Value = value
			End Set
		End Property

		''' <summary>
		''' Gets the Order input port.
		''' </summary>
		''' <value>The InputPort.</value>
		''' <remarks>
		''' 	02/04/2018 - Created
		''' </remarks>
		<Browsable(False)>
		Public ReadOnly Property OrderInput() As InputPort
			Get
				Return CType(InputPorts("Order"), InputPort)
			End Get
		End Property

		<Browsable(False)>
		Public ReadOnly Property ArrayNumberOutput() As OutputPort
			Get
				Return CType(OutputPorts("ArrayNumber"), OutputPort)
			End Get
		End Property


		''' <summary>
		''' Initializes a new instance of the Braretix.Gpl.Model.Shapes.Blocks.IP2.IP2SortControlNumericArray class.
		'''    02/04/2014
		''' </summary>
		Public Sub New()
			' The Order input does not depend on the resource, so it exists before any resource is
			' bound.
			Width = 132
			CreatePorts()
		End Sub

		''' <summary>
		''' Initializes a new instance of the <see cref="IP2SortControlNumericArray"/> class.
		'''   Created    02/04/2014
		''' </summary>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
			' Both constructors add the Order port, independent of the resource size.
			CreatePorts()
		End Sub

		''' <summary>
		''' Creates the properties.
		''' </summary>
		''' <remarks>
		''' 	02/04/2014
		''' </remarks>
		Protected Overrides Sub CreateProperties()
			MyBase.CreateProperties()

			Properties.Add(New LimitedResourceProperty(IndexPropertyName, ResourceType, True, True))
			Properties.Add(New IntegerProperty(ArrayIndexPropertyName, -1, -1))
		End Sub

		''' <summary>
		''' Create the ports.
		''' </summary>
		''' <remarks>
		''' 	02/04/2014
		''' </remarks>
		Private Sub CreatePorts()
			CreateInputPorts()
		End Sub

		''' <summary>
		''' Creates the input ports.
		''' </summary>
		''' <remarks>
		''' 	02/04/2014
		''' </remarks>
		Private Sub CreateInputPorts()
			InputPorts.Add(New InputPort(Me, "Order", PortType.Numeric, True))
		End Sub

		''' <summary>
		''' Called when a property of the shape has changed.
		''' </summary>
		''' <param name="prop">The changed property.</param>
		''' <param name="oldValue">The old value.</param>
		''' <param name="newValue">The new value.</param>
		''' <remarks>
		''' 	02/04/2014
		''' </remarks>
		Protected Overrides Sub OnPropertyChanged(ByVal prop As ShapeProperty, ByVal oldValue As Object, ByVal newValue As Object)
			MyBase.OnPropertyChanged(prop, oldValue, newValue)

			' Compared by reference, so only these exact property instances are routed.
			If prop Is IndexProperty Then

				OnIndexPropertyChanged(prop, oldValue, newValue)

			ElseIf prop Is ArrayIndexProperty Then

				OnArrayIndexPropertyChanged(prop, oldValue, newValue)

			End If

		End Sub

		''' <summary>
		''' Called when the <see cref="IndexProperty"/> value has changed.
		''' </summary>
		''' <param name="prop">The changing property.</param>
		''' <param name="oldValue">The old value.</param>
		''' <param name="newValue">The new value.</param>
		''' <remarks>
		''' 	02/04/2014
		''' </remarks>
		Private Sub OnIndexPropertyChanged(ByVal prop As ShapeProperty, ByVal oldValue As Object, ByVal newValue As Object)

			' The handler is removed from the old resource before it is added to the new one, so
			' only the bound resource drives ArrayIndex. Outside a project both lookups give
			' Nothing and no handler is touched.
			Dim resourceInfoOld As IP2SortControlNumericArrayResource = DirectCast(Project?.ResourceManager?.GetResourceInfo(ResourceType, CInt(oldValue)), IP2SortControlNumericArrayResource)
			If resourceInfoOld IsNot Nothing Then
				RemoveHandler resourceInfoOld.ResourcePropertyChanged, AddressOf OnResourcePropertyChanged
			End If

			Dim resourceInfoNew As IP2SortControlNumericArrayResource = DirectCast(Project?.ResourceManager?.GetResourceInfo(ResourceType, CInt(newValue)), IP2SortControlNumericArrayResource)
			If resourceInfoNew IsNot Nothing Then
				AddHandler resourceInfoNew.ResourcePropertyChanged, AddressOf OnResourcePropertyChanged
			End If

			' After rebinding, the block's ArrayIndex is pushed into the new resource, so the
			' block's value wins over the resource's.
			UpdateResourceArrayFromArrayIndex()

		End Sub

		''' <summary>
		''' Called when the <see cref="ArrayIndexProperty"/> value has changed.
		''' </summary>
		''' <param name="prop">The changing property.</param>
		''' <param name="oldValue">The old value.</param>
		''' <param name="newValue">The new value.</param>
		''' <remarks>
		''' 	02/04/2014
		''' </remarks>
		Private Sub OnArrayIndexPropertyChanged(ByVal prop As ShapeProperty, ByVal oldValue As Object, ByVal newValue As Object)

			UpdateResourceArrayFromArrayIndex()

		End Sub

		''' <summary>
		''' Updates the resource property values if changing bound resource unit.
		''' </summary>
		''' <param name="sender">The changing resource.</param>
		''' <param name="e">The changing property.</param>
		''' <remarks>
		''' 	02/04/2014
		''' </remarks>
		Private Sub OnResourcePropertyChanged(sender As Object, e As Configuration.ResourcePropertyChangedEventArgs)

			Dim resourceInfo As IP2SortControlNumericArrayResource = TryCast(sender, IP2SortControlNumericArrayResource)

			' Reacts only when the sender is still the bound resource, the root change is on its
			' Array property and the value actually changed. Events from a resource the block has
			' just left are ignored.
			If resourceInfo IsNot Nothing AndAlso resourceInfo Is IndexProperty.Resource AndAlso e.RootEvent.Property Is resourceInfo.Array AndAlso e.RootEvent.ValueChanged Then

				UpdateArrayIndexFromResourceArray()

			End If

		End Sub

		''' <summary>
		''' Updates the resource array value from the array index value and resource value
		''' </summary>
		''' <remarks>
		''' 	Created	02/04/2014
		''' </remarks>
		Private Sub UpdateResourceArrayFromArrayIndex()

			Dim resource As IP2SortControlNumericArrayResource = DirectCast(IndexProperty.Resource, IP2SortControlNumericArrayResource)

			' Writing only when the values differ stops the loop between this method and
			' UpdateArrayIndexFromResourceArray, which sync the same pair in opposite directions.
			If resource IsNot Nothing AndAlso resource.Array.Value <> Me.ArrayIndex Then

				resource.Array.FastSetValue(Me.ArrayIndex)

			End If

		End Sub

		''' <summary>
		''' Updates the array index value from the resource array value.
		''' </summary>
		''' <remarks>
		''' 	Created	02/04/2014
		''' </remarks>
		Private Sub UpdateArrayIndexFromResourceArray()

			Dim resource As IP2SortControlNumericArrayResource = DirectCast(IndexProperty.Resource, IP2SortControlNumericArrayResource)

			If resource IsNot Nothing AndAlso resource.Array.Value <> Me.ArrayIndex Then

				' Setting ArrayIndex raises OnPropertyChanged, which calls
				' UpdateResourceArrayFromArrayIndex; the values now match there, so nothing is
				' written back.
				Me.ArrayIndex = resource.Array.Value

			End If

		End Sub


		''' <summary>
		''' Clones this instance.
		''' </summary>
		''' <returns>The cloned control table.</returns>
		''' <remarks>
		''' 	02/04/2014
		''' </remarks>
		Public Overrides Function Clone() As Shape
			Dim clonedShape As New IP2SortControlNumericArray()
			CopyShapeProperties(clonedShape)

			Return clonedShape
		End Function

		''' <summary>
		''' Gets the internal image.
		''' </summary>
		''' <returns>The image representing the block.</returns>
		''' <remarks>
		'''     02/04/2014
		'''      </remarks>
		Protected Overrides Function InternalGetImage() As Image
			Return GetBlockImage("Array")
		End Function


		''' <summary>
		''' Detaches the shape from the resource.
		''' </summary>
		''' <param name="resource">The referenced resource.</param>
		''' <remarks>
		''' 	02/04/2014
		''' 		 </remarks>
		Public Sub DeattachFromResource(resource As Configuration.ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource


			' The snapshot is taken first so CreateOutputPorts can reconnect the rebuilt ports.
			' Only outputs are cleared; the Order input is not resource-driven and keeps its
			' connections.
			Me.m_BackupState = New BlockState(Me)


			OutputPorts.Clear()
			IndexProperty.ReleaseResource()
		End Sub

		''' <summary>
		'''  Updates the content.
		''' </summary>
		''' <param name="resource">The resource.</param>
		''' <remarks>
		''' 	02/04/2014 - Created
		''' </remarks>
		Public Sub UpdateContent(resource As Configuration.ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
			' DirectCast throws if resource is of another type; Nothing clears the outputs without
			' adding any.
			CreateOutputPorts(DirectCast(resource, IP2SortControlNumericArrayResource))
		End Sub


		''' <summary>
		''' Dynamically creates output ports.
		''' </summary>
		''' <param name="resource">The ControlNumericArray resource used to create input and output ports..</param>
		''' <remarks>
		'''     Created	02/04/2018
		'''      </remarks>
		Private Sub CreateOutputPorts(ByVal resource As IP2SortControlNumericArrayResource)
			Dim state As BlockState

			' Only the output count is checked, because the Order input is never cleared and the
			' input count is never zero here.
			If Me.m_BackupState IsNot Nothing AndAlso Me.OutputPorts.Count = 0 Then
				state = Me.m_BackupState
			Else
				state = New BlockState(Me)
			End If

			' Cleared so a backup is applied at most once.
			m_BackupState = Nothing

			OutputPorts.Clear()

			If resource IsNot Nothing Then
				' Per element, one visible Output and one hidden Tag port, numbered from 1. Size 2
				' gives Output1, Tag1, Output2, Tag2 and ArrayNumber, five output ports. A size
				' below 1 leaves only ArrayNumber.
				For i As Integer = 1 To resource.GetArrayResourceSize()

					Dim outputPortName As String = String.Format("{0}{1}", OutputPortNamePrefix, i)
					Dim tagPortName As String = String.Format("{0}{1}", TagPortNamePrefix, i)

					OutputPorts.Add(New OutputPort(Me, outputPortName, PortType.Numeric))
					OutputPorts(outputPortName).Visible = True

					OutputPorts.Add(New OutputPort(Me, tagPortName, PortType.Numeric))
					OutputPorts(tagPortName).Visible = False
				Next

				OutputPorts.Add(New OutputPort(Me, "ArrayNumber", PortType.Numeric))
				ArrayNumberOutput.Visible = False

			End If

			' Restore runs after the new ports exist, so the saved state can be applied to them.
			state.Restore(Me)

		End Sub

	End Class

	''' <summary>
	''' Represents the converter used for the selection of the ControlNumericArray resource (Selection of a ControlNumericArray object index only).
	''' </summary>
	''' <remarks>
	'''   Created	15/04/2014
	''' </remarks>
	Public Class IP2ControlNumericArrayConverter
		Inherits TypeConverter

		''' <summary>
		''' A property grid editing several shapes passes an array as Instance. The first element is
		''' used only when all elements share one runtime type; otherwise Nothing is returned and
		''' the text is empty.
		''' </summary>
		Private Shared Function GetObjectToEditFromContext(context As ITypeDescriptorContext) As Shape

			Return If(TypeOf context.Instance Is Array, If(Not AreArrayElementsOfSameType(CType(context.Instance, Array)), Nothing, CType(CType(context.Instance, Array).GetValue(0), Shape)), CType(context.Instance, Shape))

		End Function

		''' <summary>
		''' The name of the property (should be "Index").
		''' </summary>
		''' <remarks>
		'''    Created 15/04/2014
		'''    12/13/2017 - Project reconfiguration
		''' </remarks>
		Private m_PropertyName As String

		''' <summary>
		''' propertyName must name a property on the edited shape whose value converts to Integer.
		''' </summary>
		Public Sub New(propertyName As String)
			MyBase.New()

			Me.m_PropertyName = propertyName

		End Sub

		Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As Globalization.CultureInfo, value As Object, destinationType As Type) As Object

			If destinationType Is GetType(String) Then
				' A negative value means no resource is selected and shows as empty text.
				If value < 0 Then
					Return String.Empty
				Else
					Dim resourceOwner As Shape = GetObjectToEditFromContext(context)

					If resourceOwner IsNot Nothing Then

						' The resource unit is read from the owner's property named in the
						' constructor, not taken from value.
						Dim resourceUnit As Integer = CInt(resourceOwner.Properties(Me.m_PropertyName).Value)

						Dim resourceType As Type = GetType(IP2ControlNumericArrayResource)

						Dim info As Configuration.ResourceUsageInfo = resourceOwner.Project.ResourceManager.GetResourceInfo(resourceType, resourceUnit, True)

						' When the resource unit is not found, a one-based name is built. & binds
						' looser than +, so value 0 gives the type's display name followed by "
						' 1".
						Return If(info Is Nothing, Configuration.ResourceManager.GetResourceDisplayName(resourceType) + " " & value + 1, info.GetDefaultNameToDisplay())

					Else

						Return String.Empty

					End If
				End If
			End If

			' Any other destination type falls back to the base conversion.
			Return MyBase.ConvertTo(context, culture, value, destinationType)
		End Function

		Private Shared Function AreArrayElementsOfSameType(items As Array) As Boolean

			' Compares exact runtime types with the first element, so a subclass counts as a
			' different type.
			For iter = 1 To items.Length - 1
				If items.GetValue(iter).GetType IsNot items.GetValue(0).GetType Then
					Return False
				End If
			Next

			Return True

		End Function
	End Class

End Namespace


Namespace Configuration.IP2.ChangeDetection

	''' <summary>
	''' Represents modifier information. This information, coupled with the affected block and resource, are the necessary information to modify the configuration at runtime without too much hassle.
	''' </summary>
	''' <remarks>
	''' 	Created	09/10/2014
	''' </remarks>
	Public Class RuntimeConfigModifierInfo

		''' <summary>
		''' Gets a description of what will would need to be modified in the configuration at runtime (by sending RPC commands).
		''' </summary>
		''' <remarks>
		''' 	Created	09/10/2014
		''' </remarks>
		Public ReadOnly Property ChangeDetailDescription As String

		''' <summary>
		''' Gets the name of the element we would need to change (this name is used to send the RPC commands).
		''' </summary>
		''' <remarks>
		''' 	Created	09/10/2014
		''' </remarks>
		Public ReadOnly Property ChangeDetailElementName As String

		''' <summary>
		''' Gets the type of the block that will be changed. Provided that it exists in the GAD (makes sense since we do need to modify this block to make things work, no more, no less).
		''' </summary>
		''' <remarks>
		''' 	Created	09/10/2014
		''' </remarks>
		Public ReadOnly Property BlockType As Type

		''' <summary>
		''' Gets the name of the input port of the block that needs to be connected to one of the corresponding port in the resource (in order to make the link with the plugin that does emulate it).
		''' </summary>
		''' <remarks>
		''' 	Created	09/10/2014
		''' </remarks>
		Public ReadOnly Property InputPortName As String

		Public Sub New(ByVal changeDetailDescription As String, ByVal changeDetailElementName As String, ByVal blockType As Type, ByVal inputPortName As String)

			' Every argument is checked up front: empty strings are rejected as well as Nothing,
			' and blockType must be Block or derive from it, so an instance is always complete.
			If String.IsNullOrEmpty(changeDetailDescription) Then Throw New ArgumentException($"{NameOf(changeDetailDescription)} cannot be null or empty", NameOf(changeDetailDescription))
			If String.IsNullOrEmpty(changeDetailElementName) Then Throw New ArgumentException($"{NameOf(changeDetailElementName)} cannot be null or empty", NameOf(changeDetailElementName))
			If blockType Is Nothing Then Throw New ArgumentNullException(NameOf(blockType))
			If Not GetType(Block).IsAssignableFrom(blockType) Then Throw New ArgumentException($"{blockType.FullName} does not derive from {GetType(Block).FullName}", NameOf(blockType))
			If String.IsNullOrEmpty(inputPortName) Then Throw New ArgumentException($"{NameOf(inputPortName)} cannot be null or empty", NameOf(inputPortName))

			Me.ChangeDetailDescription = changeDetailDescription
			Me.ChangeDetailElementName = changeDetailElementName
			Me.BlockType = blockType
			Me.InputPortName = inputPortName
		End Sub

		''' <summary>
		''' Informs whether we are using generic implementations of the block. This is needed because if this is false, it means that we re-use the same block, and therefore the resulting block (in the ISDD project) will be seen by the different controls using the GAD project.
		''' </summary>
		''' <returns>True if generic implementations are used, False otherwise.</returns>
		''' <remarks>
		''' 	Created	09/10/2014
		''' </remarks>
		Public Function IsBlockTypeGeneric() As Boolean
			' True for any type that implements IGenericBlock, including derived types.
			Return GetType(IGenericBlock).IsAssignableFrom(Me.BlockType)
		End Function
	End Class
End Namespace
