#Region " Imports "

Imports Braretix.Shared.Serialization
Imports System.Runtime.Serialization
Imports System.ComponentModel

#End Region

Namespace Shapes.Blocks

    ''' <summary>
    ''' Represents a port.
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    Public MustInherit Class Port
        Inherits SerializableObject
        Implements IPort, IComponent, ICloneable

#Region " Fields "

        ''' <summary>
        ''' The serialized state is block, name, type, configured visibility and MustBeConnected.
        ''' The primary flag, ProgramOnly, site and format are NonSerialized.
        ''' </summary>
        <XmlElementName("Blk")>
        Private m_Block As Block
        <XmlElementName("Name")>
        Private m_Name As String
        <XmlElementName("Type")>
        Private m_Type As PortType
        <XmlElementName("Vis")> _
        Private m_Visible As Boolean = True
        <XmlElementName("MBC")>
        Private m_MustBeConnected As Boolean
        <NonSerialized()>
        Private m_IsPrimary As Boolean
        <NonSerialized()>
        Private m_ProgramOnly As Boolean
        <NonSerialized()>
        Private m_Site As PortSite
        <NonSerialized()>
        Private m_Format As PortFormat

#End Region

#Region " Events "

        Public Event PropertyChanged As INotifyPropertyChanged.PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        Private Event Disposed As EventHandler Implements IComponent.Disposed

#End Region

