' Builds ShortStack live variables from device resources and converts between tree nodes of a
' device's data model and text paths. CreateVariableFromResource picks the resource's value node
' and stores its query path, read-only state and enum states on a new variable inside one undo
' batch. A query path has an entity part built by GetDataEntityQueryPath, then a backslash, then
' the node chain joined by slashes, with 1-based indexes for array elements. GetDataPointNode and
' ShortStackVariableReference split such a path on the backslash to find the node on a device.
' ShortStackVariableReference keeps the path as a property and keeps the device only in memory.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Configuration.ShortStack.Helpers
Imports Braretix.Gpl.Model.Configuration.Variables
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared.Properties

Namespace Configuration.ShortStack.Variables

    Public Class ShortStackLiveVariableCreationHelper

        ''' <summary>
        ''' Initializes a new variable from the selected resource
        ''' </summary>
        ''' <param name="resource"></param>
        ''' <param name="variableName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function CreateVariableFromResource(resource As ResourceUsageInfo, variableName As String) As ShortStackLiveVariable

            ' All edits are grouped in one undo batch and bracketed by BeginUpdate and EndUpdate
            ' on the variable.
            Dim newVariable As New ShortStackLiveVariable()

            Dim valueNode = GetValueNodeFromResource(resource)
            Using New UndoRedoBatch(newVariable.Project)
                newVariable.BeginUpdate()
                newVariable.Name.Value = variableName
                newVariable.Target.Value.Device = resource.DevicePlatform.Device
                ' The stored path has the form entity\Root/Field, which GetDataPointNode later
                ' splits on the backslash.
                newVariable.Target.Value.DataPointPath.Value = GetTreeNodeBaseQueryPath(valueNode)

                ' Only Boolean and enum formats switch the type to Enum; other formats keep the
                ' variable's default type.
                If TypeOf resource.ResourceFormat Is BooleanFormat OrElse TypeOf resource.ResourceFormat Is EnumFormat Then
                    newVariable.SimpleValueType.Value = SimpleVariableType.Enum
                End If

                newVariable.ReadOnly.Value = IsValueReadOnly(valueNode)

                ' Enum values are numbered consecutively in the order of the states. A Boolean
                ' format starts at 0, so its two states become 0 and 1, while any other format
                ' starts at 1, so states A, B and C become 1, 2 and 3.
                Dim value As Integer = If(TypeOf resource.ResourceFormat Is BooleanFormat, 0, 1)
                For Each member In EnumStatesHelper.GetStatesFromFormat(resource.ResourceFormat, resource.Project)
                    newVariable.EnumMembers.Value.Add(New VariableEnumMember(member, value))
                    value = value + 1
                Next
                newVariable.EndUpdate()
            End Using

            Return newVariable

        End Function

        Public Shared Function GetSuggestedVariableName(resource As ResourceUsageInfo) As String
            Return Braretix.Gpl.Model.Configuration.Variables.Variable.EnsureVariableNameValidity(resource.Name)
        End Function

        ''' <summary>
        ''' Resources that can change network variable type use the root field node of their first
        ''' network variable; common resources supply their value node directly; any other resource
        ''' gives Nothing.
        ''' </summary>
        Public Shared Function GetValueNodeFromResource(resource As ShortStackResource) As TreeNodeBase
            Dim returnNode As TreeNodeBase = Nothing

            If TypeOf resource Is INetworkVariableChangeableType Then
                returnNode = DirectCast(DirectCast(resource, INetworkVariableChangeableType).GetNetworkVariables()(0), INetworkVariable).RootFieldNode
            ElseIf TypeOf resource Is IShortStackCommonResource Then
                returnNode = DirectCast(resource, IShortStackCommonResource).GetValueNode
            End If

            Return returnNode

        End Function

        Public Shared Function GetValueType(node As TreeNodeBase) As SimpleVariableType
            ' The bit-field test comes first, so a one-bit field maps to Boolean and a wider one
            ' to Numeric before the enum and scalar tests run; every node type not matched falls
            ' back to String.
            Return If(TypeOf node Is BitFieldTreeNode, If(DirectCast(node, BitFieldTreeNode).BitSize = 1, SimpleVariableType.Boolean, SimpleVariableType.Numeric),
                   If(TypeOf node Is EnumTreeNode, SimpleVariableType.Enum,
                   If(TypeOf node Is ScalarTreeNode, SimpleVariableType.Numeric,
                                                   SimpleVariableType.String)))

        End Function


        Public Shared Function IsValueReadOnly(node As TreeNodeBase) As Boolean
            ' Read-only is decided by the node's owner entity: an output network variable is
            ' read-only, a configuration property element follows its configuration property, and
            ' a configuration property uses its own flag. A Nothing node or any other owner gives
            ' False.
            Dim isReadOnly As Boolean = False
            If node IsNot Nothing Then
                Dim owner = node.OwnerEntity

                If TypeOf (owner) Is INetworkVariable Then
                    isReadOnly = DirectCast(owner, INetworkVariable).Direction = NetworkVariableDirection.Output

                ElseIf TypeOf (owner) Is IConfigurationPropertyElement Then
                    isReadOnly = DirectCast(owner, IConfigurationPropertyElement).ConfigurationProperty.ReadOnly

                ElseIf TypeOf (owner) Is IConfigurationProperty Then
                    isReadOnly = DirectCast(owner, IConfigurationProperty).ReadOnly

                End If
            End If
            Return isReadOnly
        End Function


        ''' <summary>
        ''' Gets the query path for the specified data entity
        ''' </summary>
        ''' <param name="item"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetDataEntityQueryPath(item As INetworkObject) As String
            ' Builds the path recursively up the owner chain; Select Case True takes the first
            ' matching case, and an unmatched type yields an empty string.
            Dim queryPath As String = String.Empty
            Select Case True
                Case item Is Nothing
                    queryPath = String.Empty

                Case TypeOf (item) Is IDevice
                    queryPath = "Device"

                Case TypeOf (item) Is ILonMarkObject
                    queryPath = String.Format("LonMarkObjects:ProgrammaticName=""{0}""", DirectCast(item, ILonMarkObject).ProgrammaticName)

                Case TypeOf (item) Is INetworkVariable
                    ' The network variable's path is prefixed with its LonMark object's path.
                    ' Example: variable nvoTemp in object Sensor gives
                    ' LonMarkObjects:ProgrammaticName="Sensor"/NetworkVariables:ProgrammaticName="nvoTemp".
                    ' With no LonMark object the prefix is empty, and the leading slash is trimmed
                    ' below.
                    queryPath = String.Format("{0}/NetworkVariables:ProgrammaticName=""{1}""", GetDataEntityQueryPath(DirectCast(item, INetworkVariable).LonMarkObject), DirectCast(item, INetworkVariable).ProgrammaticName)

                Case TypeOf (item) Is IConfigurationPropertyElement
                    ' An element has no path of its own and takes the path of its owner.
                    queryPath = GetDataEntityQueryPath(item.Owner)

                Case TypeOf (item) Is IConfigurationProperty
                    ' Configuration properties are keyed by Name, not ProgrammaticName, under
                    ' their owner's path.
                    queryPath = String.Format("{0}/ConfigurationProperties:ProgrammaticName=""{1}""", GetDataEntityQueryPath(DirectCast(item, IConfigurationProperty).Owner), item.Name)

            End Select


            ' Trimming and collapsing doubled slashes removes separators left by empty owner
            ' paths, so "/NetworkVariables:..." loses its leading slash.
            Return queryPath.Trim("/"c).Replace("//", "/")
        End Function


        ''' <summary>
        ''' Gets the query path for the given item
        ''' </summary>
        ''' <param name="item"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetTreeNodeBaseQueryPath(item As TreeNodeBase) As String
            Dim queryPath = String.Empty
            ' Nested nodes recurse to their owner. The root node, whose owner is not a tree node,
            ' is joined to its entity path with a backslash, which is the split point
            ' GetDataPointNode relies on.
            If TypeOf item.Owner Is TreeNodeBase Then
                If TypeOf item.Owner Is ArrayTreeNode Then
                    ' Array elements are addressed by their 1-based position in the owner's Nodes
                    ' instead of by name, so the third child gives Parent[3]. If the item is not
                    ' found among its owner's nodes, the path stays empty.
                    Dim index As Int32 = 1
                    For Each currentChild As TreeNodeBase In item.Owner.Nodes
                        If currentChild Is item Then
                            queryPath = String.Format("{0}[{1}]", GetTreeNodeBaseQueryPath(item.Owner), index)
                            Exit For
                        End If
                        index = index + 1
                    Next
                Else
                    queryPath = String.Format("{0}/{1}", GetTreeNodeBaseQueryPath(item.Owner), item.Name)
                End If
            Else
                queryPath = String.Format("{0}\{1}", GetDataEntityQueryPath(item.OwnerEntity), item.Name)
            End If

            Return queryPath
        End Function

        ''' <summary>
        ''' Like the query path but with no array indexes and no backslash. The root is prefixed
        ''' with the owner entity's Path relative to its device, after removing the device Path and
        ''' one separator character. For an entity Path Net/Dev1/Obj and a device Path Net/Dev1, the
        ''' prefix is Obj.
        ''' </summary>
        Public Shared Function GetTreeNodeDisplayPath(item As TreeNodeBase) As String

            Dim queryPath As String
            If TypeOf item.Owner Is TreeNodeBase Then
                queryPath = String.Format("{0}/{1}", GetTreeNodeDisplayPath(item.Owner), item.Name)
            Else
                queryPath = String.Format("{0}/{1}", DirectCast(item.OwnerEntity, INetworkObject).Path.Substring(DirectCast(DirectCast(item.OwnerEntity, INetworkObject).GetOwnerOfType(Of IDevice)(), INetworkObject).Path.Length + 1), item.Name)
            End If

            Return queryPath
        End Function


        ''' <summary>
        ''' Gets the data point node identified by the node path defined by the specified resource
        ''' </summary>
        ''' <param name="device"></param>
        ''' <param name="nodePath"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetDataPointNode(device As IDevice, nodePath As String) As TreeNodeBase
            ' The entity part before the backslash is passed as is. In the node chain the first
            ' segment, the root node name, is dropped and the remaining slashes become dots.
            ' Example: Device\Root/Setpoint/Value resolves entity Device and field Setpoint.Value.
            ' A chain without a slash keeps its whole text, since IndexOf returns -1, and a path
            ' without a backslash gives an empty field path.
            Dim nodeFound As TreeNodeBase = Nothing
            If String.IsNullOrEmpty(nodePath) Then
                nodeFound = Nothing
            Else
                Dim path() As String = nodePath.Split("\"c)

                nodeFound = DataEntity.GetTreeNodeBase(device, path(0), If(path.Length > 1, path(1).Substring(path(1).IndexOf("/") + 1).Replace("/", "."), String.Empty))
            End If

            Return nodeFound
        End Function

    End Class

    ''' <summary>
    ''' Component that names a data point by its stored path and resolves it against a device
    ''' assigned at run time.
    ''' </summary>
    <Serializable()> _
    Public Class ShortStackVariableReference
        Inherits Braretix.Shared.Properties.Component

#Region "Constructor & Properties"
        ''' <summary>
        ''' Creates an instance of <see cref="ShortStackVariableReference"/>
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            MyBase.New()

        End Sub

        ''' <summary>
        ''' Deserialization constructor
        ''' </summary>
        ''' <param name="info"></param>
        ''' <param name="context"></param>
        ''' <remarks></remarks>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Defines the variable properties
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            ' DataPointPath is the only property added here; its getter reads it back by the same
            ' NameOf key.
            Me.AddProperty(New GenericProperty(Of String)(Me, NameOf(DataPointPath)))
        End Sub

        ''' <summary>
        ''' Name is excluded from XML output, property browsing and operation.
        ''' </summary>
        <XmlVisible(False)> _
        <Browsable(False)> _
        <Operational(False)> _
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property


        <DisplayName("Data Point")> _
        Public ReadOnly Property DataPointPath As GenericProperty(Of String)
            Get
                Return Me.Properties(NameOf(DataPointPath))
            End Get
        End Property

        ''' <summary>
        ''' Not serialized: after deserialization Device is Nothing until it is set again, and
        ''' GetDataPointNode without arguments returns Nothing until then.
        ''' </summary>
        <NonSerialized()> Private m_Device As IDevice
        ''' <summary>
        ''' Gets or sets the target device used to resolve the node identified by <see cref="DataPointPath"/>.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property Device As IDevice
            Get
                Return Me.m_Device
            End Get
            Set(value As IDevice)
                Me.m_Device = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Gets the data point node identified by <see cref="DataPointPath"/> and <see cref="Device"/>
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetDataPointNode() As TreeNodeBase
            Dim nodeFound As TreeNodeBase = Nothing
            ' Returns Nothing when either the path or the device is missing; otherwise parses the
            ' path the same way as the shared GetDataPointNode.
            If Me.DataPointPath.Value Is Nothing OrElse Me.Device Is Nothing Then
                nodeFound = Nothing
            Else
                Dim path() As String = Me.DataPointPath.Value.Split("\"c)

                nodeFound = DataEntity.GetTreeNodeBase(Me.Device, path(0), If(path.Length > 1, path(1).Substring(path(1).IndexOf("/") + 1).Replace("/", "."), String.Empty))
            End If

            Return nodeFound
        End Function

        ''' <summary>
        ''' Gets the data point node identified by <see cref="DataPointPath"/>
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetDataPointNode(treeNodeOwner As ILonDataObject) As TreeNodeBase
            ' Resolves only the node chain relative to the given owner, passing an empty entity
            ' query and ignoring the part before the backslash.
            Dim path() As String = Me.DataPointPath.Value.Split("\"c)
            Return DataEntity.GetTreeNodeBase(treeNodeOwner, String.Empty, If(path.Length > 1, path(1).Substring(path(1).IndexOf("/") + 1).Replace("/", "."), String.Empty))
        End Function
    End Class
End Namespace
