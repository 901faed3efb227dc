' Models a time-category block bound to one calendar resource, chosen by the integer Index, with
' four numeric outputs. CreateProperties registers Index as a LimitedResourceProperty typed to the
' calendar resource, and IndexProperty, Index, ProgrammaticName and ExtraInformation all read
' through that one property. Both constructors call CreatePorts, while the output formats are set
' only by the parameterless constructor. The private ResourceManagementEnabled flag can be reached
' only through the ISelfResourceManageable interface.
Imports System.Runtime.Serialization
Imports System.Drawing
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Network.Data.Lon

Namespace Shapes.Blocks.ShortStack

    <Serializable()>
    <SinglePlatformRequirement("ShortStack")>
    <ContextualHelp(1124)>
    Public Class ShortStackCalendar
        Inherits Block
        Implements ISelfResourceManageable
        Implements ILimitedResource

        ''' <summary>Specifies whether resource management is enabled for this shape.</summary>
        <NonSerialized()> _
        Private m_ResourceManagementEnabled As Boolean = True

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                ' The specific calendar's own name is used only when the shape belongs to a
                ' document and the index has resolved to a resource; otherwise the generic display
                ' name of the calendar resource type is shown.
                If MyBase.Document IsNot Nothing AndAlso Me.IndexProperty.Resource IsNot Nothing Then
                    Return (CType(Me.IndexProperty.Resource, ShortStackCalendarResource).GetDefaultNameToDisplay())
                Else
                    Return (ResourceManager.GetResourceDisplayName(GetType(ShortStackCalendarResource)))
                End If
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return (Shape.GetBlockImage("Scheduler"))
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return (BlockCategory.Time)
            End Get
        End Property

        ''' <summary>
        ''' Gets/Sets whether resource management is enabled for this shape.
        ''' </summary>
        Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return Me.m_ResourceManagementEnabled
            End Get
            Set(ByVal value As Boolean)
                Me.m_ResourceManagementEnabled = value
            End Set
        End Property

        <Description("The index of the calendar."), _
        DCCategory("General_CategoryAttribute_Design"), DefaultValue(0)> _
        Public Property Index() As Integer Implements ILimitedResource.Index
            Get
                ' The stored property value is an object and is converted to Integer here; the
                ' resolved resource is read back separately through IndexProperty.Resource.
                Return CType(Me.IndexProperty.Value, Integer)
            End Get
            Set(ByVal value As Integer)
                Me.IndexProperty.Value = value
            End Set
        End Property

        <Browsable(False)>
        Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                ' Looks up the property added in CreateProperties by its name, so the two "Index"
                ' strings must stay equal or this lookup fails.
                Return CType(Me.Properties("Index"), LimitedResourceProperty)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property ResourceType() As Type Implements ILimitedResource.ResourceType
            Get
                ' Reports the same resource type that CreateProperties passes to the Index
                ' property, so both describe one kind of resource.
                Return GetType(ShortStackCalendarResource)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property CurrentStateOutput() As OutputPort
            Get
                ' Ports are found by name, so each string used by these accessors must match one
                ' given in CreatePorts.
                Return CType(Me.OutputPorts("CurrentState"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property NextStateOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("NextState"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property TimeToNextStateOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("TimeToNextState"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property NumberOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Number"), OutputPort)
            End Get
        End Property

        Public Overrides ReadOnly Property ExtraInformation() As String
            Get
                ' Returns the resolved calendar's type name, or an empty string when no resource
                ' has been resolved or the resource has no type.
                If Me.IndexProperty.Resource IsNot Nothing Then
                    Dim calendar As ShortStackCalendarResource = DirectCast(Me.IndexProperty.Resource, ShortStackCalendarResource)
                    If calendar.Type IsNot Nothing Then
                        Return calendar.Type.TypeName
                    End If
                End If

                Return String.Empty
            End Get
        End Property

        Public Sub New()
            MyBase.New()
            CreatePorts()

            ' Fixed drawing width, the same as the schedule block.
            MyBase.Width = 156

            ' Current and next state are shown as Boolean values, and the time to the next state
            ' is shown in days.
            Me.CurrentStateOutput.Format = New BooleanFormat()
            Me.NextStateOutput.Format = New BooleanFormat()
            Me.TimeToNextStateOutput.Format = New EngineeringUnitsFormat(Braretix.Network.Data.Units.EngineeringUnits.Days)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            ' Ports are recreated after the base constructor has restored the serialized data; the
            ' formats assigned in the other constructor are not reapplied here.
            CreatePorts()
        End Sub

        ''' <summary>
        ''' Override this method to create this shape's properties.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            MyBase.Properties.Add(New LimitedResourceProperty("Index", GetType(ShortStackCalendarResource)))
        End Sub

        Private Sub CreatePorts()
            Me.OutputPorts.Add(New OutputPort(Me, "CurrentState", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "NextState", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "TimeToNextState", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))

            ' Number is created but hidden, and CurrentState is marked as the primary output.
            Me.NumberOutput.Visible = False
            Me.CurrentStateOutput.SetIsPrimary(True)
        End Sub

        Public Overrides Function Clone() As Shape
            ' The fresh instance builds its own ports in its constructor; CopyShapeProperties then
            ' carries the property values, including Index, onto it.
            Dim block As ShortStackCalendar = New ShortStackCalendar
            MyBase.CopyShapeProperties(block)
            Return block
        End Function

    End Class

End Namespace
