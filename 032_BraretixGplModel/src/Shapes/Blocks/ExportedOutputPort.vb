' Represents an output port whose value comes from a link found in the owning block's
' IncomingLinks. When the owner is a UserCustomizable CompositeBlock, the port copies the format
' of that link's source port. Links are found by scanning the owner's IncomingLinks and
' OutgoingLinks, not stored on the port. AddEventHandlers and RemoveEventHandlers attach and
' detach subscriptions on the block's link list and on the source block's PortFormatChanged.
' SetBlock and Remove detach while the old block is still set, and deserialization reattaches only
' after the whole graph is rebuilt. Setting Format here also pushes it to the source port.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization

Namespace Shapes.Blocks

   <Serializable>
   Public Class ExportedOutputPort
      Inherits ExportedPort

      ''' <summary>
      ''' Subscribes only for a CompositeBlock marked UserCustomizable; any other owner gets no
      ''' handlers. Link insertions and removals are watched on the block's IncomingLinks. If a link
      ''' already reaches this port, its source block's PortFormatChanged is watched too.
      ''' </summary>
      Private Sub AddEventHandlers()
         If Me.Block IsNot Nothing AndAlso TypeOf Me.Block Is CompositeBlock AndAlso CType(Me.Block, CompositeBlock).UserCustomizable Then
            AddHandler Me.Block.IncomingLinks.Inserted, AddressOf OnBlockIncomingLinkCreated
            AddHandler Me.Block.IncomingLinks.Removed, AddressOf OnBlockIncomingLinkRemoved
            Dim incomingLink As Link = Me.GetIncomingLink()
            If incomingLink IsNot Nothing Then
               AddHandler incomingLink.FromPort.Block.PortFormatChanged, AddressOf OnIncomingBlockPortFormatChanged
            End If
         End If
      End Sub

      ''' <summary>
      ''' Must run while Me.Block is still the block the handlers were attached to, because it
      ''' reaches the link list and the incoming link through Me.Block.
      ''' </summary>
      Private Sub RemoveEventHandlers()
         If Me.Block IsNot Nothing AndAlso TypeOf Me.Block Is CompositeBlock AndAlso CType(Me.Block, CompositeBlock).UserCustomizable Then
            Dim incomingLink As Link = Me.GetIncomingLink()
            If incomingLink IsNot Nothing Then
               RemoveHandler incomingLink.FromPort.Block.PortFormatChanged, AddressOf OnIncomingBlockPortFormatChanged
            End If
            RemoveHandler Me.Block.IncomingLinks.Inserted, AddressOf OnBlockIncomingLinkCreated
            RemoveHandler Me.Block.IncomingLinks.Removed, AddressOf OnBlockIncomingLinkRemoved
         End If
      End Sub

      ''' <summary>
      ''' Runs once the whole deserialization finishes, through the callback registered in the
      ''' serialization constructor. By then the block's links exist, so handlers can be attached
      ''' and the format pulled from the current source port.
      ''' </summary>
      Protected Sub OnDeserializationProcessCompleted(ByVal context As Braretix.Shared.Serialization.DeserializationStreamingContext)
         Me.AddEventHandlers()
         Dim incomingLink As Link = Me.GetIncomingLink()
         If incomingLink IsNot Nothing Then
            Me.SetFormatFromIncomingBlockPortFormat(incomingLink.FromPort)
         End If
      End Sub

      ''' <summary>
      ''' Created on first read of Configuration and never serialized, so a deserialized port starts
      ''' without one; HasConfiguration tests this field so that checking does not create it.
      ''' </summary>
      <NonSerialized>
      Private m_Configuration As OutputPortConfiguration
      Public Overrides ReadOnly Property Configuration As PortConfiguration
         Get
            If m_Configuration Is Nothing Then
               m_Configuration = New OutputPortConfiguration(Me)
            End If
            Return m_Configuration
         End Get
      End Property

      <Braretix.Shared.Serialization.XmlElementNameAttribute("Pri")>
      Private m_Priority As Integer = 0
      ''' <summary>
      ''' No setter here, so the value stays 0 unless deserialization fills the field stored under
      ''' the element name Pri.
      ''' </summary>
      Public Overrides ReadOnly Property Priority As Integer
         Get
            Return m_Priority
         End Get
      End Property

      <Braretix.Shared.Serialization.XmlElementNameAttribute("IV")>
      Private m_InitialValue As Double
      Public Overrides Property InitialValue As Double
         Get
            Return m_InitialValue
         End Get
         Set(value As Double)
            ' Raises PropertyChanged with old and new values only on a real change; assigning the
            ' current value does nothing.
            If m_InitialValue <> value Then
               Dim oldValue As Double = m_InitialValue
               m_InitialValue = value
               Me.OnPropertyChanged(New PropertyChangedEventArgs(Me, "InitialValue", oldValue, Me.m_InitialValue))
            End If
         End Set
      End Property

      Public Sub New(ByVal block As Block, ByVal name As String, ByVal type As PortType)
         MyBase.New(block, name, type)
         AddEventHandlers()
      End Sub

      ''' <summary>
      ''' Builds a numeric port named ExportedOutputPort with no block, so no handlers are attached.
      ''' </summary>
      <EditorBrowsable(EditorBrowsableState.Never)>
      Public Sub New()
         MyBase.New(Nothing, "ExportedOutputPort", PortType.Numeric)
      End Sub

      Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
         MyBase.New(info, context)
         ' Only a DeserializationStreamingContext gets the callback; with any other context the
         ' handlers are not re-attached after deserialization.
         If TypeOf context.Context Is Braretix.Shared.Serialization.DeserializationStreamingContext Then
            CType(context.Context, Braretix.Shared.Serialization.DeserializationStreamingContext).RegisterDeserializationProcessCompletedCallback(New Action(Of Braretix.Shared.Serialization.DeserializationStreamingContext)(AddressOf OnDeserializationProcessCompleted))
         End If
      End Sub

      ''' <summary>
      ''' Collects every link in the owner's OutgoingLinks that starts at this exact instance; with
      ''' no block the result is empty.
      ''' </summary>
      Public Overrides Function GetOutgoingLinks() As LinkCollection
         Dim res As New LinkCollection()
         If Me.Block IsNot Nothing Then
            For Each outgoingLink As Link In Me.Block.OutgoingLinks
               If Object.ReferenceEquals(outgoingLink.FromPort, Me) Then
                  res.Add(outgoingLink)
               End If
            Next
         End If
         Return res
      End Function

      ''' <summary>
      ''' Returns the first link in the owner's IncomingLinks whose ToPort is this instance, or
      ''' Nothing; other members treat that link as the port's only source.
      ''' </summary>
      Public Overrides Function GetIncomingLink() As Link
         If Me.Block IsNot Nothing Then
            For Each candidateLink As Link In Me.Block.IncomingLinks
               If Object.ReferenceEquals(candidateLink.ToPort, Me) Then
                  Return candidateLink
               End If
            Next
         End If
         Return Nothing
      End Function

      ''' <summary>
      ''' Detach from the old block, switch, then attach to the new one; the reverse order would
      ''' leave handlers on the old block's lists.
      ''' </summary>
      Friend Overrides Sub SetBlock(ByVal block As Block)
         Me.RemoveEventHandlers()
         MyBase.SetBlock(block)
         Me.AddEventHandlers()
      End Sub

      ''' <summary>
      ''' Handlers are detached before the port leaves OutputPorts, while Me.Block still points to
      ''' the owner; a port with no block is left untouched.
      ''' </summary>
      Public Overrides Sub Remove()
         If Me.Block IsNot Nothing Then
            Me.RemoveEventHandlers()
            Me.Block.OutputPorts.Remove(Me)
         End If
      End Sub

      Public Overrides ReadOnly Property MustBeConnected As Boolean
         Get
            If MyBase.MustBeConnected Then
               Return True
            End If
            Return False
         End Get
      End Property

      ''' <summary>
      ''' Follows the incoming link to the port that produces the value. Example: Summation's Output
      ''' is fed by an inner Switch, so that Switch's Output port is returned. A source that is
      ''' itself an ExportedOutputPort is followed further.
      ''' </summary>
      <Browsable(False)>
      Public ReadOnly Property PhysicalConnectionPort As IOutputPort
         Get
            ' An IPermanentOutputs owner, a missing link, or a link starting at a port of the same
            ' block all end the walk at this port.
            If TypeOf Me.Block Is IPermanentOutputs Then
               Return Me
            End If
            Dim incomingLink As Link = Me.GetIncomingLink()
            If incomingLink Is Nothing OrElse Object.ReferenceEquals(incomingLink.FromPort.Block, Me.Block) Then
               Return Me
            End If
            If TypeOf incomingLink.FromPort Is ExportedOutputPort Then
               Return CType(incomingLink.FromPort, ExportedOutputPort).PhysicalConnectionPort
            End If
            Return incomingLink.FromPort
         End Get
      End Property

      Public Overrides Property Format As PortFormat
         Get
            Return MyBase.Format
         End Get
         Set(value As PortFormat)
            ' Compares references, so assigning the same format object does nothing; a new format
            ' is stored and then pushed to the source port of the incoming link.
            If Me.Format IsNot value Then
               MyBase.Format = value
               Dim incomingLink As Link = Me.GetIncomingLink()
               If incomingLink IsNot Nothing Then
                  incomingLink.FromPort.Format = value
               End If
            End If
         End Set
      End Property

      ''' <summary>
      ''' Reading always gives Nothing and assignments are dropped, matching CanUseDefaultValue
      ''' returning False.
      ''' </summary>
      Public Overrides Property DefaultValue As DefaultValueInfo
         Get
            Return Nothing
         End Get
         Set(value As DefaultValueInfo)
         End Set
      End Property

      Public Overrides Function CanUseDefaultValue() As Boolean
         Return False
      End Function

      Public Overrides Function HasExternalConnections() As Boolean
         Return Me.IsConnected()
      End Function

      ''' <summary>
      ''' Only a CompositeBlock can receive the copy. The name is made unique in its OutputPorts,
      ''' and only Bounds are carried over. Any other target gives Nothing.
      ''' </summary>
      Public Overrides Function CopyTo(ByVal block As Block) As IPort
         Dim targetComposite As CompositeBlock = TryCast(block, CompositeBlock)
         If targetComposite IsNot Nothing Then
            Dim newName As String = targetComposite.OutputPorts.GetUniquePortName(Me.Name)
            Dim clonedOutput As ExportedOutputPort = targetComposite.CreateExportedOutput(newName, Me.Type)
            clonedOutput.Bounds = Me.Bounds
            Return clonedOutput
         End If
         Return Nothing
      End Function

      ''' <summary>
      ''' Builds a copy with no block, so it has no handlers; the format is cloned rather than
      ''' shared and the bounds get a new Rectangle.
      ''' </summary>
      Public Overrides Function Clone() As IPort
         Dim res As New ExportedOutputPort(Nothing, Me.Name, Me.Type)
         If Me.Format IsNot Nothing Then
            res.Format = Me.Format.Clone()
         End If
         res.Bounds = New Rectangle(Me.Bounds.Location, Me.Bounds.Size)
         res.SetIsPrimary(Me.IsPrimary)
         res.SetMustBeConnected(Me.MustBeConnected)
         res.SetProgramOnly(Me.ProgramOnly)
         res.Visible = Me.Visible
         Return res
      End Function

      Public Overrides Function HasConfiguration() As Boolean
         Return Me.m_Configuration IsNot Nothing
      End Function

      ''' <summary>
      ''' True only when a different port of the block holds the name; the port's own name, or a
      ''' port with no block, gives False.
      ''' </summary>
      Public Overrides Function IsNameAlreadyInUse(ByVal name As String) As Boolean
         If Me.Block Is Nothing Then
            Return False
         End If
         Dim otherPort As ExportedOutputPort = CType(Me.Block.OutputPorts(name), ExportedOutputPort)
         Return otherPort IsNot Nothing AndAlso Not Object.ReferenceEquals(otherPort, Me)
      End Function

      ''' <summary>
      ''' Reacts only to links ending at this port inside a user-customizable composite: it starts
      ''' watching the source block's format changes and adopts the source format at once.
      ''' </summary>
      Private Sub OnBlockIncomingLinkCreated(sender As Object, e As Braretix.Shared.Collections.PowerListEventArgs(Of Link))
         If Object.ReferenceEquals(e.Element.ToPort, Me) AndAlso TypeOf Me.Block Is CompositeBlock AndAlso CType(Me.Block, CompositeBlock).UserCustomizable Then
            AddHandler e.Element.FromPort.Block.PortFormatChanged, AddressOf OnIncomingBlockPortFormatChanged
            Me.SetFormatFromIncomingBlockPortFormat(e.Element.FromPort)
         End If
      End Sub

      Private Sub OnBlockIncomingLinkRemoved(sender As Object, e As Braretix.Shared.Collections.PowerListEventArgs(Of Link))
         If Object.ReferenceEquals(e.Element.ToPort, Me) AndAlso TypeOf Me.Block Is CompositeBlock AndAlso CType(Me.Block, CompositeBlock).UserCustomizable Then
            RemoveHandler e.Element.FromPort.Block.PortFormatChanged, AddressOf OnIncomingBlockPortFormatChanged
         End If
      End Sub

      ''' <summary>
      ''' Fires for any port of the source block; SetFormatFromIncomingBlockPortFormat discards
      ''' ports other than the current source.
      ''' </summary>
      Private Sub OnIncomingBlockPortFormatChanged(ByVal sender As Object, ByVal e As PortFormatChangedEventArgs)
         Me.SetFormatFromIncomingBlockPortFormat(e.Port)
      End Sub

      ''' <summary>
      ''' Copies only when fromPort is still the source of this port's incoming link and the owner
      ''' is a user-customizable composite; the Format setter then pushes the same object back to
      ''' fromPort.
      ''' </summary>
      Private Sub SetFormatFromIncomingBlockPortFormat(ByVal fromPort As IPort)
         Dim incomingLink As Link = Me.GetIncomingLink()
         If incomingLink IsNot Nothing AndAlso Object.ReferenceEquals(incomingLink.FromPort, fromPort) AndAlso TypeOf Me.Block Is CompositeBlock AndAlso CType(Me.Block, CompositeBlock).UserCustomizable Then
            Me.Format = fromPort.Format
         End If
      End Sub
   End Class

End Namespace
