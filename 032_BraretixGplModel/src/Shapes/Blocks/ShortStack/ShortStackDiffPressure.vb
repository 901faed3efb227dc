Imports System.Runtime.Serialization
Imports Braretix.Network.Data.Lon.Drf
Imports RALNEZO.Shared.v1
Imports RALNEZO.Shared.v1.Drawing

Namespace Shapes.Blocks.ShortStack

	''' <summary>
	''' Represents a ShortStack diff pressure
	''' </summary>
	<Serializable()>
	<SinglePlatformRequirement("ShortStack")>
	<SinglePlatformRequirement("Template:VavDiffPressure")>
	<ContextualHelp(ContextualHelpTopicId.ShortStackDiffPressure)>
    Public Class ShortStackDiffPressure
        Inherits CollapsibleBlock
        Implements ISelfResourceManageable
        Implements IResourceDrivenContent
        Implements ILimitedResource
        Implements INetworkVariablePoint

#Region "Base Overrides"

        ''' <summary>
        ''' Gets the programmatic name of this <see cref="Shape" />.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                ' Taken from the resource's display name, so the block and its resource show the
                ' same name.
                Return Configuration.ResourceManager.GetResourceDisplayName(GetType(Configuration.ShortStack.ShortStackVavDiffPressureResource))
            End Get
        End Property

		''' <summary>
		''' Gets the value that is used to identify the specific Image, if any, to use when displaying the shape.
		''' </summary>
		Protected Overrides Function InternalGetImage() As System.Drawing.Image
			Return GetBlockImage("PressureSensor")
		End Function

		Public Overrides ReadOnly Property Category As BlockCategory
			Get
				Return BlockCategory.VAV
			End Get
		End Property

