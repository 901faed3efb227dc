#Region " Imports "

Imports Braretix.Gpl.Model.Shapes.Blocks
Imports System.Runtime.Serialization
Imports Braretix.Shared.Collections
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json

#End Region

Namespace Shapes.Blocks

    ''' <summary>
    ''' Represents a generic collection of ports
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class GenericPortCollection(Of T As IPort)
        Inherits PowerList(Of T)

#Region " Fields "

        ''' <summary>
        ''' Marked NonSerialized and not restored by the deserialization constructor, so a loaded
        ''' collection always starts bound and raises block notifications.
        ''' </summary>
        <NonSerialized()> _
        Private m_IsUnbound As Boolean

#End Region

#Region " Properties "

        ''' <summary>
        ''' Gets the number of visible ports.
        ''' </summary>
        ''' <value>The number of visible ports.</value>
        Public ReadOnly Property VisiblePortsCount() As Integer
            Get
                ' Visible is the effective visibility, so a port that has external connections is
                ' counted even when its configured visibility is False.
                Dim count As Integer

                For Each port As T In Me
                    If port.Visible Then
                        count += 1
                    End If
                Next

                Return count
            End Get
        End Property

        ''' <summary>
        ''' Finds a port In the collection based On its index.
        ''' </summary>
        ''' <param name="index">The index of the port to find.</param>
        ''' <value>The port at the specified index.</value>
        Default Public Shadows ReadOnly Property Item(index As Integer) As T
            Get
                ' Declared Shadows so that both Default overloads, by position and by name, live
                ' on this class.
                Return MyBase.Item(index)
            End Get
        End Property

        ''' <summary>
        ''' Finds a port in the collection based on its name
        ''' </summary>
        ''' <param name="name">The name of the port to find.</param>
        ''' <value>The port with the given name if it exists, Nothing otherwise.</value>
        Default Public Shadows ReadOnly Property Item(name As String) As T
            Get
                ' Names match case-insensitively and the first match wins. Nothing is returned on
                ' no match, and GetUniquePortName relies on that to end its loop.
                For Each p As T In Me
                    If String.Equals(p.Name, name, StringComparison.InvariantCultureIgnoreCase) Then
                        Return p
                    End If
                Next

                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Finds the primary the ports in the collection.
        ''' </summary>
        ''' <value>The <see cref="PortCollection"></see> that contains all the ports handled that are primary ports.</value>
        Public ReadOnly Property PrimaryPort() As T
            Get
                ' Returns the first port flagged primary in list order, or Nothing when none is
                ' flagged.
                For Each p As T In Me
                    If p.IsPrimary Then
                        Return p
                    End If
                Next

                Return Nothing
            End Get
        End Property

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Initializes a new instance of <see cref="GenericPortCollection(Of T)"/>
        ''' </summary>
        Public Sub New()
            ' Defaults to bound, so adding or removing ports notifies the owning block.
            Me.New(False)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of <see cref="GenericPortCollection(of T)"></see>
        ''' and specifies whether or not this port collection supports init and add remove operations
        ''' </summary>
        ''' <param name="isUnBound">Whether or not this port collection shall raise the port add / remove notifications when adding removing port.</param>
        Public Sub New(isUnBound As Boolean)
            MyBase.New()
            m_IsUnbound = isUnBound
            ' The serialization constructor does not chain through here, so it must attach the
            ' same two handlers itself.
            AddHandler MyBase.Inserted, AddressOf PortCollection_Inserted
            AddHandler MyBase.Removed, AddressOf PortCollection_Removed
        End Sub

        ''' <summary>
        ''' Initializes a new instance of <see cref="GenericPortCollection(Of T)"/>
        ''' from the serialized values of another instance.
        ''' </summary>
        ''' <param name="info">The object <see cref="SerializationInfo"></see> to deserialize with.</param>
        ''' <param name="context">The destination <see cref="StreamingContext"></see> to deserialize with</param>
        ''' <remarks></remarks>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
            AddHandler MyBase.Inserted, AddressOf PortCollection_Inserted
            AddHandler MyBase.Removed, AddressOf PortCollection_Removed
        End Sub


#End Region

#Region " Methods "

        ''' <summary>
        ''' Finds the port that are visible.
        ''' </summary>
        ''' <returns>The <see cref="PortCollection"></see> that contains all the ports that are visible handled by the current <see cref="GenericPortCollection(of T)"></see></returns>
        Public Function GetVisiblePorts() As PortCollection
            ' Built unbound so that collecting the ports raises no PortAdded notification on their
            ' blocks.
            Dim ports As New PortCollection(True)
            For Each p As T In Me
                If p.Visible Then
                    ports.Add(p)
                End If
            Next
            Return ports
        End Function

        ''' <summary>
        ''' Finds the ports that are considered as connected.
        ''' </summary>
        ''' <returns>The <see cref="PortCollection"/> that contains all the ports that are physically connected.</returns>
        ''' <remarks>An input port is considered as connected if the port itself or an exported port (recursively) is connected physically or has a custom default value visible (value different than default).
        ''' An output port is considered as connected if the port itself or en exported port (recursively) is connected physically.</remarks>
        Public Function GetConnectedPorts() As PortCollection
            Dim ports As New PortCollection(True)

            ' Input ports are tested first and Continue For skips the output test, so a port
            ' implementing both interfaces is judged only as an input. Ports that are neither are
            ' never added.
            For Each p As T In Me
                'Check if input port
                Dim inputPort As IInputPort = TryCast(p, IInputPort)
                If inputPort IsNot Nothing Then
                    'Check for physical link or visible default value
                    If inputPort.IsConnectedPhysically Then
                        ports.Add(p)
                    ElseIf inputPort.DefaultValue IsNot Nothing AndAlso inputPort.DefaultValue.IsActive Then
                        ports.Add(p)
                    End If

                    Continue For
                End If

                'Check if output port
                Dim outputPort As IOutputPort = TryCast(p, IOutputPort)
                If outputPort IsNot Nothing Then
                    'Check for physical link
                    If outputPort.IsConnectedPhysically Then
                        ports.Add(p)
                    End If

                    Continue For
                End If
            Next

            Return ports
        End Function

        ''' <summary>
        ''' Gets a name from the port that comes from
        ''' It only handles tag when one is found
        ''' </summary>
        ''' <param name="fromPort">The <see cref="IPort"/> from which to get a name.</param>
        ''' <returns>The generated name in the following format if tag is found TagName.Name</returns>
        ''' <remarks>The name may be altered if a port with the same name already exists.</remarks>
        Public Function GenerateNameFromSourcePort(fromPort As IPort) As String
            Dim name As String

            'Check if we create an exported port.
            If TypeOf fromPort Is ExportedPort AndAlso (Object.ReferenceEquals(fromPort.Block.InputPorts, Me) OrElse Object.ReferenceEquals(fromPort.Block.OutputPorts, Me)) Then
                name = fromPort.Name
            Else
                'Otherwise, it is a simple block.
                name = fromPort.Block.Name
                'Check if it's an incoming tag
                If TypeOf fromPort.Block Is IncomingTag Then
                    'Fill the value with tag name
                    name = CType(fromPort.Block, IncomingTag).TagName
                ElseIf Not String.Equals("Input", fromPort.Name, StringComparison.InvariantCultureIgnoreCase) AndAlso
                    Not String.Equals("Output", fromPort.Name, StringComparison.InvariantCultureIgnoreCase) Then
                    name = String.Concat(name, ".", fromPort.Name)
                End If
            End If

            ' Passed through GetUniquePortName so the result never collides with a name already in
            ' this collection.
            Return GetUniquePortName(name)
        End Function

        ''' <summary>
        ''' Gets a unique port name from the given base.
        ''' </summary>
        ''' <param name="name">The base to use when generating the information.</param>
        ''' <returns>The unique name that does not exist.</returns>
        Public Function GetUniquePortName(name As String) As String
            'Initialize values for uniqueness
            Dim nameWithoutIndex As String = name

            ' -1 means no numeric suffix, so the first candidate tried is the bare name.
            Dim nameIndex As Long = -1
            Dim currentString As String = "0"

            'Check if we are a simple block and if the name already ends with a number
            Dim postfixSearchResult As Match = Regex.Match(name, "^(?<Prefix>.*?)(?<Number>\d+)?$")
            If postfixSearchResult.Success AndAlso
                        Not String.IsNullOrEmpty(postfixSearchResult.Groups("Number").Value) Then
                'Found it, now fill the necessary information.
                nameWithoutIndex = postfixSearchResult.Groups("Prefix").Value
                ' A suffix too long for a Long makes CLng throw.
                nameIndex = CLng(postfixSearchResult.Groups("Number").Value)
                ' The zero mask keeps the digit width. "Port007" is returned as is if free, else
                ' "Port008", "Port009"… The mask is only a minimum width, so a taken "Port999"
                ' becomes "Port1000".
                currentString = New String("0"c, postfixSearchResult.Groups("Number").Length)
            End If

            'Initialize values for the loop
            Dim indexedName As String
            Do
                'Increment the value.
                'NOTE: If the name already ends with a number, it won't reuse it. It always geneates a new indexed name.
                indexedName = nameWithoutIndex & If(nameIndex = -1, String.Empty, String.Format("{0:" & currentString & "}", nameIndex))
                nameIndex = If(nameIndex = -1, 1, nameIndex + 1)
            Loop While Me(indexedName) IsNot Nothing

            Return indexedName
        End Function

        ''' <summary>
        ''' Sorts ports by priority, slowest to fastest, and descending of ascending.
        ''' </summary>
        ''' <param name="descending">Indicates wether descending must be used.</param>
        Public Overloads Sub SortByPriority(descending As Boolean)
            ' Descending order is the ascending result reversed, so ports of equal priority also
            ' swap order.
            Me.Sort(AddressOf OnSortPortsByPriority)
            If descending Then
                Me.Reverse()
            End If
        End Sub

        ''' <summary>
        ''' Non-input ports compare equal to everything. Priority 0 sorts after any positive
        ''' priority; otherwise lower comes first. Example: 3, 0, 1 ascending gives 1, 3, 0.
        ''' </summary>
        Private Function OnSortPortsByPriority(leftPort As T, rightPort As T) As Integer
            Dim leftPriority As Integer
            Dim rightPriority As Integer

            If Not TypeOf (leftPort) Is IInputPort Then
                Return 0
            ElseIf Not TypeOf (rightPort) Is IInputPort Then
                Return 0
            End If

            leftPriority = CType(leftPort, IInputPort).Priority
            rightPriority = CType(rightPort, IInputPort).Priority

            If leftPriority = rightPriority Then
                Return 0
            ElseIf leftPriority = 0 And rightPriority > 0 Then
                Return 1
            ElseIf leftPriority > 0 And rightPriority = 0 Then
                Return -1
            ElseIf leftPriority < rightPriority Then
                Return -1
            Else
                Return 1
            End If
        End Function

        ''' <summary>
        ''' Skipped when the collection is unbound or the port has no block.
        ''' </summary>
        Private Sub PortCollection_Inserted(sender As Object, e As PowerListEventArgs(Of T))
            'Check if we don't have name checking
            If Not m_IsUnbound AndAlso e.Element.Block IsNot Nothing Then
                'Notify that we have a new visible port
                e.Element.Block.NotifyPortVisibilityChanged(e.Element, PortVisibilityChange.PortAdded)
            End If
        End Sub

        Private Sub PortCollection_Removed(sender As Object, e As PowerListEventArgs(Of T))
            'Check if we don't have name checking
            If Not m_IsUnbound AndAlso e.Element.Block IsNot Nothing Then
                'Notify that we have a new visible port
                e.Element.Block.NotifyPortVisibilityChanged(e.Element, PortVisibilityChange.PortRemoved)
            End If
        End Sub

#End Region

    End Class


End Namespace
