' Represents one field of a profile network variable as a port. The constructor stores the profile
' variable and tree node, passes the node and field index to the base PortInfo, and builds the
' display name. Every Profile* override reads from the stored profile variable, so it must be set
' before any of them is used. The query-path function selects this variable inside its LonMark
' object by programmatic names.
Imports Braretix.Gpl.Model.Platforms.ShortStack.LonMarkProfile
Imports Braretix.Gpl.Model.Compilation.ShortStack
Namespace Shapes.Blocks.ShortStack
    ''' <summary>
    ''' Describes one field of a LonMark network variable as a port.
    ''' </summary>
    Public Class NvPortInfo
        Inherits PortInfo

        ''' <summary>
        ''' Assigned only in the constructor, and the source for object, index, name and direction.
        ''' </summary>
        Private ReadOnly m_ProfileNetworkVariable As ShortStackLonMarkProfileNetworkVariable
        ''' <summary>
        ''' Public, so callers can replace it directly as well as through NetworkVariable.
        ''' </summary>
        Public m_NetworkVariable As Network.Data.Lon.INetworkVariable
        ''' <summary>
        ''' Public, so the value returned by the read-only TreeNode can still be changed by direct
        ''' assignment.
        ''' </summary>
        Public m_TreeNode As Network.Data.Lon.Drf.TreeNodeBase

        Public ReadOnly Property ProfileNetworkVariable As ShortStackLonMarkProfileNetworkVariable
            Get
                Return Me.m_ProfileNetworkVariable
            End Get
        End Property

        Public Property NetworkVariable As Network.Data.Lon.INetworkVariable
            Get
                Return Me.m_NetworkVariable
            End Get
            Set(value As Network.Data.Lon.INetworkVariable)
                Me.m_NetworkVariable = value
            End Set
        End Property

        ''' <summary>
        ''' Object, index and name come from the profile variable, not from the tree node.
        ''' </summary>
        Public Overrides ReadOnly Property ProfileLonMarkObject As ShortStackLonMarkProfileObject
            Get
                Return Me.ProfileNetworkVariable.ProfileLonMarkObject
            End Get
        End Property

        Public Overrides ReadOnly Property ProfileIndex As Integer
            Get
                Return Me.ProfileNetworkVariable.Index
            End Get
        End Property

        Public Overrides ReadOnly Property ProfileName As String
            Get
                Return Me.ProfileNetworkVariable.Name
            End Get
        End Property

        Public Overrides ReadOnly Property IOInstruction As ShortStackMultiParametersInstructions
            Get
                ' Any variable not marked Input is treated as an output.
                Return If(Not Me.ProfileNetworkVariable.Input, ShortStackMultiParametersInstructions.GenericLonMarkObjectOutput, ShortStackMultiParametersInstructions.GenericLonMarkObjectInput)
            End Get
        End Property

        Public ReadOnly Property TreeNode As Network.Data.Lon.Drf.TreeNodeBase
            Get
                Return Me.m_TreeNode
            End Get
        End Property

        ''' <summary>
        ''' The constructor reads node.FullName and the owner's Name, so node and owner must both be
        ''' non-null.
        ''' </summary>
        Public Sub New(owner As ShortStackLonMarkProfileNetworkVariable, node As Braretix.Network.Data.Lon.Drf.TreeNodeBase, fieldIndex As Integer)
            MyBase.New(node, fieldIndex)

            Me.m_ProfileNetworkVariable = owner
            Me.m_TreeNode = node

            ' An empty field name gives the bare variable name. Field "value.sub" gives
            ' "nvoTemp.Value.Sub" for variable "nvoTemp".
            If String.IsNullOrEmpty(node.FullName) Then
                m_DisplayName = ProfileNetworkVariable.Name
            Else
                ' Dots become "._" before the base class formats the field name, so field "a.b" is
                ' passed as "a._b".
                m_DisplayName = ProfileNetworkVariable.Name & "." & MyBase.GetDisplayName(node.FullName.Replace(".", "._"))
            End If
        End Sub

        Public Function GetNetworkVariableQueryPath() As String
            ' For object "Obj" and variable "nvoTemp" this gives
            ' LonMarkObjects:ProgrammaticName="Obj"/NetworkVariables:ProgrammaticName="nvoTemp".
            Return $"LonMarkObjects:ProgrammaticName=""{ProfileNetworkVariable.ProfileLonMarkObject.Name}""/NetworkVariables:ProgrammaticName=""{Me.ProfileNetworkVariable.Name}"""
        End Function

    End Class

End Namespace