#End Region

		''' <summary>
		''' Not written to the serialized stream, so every instance, including a deserialized one,
		''' starts from the initializer value True until the flag is set again.
		''' </summary>
		<NonSerialized()> _
		Private m_ResourceManagementEnabled As Boolean = True

		'------------------------------------------------------------------------------
		''' <summary>
		''' Gets or sets a boolean indicating if this <see cref="ISelfResourceManageable"/>
		''' is allowed to manage its resource or not.
		''' </summary>
		'''<remarks>
		''' This property will be false when inserting block in the page or 
		''' during block duplication.
		''' It will be True when dragging blocks from toolbox or when 
		''' dragging template within the page.
		'''</remarks>
		'''<future>
		''' To avoid duplication of this code, consider heriting from a common 
		''' base class managing a Resource
		'''</future>
		'------------------------------------------------------------------------------
		Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
			Get
				Return m_ResourceManagementEnabled
			End Get
			Set(ByVal value As Boolean)
				m_ResourceManagementEnabled = value
			End Set
		End Property

		'------------------------------------------------------------------------------
		''' <summary>
		''' Gets a <see cref="LimitedResourceProperty"/> used to store the resource
		''' </summary>
		'''<future>
		''' To avoid multiples properties, consider creating the properties when a resource property
		''' is required (ex: a block can have a single property but switch value depending on resource to be mapped)
		''' -> Should be done at CollapsibleBlock level
		'''</future>
		'------------------------------------------------------------------------------
		Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
			Get
				Return DirectCast(Properties("Index"), LimitedResourceProperty)
			End Get
		End Property

		Public Property Index As Integer Implements ILimitedResource.Index
			Get
				' An unset value converts to 0.
				Return CInt(IndexProperty.Value)
			End Get
			Set(ByVal value As Integer)
				IndexProperty.Value = value
			End Set
		End Property

		'------------------------------------------------------------------------------
		''' <summary>
		''' Gets the type of resource associated with this block.
		''' </summary>
		''' <returns>The type of resource associated with this block.</returns>
		'------------------------------------------------------------------------------
		<System.ComponentModel.Browsable(False)>
		Public ReadOnly Property ResourceType As Type Implements ILimitedResource.ResourceType
			Get
				Return GetType(Configuration.ShortStack.ShortStackVavDiffPressureResource)
			End Get
		End Property


        '------------------------------------------------------------------------------
		''' <summary>
		''' Gets or sets the format to use to convert to and from the SI value of the
		''' network variable
		''' </summary>
		'------------------------------------------------------------------------------
		<DCDescription("The format to use to convert to and from the SI value of the network variable."), DCCategory("General_CategoryAttribute_Design"), System.ComponentModel.TypeConverterAttribute(GetType(NetworkVariableFormatTypeConverter)), System.ComponentModel.MergableProperty(False)> _
		Public Property Format() As Network.Data.Lon.TypeFormatInfo
			Get
				Dim rs As Configuration.ShortStack.ShortStackVavDiffPressureResource = DirectCast(IndexProperty.Resource, Configuration.ShortStack.ShortStackVavDiffPressureResource)
				' Nothing while no resource is assigned; the setter then ignores the value instead
				' of storing it.
				If rs Is Nothing Then Return Nothing
				Return rs.Format
			End Get
			Set(ByVal Value As Network.Data.Lon.TypeFormatInfo)
				Dim rs As Configuration.ShortStack.ShortStackVavDiffPressureResource = DirectCast(IndexProperty.Resource, Configuration.ShortStack.ShortStackVavDiffPressureResource)
				If rs IsNot Nothing Then
					rs.Format = Value
				End If
			End Set
		End Property

		'------------------------------------------------------------------------------
		''' <summary>
		''' Gets the DoZeroInput port
		''' </summary>
		<System.ComponentModel.Browsable(False)>
        Public ReadOnly Property DoZeroInput() As InputPort
            Get
                Return DirectCast(InputPorts("DoZero"), InputPort)
            End Get
        End Property


		'------------------------------------------------------------------------------
		''' <summary>
		''' Gets the Output port
		''' </summary>
		<System.ComponentModel.Browsable(False)>
        Public ReadOnly Property Output() As OutputPort
            Get
                Return DirectCast(OutputPorts("Output"), OutputPort)
            End Get
        End Property

		'-------------------------------------------------------------------------------
		''>
		''> This block has all its ports created on the template file!
		''>
		'-------------------------------------------------------------------------------
		<System.ComponentModel.Browsable(False)>
        Public ReadOnly Property UseDynamicPortCreation() As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
            Get
                Return False
            End Get
		End Property


        Public Overrides ReadOnly Property ExtraInformation As String
            Get
                ' Falls back to an empty string when no resource is assigned or the resource has
                ' no type.
                If IndexProperty.Resource IsNot Nothing Then
                    Dim resource As Configuration.ShortStack.ShortStackVavDiffPressureResource = DirectCast(IndexProperty.Resource, Configuration.ShortStack.ShortStackVavDiffPressureResource)
                    If resource.Type IsNot Nothing Then
                        Return resource.Type.TypeName
                    End If
                End If
                Return String.Empty
            End Get
        End Property


        '------------------------------------------------------------------------------
        ''' <summary>
        ''' Contructor
        ''' </summary>
        Public Sub New()
            MyBase.New()
            CreatePorts()
            ' Width is set only on the parameterless path; the deserialization constructor leaves
            ' it to the base.
            Width = 120
        End Sub

        '------------------------------------------------------------------------------
        ''' <summary>
        ''' De-serialization constructor
        ''' </summary>
        ''' <param name="info">The serialization info.</param>
        ''' <param name="context">The streaming context.</param>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            ' Ports are added on this path too because it does not pass through the parameterless
            ' constructor; without this, DoZeroInput and Output would find no port.
            CreatePorts()
        End Sub

        '------------------------------------------------------------------------------
        ''' <summary>
        ''' Create the IO Ports
        ''' </summary>
		Private Sub CreatePorts()
			InputPorts.Add(New InputPort(Me, "DoZero", PortType.Numeric, False))
			OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, False))
			' Output looks the port up by name, so it must already be in OutputPorts before it is
			' marked primary.
			Output.SetIsPrimary(True)
		End Sub

        '-------------------------------------------------------------------------------
        '''>
        '''> Creates the properties associated with this <see cref="Block" />.
        '''>
        Protected Overrides Sub CreateProperties()
            ' The "Index" key must match the lookup in IndexProperty, and the resource type must
            ' match the casts used throughout this block.
            Properties.Add(New LimitedResourceProperty("Index", GetType(Configuration.ShortStack.ShortStackVavDiffPressureResource)))
		End Sub

        Public Overrides Function Clone() As Shape
            ' Built through the parameterless constructor so the copy gets its own ports and Index
            ' property before the shape properties are copied onto it.
            Dim copy As ShortStackDiffPressure = New ShortStackDiffPressure()
            CopyShapeProperties(copy)
            Return copy
        End Function


		#Region "IResourceDrivenTemplate"

		''' <summary>
		''' Nothing is undone on detach; the output scaling set in UpdateContent stays on the port.
		''' </summary>
		Public Sub DeattachFromResource(resource As Configuration.ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource

		End Sub

		Public Sub UpdateContent(resource As Configuration.ConfigurableResource) Implements IResourceDrivenContent.UpdateContent

			'We call this method to indicate that the state of the template
			'needs to be updated based on the state of the associated
			'resource.

            If Format IsNot Nothing Then

                'Make sure we handle the conversion accordingly with the
                'current format.
                Dim info As FormatConversionInfo = Format.ConversionInfo
                If info IsNot Nothing Then
                    ' Scaling is taken from the resource's current format each time the content is
                    ' updated, so a format change replaces the previous multiplier and offset.
                    Output.Configuration.UnitConversion = New PortScalingConversionInfo(info.Multiplier, info.Offset)
                End If
            End If

        End Sub

		#End Region

		#Region "INetworkVariablePoint implementation"

		''>----------------------------------------------------------------------------------------------------
		''>> <summary>
		''>> Produces a list of the physical points present in this item.
		''>> </summary>
        Private Function GetAllPoints() As List(Of IPort) Implements INetworkVariablePoint.GetAllPoints
            Dim list As List(Of IPort) = New List(Of IPort)()

            ' Only a physically connected output counts as a point; an unconnected block yields an
            ' empty list.
            If Output.IsConnectedPhysically() Then list.Add(Output)

			Return list
		End Function


		''>----------------------------------------------------------------------------------------------------
		''>> <summary>
		''>> Gets the name of the point.
		''>> </summary>
        Private Function GetPointName(ByVal port As IPort) As String Implements INetworkVariablePoint.GetPointName
            ' Every port reports the same point name.
            Return "DiffPressure"
        End Function


		''>----------------------------------------------------------------------------------------------------
		''>> <summary>
		''>> Gets the name of the associated network variable field.
		''>> </summary>
        Private Function GetFieldName(ByVal port As IPort) As String Implements INetworkVariablePoint.GetFieldName
            Return String.Empty
        End Function


		''>----------------------------------------------------------------------------------------------------
		''>> <summary>
		''>> Get the network variable type associated with this port.
		''>> </summary>
		Private Function GetPointType(ByVal port As IPort) As Network.Data.Lon.TypeFormatInfo Implements INetworkVariablePoint.GetPointType
			' Expects a resource to be assigned to Index when called.
			Return DirectCast(IndexProperty.Resource, Configuration.ShortStack.ShortStackVavDiffPressureResource).Type
		End Function


		''>----------------------------------------------------------------------------------------------------
		''>> <summary>
		''>> Gets the related network variable, if any.
		''>> </summary>
        Private Function GetNetworkVariable(ByVal port As IPort) As Network.Data.Lon.INetworkVariable Implements INetworkVariablePoint.GetNetworkVariable
            Dim networkvariable As Network.Data.Lon.INetworkVariable = Nothing

            ' Only the Output port maps to a network variable, the first one the resource returns;
            ' any other port, such as DoZero, gives Nothing.
            If port Is Output Then networkvariable = DirectCast(IndexProperty.Resource, Configuration.ShortStack.ShortStackVavDiffPressureResource).GetNetworkVariables()(0)

            Return networkvariable
		End Function

		#End Region

	End Class

End Namespace