#Region " Properties "

        ''' <summary>
        ''' Gets the port parent.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <Browsable(False)>
        Public ReadOnly Property Block As Block Implements IPort.Block
            Get
                Return m_Block
            End Get
        End Property

        ''' <summary>
        ''' Gets the name of the port.
        ''' </summary>
        ''' <value>The name of the port.</value>
        Public Overridable ReadOnly Property Name As String Implements IPort.Name
            Get
                Return m_Name
            End Get
        End Property

        ''' <summary>
        ''' Gets the name of the port with the sector name if any.
        ''' </summary>
        ''' <value>The name of the port including the sector name if any.</value>
        ''' <remarks></remarks>
        <Browsable(False)>
        Public Overridable ReadOnly Property DisplayName As String Implements IPort.DisplayName
            Get
                ' Lookup order: the block's IPortCustomDisplayNameProvider, then the resource key
                ' "<block type full name>.<port name>", then Name.
                Dim result As String
                Dim customDisplayName As String = String.Empty
                'First check if the block has a custom name
                If Me.Block IsNot Nothing Then
                    If TypeOf Me.Block Is IPortCustomDisplayNameProvider Then
                        customDisplayName = CType(Me.Block, IPortCustomDisplayNameProvider).GetPortCustomDisplayName(Me)
                    End If

                    'Now check if this specific port was customized
                    If String.IsNullOrEmpty(customDisplayName) Then
                        customDisplayName = My.Resources.ShapeNames.ResourceManager.GetString($"{Me.Block.GetType.FullName}.{Name}")
                    End If
                End If

                'Check if we have found something
                If Not String.IsNullOrEmpty(customDisplayName) Then
                    ' Dots are replaced only in custom names: "Speed.Max" becomes "Speed_Max",
                    ' while a plain Name such as "Add1.Result" keeps its dot.
                    result = customDisplayName.Replace(".", "_")
                Else
                    result = Name
                End If

                Return result
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the visibility status of the port.
        ''' </summary>
        ''' <value>True if the port is visible, False otherwise.</value>
        ''' <remarks></remarks>
        <Browsable(False)>
        Public Property Visible As Boolean Implements IPort.Visible
            Get
                ' Effective visibility: external connections force True, otherwise ProgramOnly
                ' forces False, otherwise the configured value applies.
                If HasExternalConnections() Then
                    Return True
                ElseIf ProgramOnly Then
                    Return False
                Else
                    Return m_Visible
                End If
            End Get
            Set(ByVal value As Boolean)
                ' AndAlso binds tighter than OrElse, so showing is always accepted. Hiding is
                ' accepted only for a port that is not required and has no external connections;
                ' otherwise the assignment is silently ignored.
                If value OrElse Not [MustBeConnected] AndAlso Not HasExternalConnections() Then
                    ' Compared against the stored flag, not the effective one. A change needs a
                    ' non-Nothing Block for the notification.
                    If m_Visible <> value Then
                        Dim oldvalue As Boolean = m_Visible
                        m_Visible = value
                        OnPropertyChanged(New PropertyChangedEventArgs(Me, "Visible", oldvalue, m_Visible))

                        Block.NotifyPortVisibilityChanged(Me, CType(IIf(m_Visible, PortVisibilityChange.PortShown, PortVisibilityChange.PortHidden), PortVisibilityChange))
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets The visibility status of the port without apport external connections.
        ''' </summary>
        ''' <value>True if the port is visible, False otherwise.</value>
        ''' <remarks></remarks>
        <Browsable(False)>
        Public ReadOnly Property ConfiguredVisibility As Boolean Implements IPort.ConfiguredVisibility
            Get
                ' The stored flag, unaffected by connections or ProgramOnly.
                Return m_Visible
            End Get
        End Property

        ''' <summary>
        ''' Gets whether the port must be connected or not.
        ''' </summary>
        ''' <value>True if the port MUST be connected, False otherwise.</value>
        ''' <remarks></remarks>
        <Browsable(False), DefaultValue(True), DCDescription("Port_MustBeConnected_DescriptionAttribute")>
        Public Overridable ReadOnly Property MustBeConnected As Boolean Implements IPort.MustBeConnected
            Get
                Return m_MustBeConnected
            End Get
        End Property

        ''' <summary>
        ''' Gets the type of data handled by the port.
        ''' </summary>
        ''' <value>A value of <see cref="PortType"></see> that represents the data type handled by the port.</value>
        ''' <remarks></remarks>
        <Browsable(False)>
        Public Overridable ReadOnly Property Type As PortType Implements IPort.Type
            Get
                Return m_Type
            End Get
        End Property

        ''' <summary>
        ''' Gets the information wether this shall only be used in program.
        ''' </summary>
        ''' <returns>True if this is a program only port, False otherwise.</returns>
        <Browsable(False)>
        Public ReadOnly Property ProgramOnly As Boolean Implements IPort.ProgramOnly
            Get
                Return m_ProgramOnly
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the port format.
        ''' </summary>
        ''' <value>The port format.</value>
        <Browsable(False)>
        Public Overridable Property Format As PortFormat Implements IPort.Format
            Get
                Return m_Format
            End Get
            Set(value As PortFormat)
                If m_Format IsNot value Then
                    ' Formats are compared by reference, so assigning an equal but distinct
                    ' PortFormat still notifies. The old value is captured before the overwrite so
                    ' both notifications get it.
                    Dim pce As New PropertyChangedEventArgs(Me, "Format", m_Format, value)
                    m_Format = value
                    OnPropertyChanged(pce)
                    Block.NotifyPortFormatChanged(Me, CType(pce.OldValue, PortFormat), CType(pce.NewValue, PortFormat))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the component site.
        ''' </summary>
        ''' <value>Unused.</value>
        ''' <remarks></remarks>
        <Browsable(False)>
        Private Property ISite As ISite Implements System.ComponentModel.IComponent.Site
            Get
                If m_Site Is Nothing Then
                    ' Created lazily; assigned sites are ignored.
                    m_Site = New PortSite(Me)
                End If

                Return m_Site
            End Get
            Set(value As ISite)
                'No code
            End Set
        End Property

        ''' <summary>
        ''' Indicates wether it is the primary port.
        ''' </summary>
        ''' <value>True if it is the primary port, False orherwise.</value>
        <Browsable(False)>
        Public ReadOnly Property IsPrimary As Boolean Implements IPort.IsPrimary
            Get
                Return m_IsPrimary
            End Get
        End Property

        'Used for code inheritance same name property
        <Browsable(False)> MustOverride ReadOnly Property Configuration As PortConfiguration Implements IPort.Configuration

        ''' <summary>
        ''' No port carries a device point id, so callers find the point by the port's name.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property DisambiguationIndex As Integer Implements IPort.DisambiguationIndex
            Get
                Return -1
            End Get
        End Property

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Initializes a new instance of <see cref="Port"></see> and specifies the port's
        ''' various informations.
        ''' </summary>
        ''' <param name="block">The port's parent <see cref="Block"></see>.</param>
        ''' <param name="name">The port's name.</param>
        ''' <param name="type">The type of value handled by the port.</param>
        ''' <param name="mustBeconnected">Wether the port must be connected or not.</param>
        ''' <remarks></remarks>
        Protected Sub New(block As Block, name As String, type As PortType, mustBeconnected As Boolean)
            MyBase.New()

            ' Block may be Nothing, as Clone passes.
            m_Block = block
            m_Name = name
            m_MustBeConnected = mustBeconnected
            m_Type = type
        End Sub

        ''' <summary>
        ''' Initializes a new instance of <see cref="Port"></see> and specifies the port's
        ''' various informations.
        ''' </summary>
        ''' <param name="info">The serialization information to deserialize with.</param>
        ''' <param name="context">The streaming contect ot deserialize with.</param>
        ''' <remarks></remarks>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Methods "

        Public MustOverride Function HasExternalConnections() As Boolean

        Public MustOverride Function CopyTo(block As Block) As IPort Implements IPort.CopyTo

        Public MustOverride Function Clone() As IPort Implements IPort.Clone

        Public MustOverride Function HasConfiguration() As Boolean Implements IPort.HasConfiguration

        Private Sub Dispose() Implements IDisposable.Dispose
            'Needed for code reuse
        End Sub

        Protected Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
            RaiseEvent PropertyChanged(Me, e)
        End Sub

        ''' <summary>
        ''' Changes the port's name.
        ''' </summary>
        ''' <param name="name">The new name of the port.</param>
        ''' <remarks></remarks>
        Public Sub SetName(ByVal name As String)
            ' A Nothing name throws on Trim. No uniqueness check is made, and the event is raised
            ' even when the name is unchanged.
            Dim pce As New PropertyChangedEventArgs(Me, "Name", m_Name, name.Trim)
            m_Name = name.Trim
            OnPropertyChanged(pce)
        End Sub

        ''' <summary>
        ''' Sets the information wether this shall only be used in program.
        ''' </summary>
        ''' <param name="value">True if this is a program only port, False otherwise.</param>
        Public Sub SetProgramOnly(value As Boolean)
            If m_ProgramOnly <> value Then
                Dim oldvalue As Boolean = m_ProgramOnly
                m_ProgramOnly = value
                OnPropertyChanged(New PropertyChangedEventArgs(Me, "ProgramOnly", oldvalue, m_ProgramOnly))

                ' Shown only when configured visible and not program-only; external connections
                ' are not taken into account, unlike in Visible. Requires a Block.
                Dim change As PortVisibilityChange = CType(IIf(m_Visible AndAlso m_ProgramOnly = False,
                                                               PortVisibilityChange.PortShown, PortVisibilityChange.PortHidden), PortVisibilityChange)
                Block.NotifyPortVisibilityChanged(Me, change)
            End If
        End Sub

        Friend Sub SetMustBeConnected(ByVal mustBeConnected As Boolean)
            ' Raises no PropertyChanged and no block notification.
            m_MustBeConnected = mustBeConnected
        End Sub

        ''' <summary>
        ''' Sets whether the port is the primary port.
        ''' </summary>
        ''' <param name="primary">Whether the port is the primary one.</param>
        Public Sub SetIsPrimary(primary As Boolean)
            m_IsPrimary = primary
        End Sub

        ''' <summary>
        ''' Changes the type of value accepted by the port.
        ''' </summary>
        ''' <param name="type">The new type of value handled by the port.</param>
        ''' <remarks></remarks>
        Protected Sub ChangeType(type As PortType)
            m_Type = type
        End Sub

        ''' <summary>
        ''' Sets visibility directly.
        ''' </summary>
        ''' <param name="visible">The new value.</param>
        Friend Sub FastSetVisible(visible As Boolean)
            ' No event and no block notification; link deserialization uses this to restore
            ' visibility quietly.
            m_Visible = visible
        End Sub

        'Interface implementation
        Private Function CloneReturnObject() As Object Implements ICloneable.Clone
            Return Clone()
        End Function

        'Maybe usefull for override, intended.
        Friend Overridable Sub SetBlock(block As Block)
            ' Replaces only the reference; the port is not moved between block collections.
            m_Block = block
        End Sub

#End Region

    End Class

End Namespace
