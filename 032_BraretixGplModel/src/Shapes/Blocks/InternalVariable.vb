' Defines a numeric variable block whose storage slot is a limited resource chosen through the
' Index property. The block holds only the index; the resource behind it supplies the display
' name, the persistence flag and the persistent value index. Both constructors build the same
' three ports, with Output as primary and Number hidden. When no resource is assigned, the
' persistence members report 0 and False and ignore writes.
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model.Configuration

Namespace Shapes.Blocks
<Serializable()> <SinglePlatformRequirement("advancedplatforms")> _
<ContextualHelp(688)>
Public Class InternalVariable
    Inherits CollapsibleBlock
    Implements ILimitedResource
    Implements IPersistentValue

#Region " Properties and fields "

    <NonSerialized()> Private m_ResourceManagementEnabled As Boolean = True

    ''' <summary>
    ''' With a document and an assigned resource, the resource supplies the name; otherwise the
    ''' generic display name of the resource type is used.
    ''' </summary>
    Public Overrides ReadOnly Property ProgrammaticName As String
        Get
            If Me.Document IsNot Nothing AndAlso Me.IndexProperty.Resource IsNot Nothing Then
                Return CType(Me.IndexProperty.Resource, InternalVariableResource).GetDefaultNameToDisplay()
            Else
                Return ResourceManager.GetResourceDisplayName(GetType(InternalVariableResource))
            End If
        End Get
    End Property

    Protected Overrides Function InternalGetImage() As Image
        Return Shape.GetBlockImage(GetType(InternalVariable).Name & "Numeric")
    End Function

    Public Overrides ReadOnly Property Category As BlockCategory
        Get
            Return BlockCategory.Variable
        End Get
    End Property

    <DCDescription("InternalVariable_Index_DescriptionAttribute"),
     DCCategory("General_CategoryAttribute_Design")>
    Public Property Index() As Integer Implements ILimitedResource.Index
        Get
            Return IndexProperty.Value
        End Get
        Set(ByVal value As Integer)
            IndexProperty.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Entry added by CreateProperties. Index reads and writes its Value, and its Resource is what
    ''' the persistence members cast to InternalVariableResource.
    ''' </summary>
    Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
        Get
            Return Me.Properties("Index")
        End Get
    End Property

    ''' <summary>
    ''' Overridable and read by CreateProperties when the Index property is built, so a subclass
    ''' that overrides it changes which resource kind Index draws from.
    ''' </summary>
    <Browsable(False)>
    Public Overridable ReadOnly Property ResourceType As Type Implements ILimitedResource.ResourceType
        Get
            Return GetType(InternalVariableResource)
        End Get
    End Property
    Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
        Get
            Return m_ResourceManagementEnabled
        End Get
        Set(ByVal value As Boolean)
            m_ResourceManagementEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' These lookups use the port names given in CreatePorts and must stay in step with them.
    ''' </summary>
    <Browsable(False)>
    Public Overridable ReadOnly Property InputInput As InputPort
        Get
            Return Me.InputPorts("Input")
        End Get
    End Property

    <Browsable(False)>
    Public Overridable ReadOnly Property OutputOutput As OutputPort
        Get
            Return Me.OutputPorts("Output")
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property NumberOutput As OutputPort
        Get
            Return Me.OutputPorts("Number")
        End Get
    End Property

#End Region

#Region " IPersistentValue implementation "

    Public ReadOnly Property PersistentValueIndex As Integer Implements IPersistentValue.PersistentValueIndex
        Get
            If Me.IndexProperty.Resource Is Nothing Then
                Return 0
            Else
                Return CType(Me.IndexProperty.Resource, InternalVariableResource).PersistentValueIndex
            End If
        End Get
    End Property

    <Browsable(False)> <DefaultValue(False)> <CompilationTrigger()>
    Public Property Persist() As Boolean Implements IPersistentValue.Persist
        Get
            If Me.IndexProperty.Resource Is Nothing Then
                Return False
            Else
                Dim res As InternalVariableResource = CType(Me.IndexProperty.Resource, InternalVariableResource)
                Return res.Persist.Value
            End If
        End Get
        Set(ByVal value As Boolean)
            ' With no resource the write is dropped silently. The event args capture the old value
            ' before the assignment, and PropertyChanged fires only on a real change, so writing
            ' the current value raises nothing.
            If Me.IndexProperty.Resource IsNot Nothing Then
                Dim res As InternalVariableResource = CType(Me.IndexProperty.Resource, InternalVariableResource)
                If res.Persist.Value <> value Then
                    Dim e As New PropertyChangedEventArgs(Me, "Persist", res.Persist.Value, value)
                    res.Persist.Value = value
                    Me.OnPropertyChanged(e)
                End If
            End If
        End Set
    End Property

#End Region

#Region " Methods "

    Public Sub New()
        MyBase.New()
        CreatePorts()
        ' Only new blocks get width 120; the deserialization constructor does not set it.
        MyBase.Width = 120
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the InternalVariable class.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        CreatePorts()
    End Sub

    Protected Overloads Overrides Sub CreateProperties()
        Me.Properties.Add(New LimitedResourceProperty("Index", Me.ResourceType))
    End Sub

    ''' <summary>
    ''' Create the initial ports and position the block.
    ''' </summary>
    Private Sub CreatePorts()
        Me.InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric))
        Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
        Me.OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))

        Me.OutputOutput.SetIsPrimary(True)
        Me.NumberOutput.Visible = False
    End Sub

    ''' <summary>
    ''' The fresh block already has its ports from the constructor before CopyShapeProperties is
    ''' applied to it.
    ''' </summary>
    Public Overrides Function Clone() As Shape
        Dim blk As New InternalVariable()
        CopyShapeProperties(blk)
        Return blk
    End Function

#End Region

End Class
End Namespace
