' Defines a Lon Time-category block that claims one NeuronChipSchedule resource through its Index
' property. It exposes four numeric outputs: CurrentState, NextState, TimeToNextState and Com
' Failure. Only CurrentState starts visible. CurrentState and NextState get an enumeration format
' from DrfEnumerationManager. The block implements ILimitedResource through Index, IndexProperty
' and ResourceType, and ISelfResourceManageable through a non-serialized flag that starts True in
' every constructor.
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix

Namespace Shapes.Blocks

    <Serializable(), ContextualHelp(172), SinglePlatformRequirement("Lon")> Public Class Schedule
        Inherits Block
        Implements ISelfResourceManageable
        Implements ILimitedResource


#Region " Fields "

        ''' <summary>
        ''' This field is not serialized, but its initializer reruns in both constructors, so a
        ''' loaded block starts with management enabled.
        ''' </summary>
        <NonSerialized()> Private m_ResourceManagementEnabled As Boolean = True

#End Region

#Region " Block Base Overrides "

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                If Me.Document IsNot Nothing Then
                    ' Index 0 shows as "Schedule 1". With no document, the number is omitted.
                    Return "Schedule " & (Me.Index + 1)
                Else
                    Return "Schedule"
                End If
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Drawing.Image
            Return GetBlockImage("Scheduler")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Time
            End Get
        End Property

        Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                ' The key "Index" must match the one used in CreateProperties.
                Return CType(Me.Properties("Index"), LimitedResourceProperty)
            End Get
        End Property

        Public Property Index() As Integer Implements ILimitedResource.Index
            Get
                ' CInt turns a Nothing value into 0.
                Return CInt(Me.IndexProperty.Value)
            End Get
            Set(ByVal Value As Integer)
                Me.IndexProperty.Value = Value
            End Set
        End Property

        <System.ComponentModel.Browsable(False)> Public ReadOnly Property ResourceType() As System.Type Implements ILimitedResource.ResourceType
            Get
                ' This must name the same type that CreateProperties passes to the
                ' LimitedResourceProperty.
                Return GetType(NeuronChipSchedule)
            End Get
        End Property

        ''' <summary>
        ''' Current State
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <System.ComponentModel.Browsable(False)> Public ReadOnly Property CurrentStateOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("CurrentState"), OutputPort)
            End Get
        End Property


        ''' <summary>
        ''' Next State
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <System.ComponentModel.Browsable(False)> Public ReadOnly Property NextStateOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("NextState"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Time to Next State
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <System.ComponentModel.Browsable(False)> Public ReadOnly Property TimeToNextStateOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("TimeToNextState"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Com Failure Output
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <System.ComponentModel.Browsable(False)> Public ReadOnly Property ComFailureOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Com Failure"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' The property is private, so it can be reached only through a cast to
        ''' ISelfResourceManageable.
        ''' </summary>
        Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(value As Boolean)
                m_ResourceManagementEnabled = value
            End Set
        End Property


        Public Sub New()
            MyBase.New()
            CreatePorts()
            ' Width 168 is applied to new blocks only. The deserializing constructor does not set
            ' it.
            Me.Width = 168
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            ' Recreates the ports and their formats after the base restores state.
            CreatePorts()
        End Sub

#End Region

#Region " Shape Overrides "

        Protected Overrides Sub CreateProperties()
            Properties.Add(New LimitedResourceProperty("Index", GetType(NeuronChipSchedule)))
        End Sub

        Private Sub CreatePorts()
            OutputPorts.Add(New OutputPort(Me, "CurrentState", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "NextState", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "TimeToNextState", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Com Failure", PortType.Numeric))

            ' The loop starts at 1, hiding NextState, TimeToNextState and Com Failure while
            ' CurrentState, added first, stays shown. The Add order above decides which port is
            ' left visible.
            For i As Integer = 1 To Me.OutputPorts.Count - 1
                Me.OutputPorts(i).Visible = False
            Next

            ' The format comes from the standard-scope enumeration table with an empty program id.
            ' NextState gets its own clone instead of sharing CurrentState's format object.
            Me.CurrentStateOutput.Format = CustomEnumerations.Lon.DrfEnumerationManager.Instance.GetEnumerationFormat(Network.Data.Lon.Drf.FileScope.Standard, Network.Data.Lon.ProgramIdInfo.Empty, 15)
            Me.NextStateOutput.Format = Me.CurrentStateOutput.Format.Clone()
        End Sub

#End Region

#Region " Clone "

        Public Overrides Function Clone() As Shape
            ' The constructor rebuilds the ports and formats. CopyShapeProperties then brings over
            ' Index and the other properties.
            Dim cl As New Schedule()
            CopyShapeProperties(cl)
            Return cl
        End Function

#End Region

    End Class

End Namespace
