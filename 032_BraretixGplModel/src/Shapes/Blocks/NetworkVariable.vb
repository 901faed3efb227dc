Imports System.ComponentModel
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Model.Configuration

Namespace Shapes.Blocks

    ''' <summary>
    ''' Network variable base class.
    ''' We don't have a block attribute for this class because it's abstract
    ''' and will act as a base class to NetworkVariableOutput
    ''' and NetworkVariableInput.
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    <SinglePlatformRequirement("Lon")> _
    Public MustInherit Class NetworkVariable
        Inherits CompositeBlock
        Implements ISelfResourceManageable
        Implements ILimitedResource

#Region "Private Fields"

        ''' <summary>
        ''' Used to disable automatic resource management
        ''' </summary>
        ''' <remarks></remarks>
        <NonSerialized()> _
        Private m_ResourceManagementEnabled As Boolean = True
#End Region

#Region "Public Properties"

        ''' <summary>
        ''' Derived classes return the property created in their CreateProperties. Index and the
        ''' ILimitedResource members read through it, so it must exist before Index is used.
        ''' </summary>
        Public MustOverride ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty

        ''' <summary>
        ''' The requested index property of the block.
        ''' Maps on the IndexProperty
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Browsable(False)> _
        Public Property Index() As Integer Implements ILimitedResource.Index
            Get
                ' In Visual Basic, CInt of a Nothing value gives 0.
                Return CInt(Me.IndexProperty.Value)
            End Get
            Set(ByVal Value As Integer)
                Me.IndexProperty.Value = Value
            End Set
        End Property

#End Region

#Region "Methods"
        ''' <summary>
        ''' The type of resource represented
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Browsable(False)> _
        Public MustOverride ReadOnly Property ResourceType As Type Implements ILimitedResource.ResourceType

        'Disable automatic resource management
        Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                ' Private, so it is reachable only through an ISelfResourceManageable cast, as the
                ' CreateBlocks methods do. The flag is not serialized, and each new instance
                ' starts at True.
                Return Me.m_ResourceManagementEnabled
            End Get

            Set(ByVal value As Boolean)
                Me.m_ResourceManagementEnabled = value
            End Set
        End Property
#End Region

#Region "Constructors"
        Public Sub New()
            MyBase.New()
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            ' Derived classes call this and then rebuild their internal blocks themselves.
            MyBase.New(info, context)
        End Sub

#End Region

    End Class

End Namespace
