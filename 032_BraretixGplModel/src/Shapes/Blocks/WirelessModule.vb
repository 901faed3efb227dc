' Models a composite block whose exported numeric outputs are rebuilt from a list of
' WirelessInputInfo entries, each wired from its own inner WirelessInput block. It has no fixed
' inputs, and its constructor creates no content, so outputs exist only after BuildContent,
' SetObjectData or Clone. Output port names are persisted as one "¤"-delimited string and
' recreated in SetObjectData. A port visibility string, read after deserialization or taken at
' Clone, is applied once by the next BuildContent. A BlockState taken before BuildContent clears
' the block is restored after the rebuild.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.NeuronChip

Namespace Shapes.Blocks
    <Serializable(), SinglePlatformRequirement("Lon"), SinglePlatformRequirement("Wireless"), ContextualHelp(139)> Public Class WirelessModule
        Inherits CompositeBlock
        Implements ISelfResourceManageable

#Region " Members "

        ''' <summary>
        ''' Starts as True and is reachable only through the privately implemented
        ''' ISelfResourceManageable property.
        ''' </summary>
        <NonSerialized()> _
        Private m_ResourceManagementEnabled As Boolean = True

        ''' <summary>
        ''' Pending visibility string, set from "OPV" or by Clone, and cleared by BuildContent after
        ''' it is applied.
        ''' </summary>
        <NonSerialized()>
        Private m_OutputPortsVisibility As String

#End Region

#Region " Shape Overrides "

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                ' With no document or a negative Index, such as -1, the bare name is shown; Index
                ' 0 gives "Wireless Module 1".
                If (Document IsNot Nothing) AndAlso (Me.Index >= 0) Then
                    Return "Wireless Module " & CStr(Me.Index + 1)
                Else
                    Return "Wireless Module"
                End If
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shape.GetBlockImage("WirelessModule")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Wireless
            End Get
        End Property
#End Region

#Region " Properties "

        <Browsable(False)>
        Public ReadOnly Property IndexProperty() As LimitedResourceProperty
            Get
                Return CType(Me.Properties("Index"), LimitedResourceProperty)
            End Get
        End Property

        <Browsable(False)>
        Public Property Index() As Integer
            Get
                Return CInt(IndexProperty.Value)
            End Get
            Set(ByVal value As Integer)
                Me.IndexProperty.Value = value
            End Set
        End Property

#End Region

#Region " Interface Implementations "

        Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return Me.m_ResourceManagementEnabled
            End Get
            Set(ByVal value As Boolean)
                Me.m_ResourceManagementEnabled = value
            End Set
        End Property

#End Region

#Region " Constructors "

        Public Sub New()
            Me.Width = 120
        End Sub

#End Region

#Region " Serialization "

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Shape Description "

        Protected Overrides Sub CreateProperties()
            Properties.Add(New LimitedResourceProperty("Index", GetType(NeuronChipWirelessModuleResource)))
            ' Index is a limited resource from NeuronChipWirelessModuleResource with automatic
            ' assignment off, and custom block copy is allowed.
            IndexProperty.AutoAssign = False
            IndexProperty.AllowCustomBlockCopy = True
        End Sub

#End Region

#Region " Methods "

        Public Sub BuildContent(ByVal inputs As List(Of WirelessInputInfo))
            ' The state is captured before the block is cleared, so Restore at the end can reapply
            ' it to the rebuilt content.
            Dim shapeState = New BlockState(Me)
            Me.Shapes.Clear()
            Me.OutputPorts.Clear()
            Dim y = 100

            ' Entry i (counting from 0) gets its exported output at (500, 100 + 60i) and its
            ' WirelessInput at x 200, 20 units higher; for the second entry that is y 160 and y
            ' 140.
            For Each input As WirelessInputInfo In inputs
                Dim exportedInput = Me.CreateExportedOutput(input.InputName, PortType.Numeric, New Point(500, y))
                Dim wirelessInput = New WirelessInput()
                wirelessInput.Index = input.InputIndex
                wirelessInput.Name = input.InputName
                wirelessInput.InputType = input.InputType
                wirelessInput.Location = New Point(200, y - 20)
                Me.Shapes.Add(wirelessInput)

                ' Override and Pulse inputs drive the exported output from the inner block's
                ' Override port, and all other types from its Output port.
                If input.InputType = WirelessModuleInputType.Override Or input.InputType = WirelessModuleInputType.Pulse Then
                    Dim linkCreateDeleteOperationContext = Block.CreateLink(wirelessInput.OverrideOutput, exportedInput)
                Else
                    Dim linkCreateDeleteOperationContext = Block.CreateLink(wirelessInput.OutOutput, exportedInput)
                End If

                y += 60
            Next

            shapeState.Restore(Me)

            ' Applied only after the ports are rebuilt and state restored, then cleared so later
            ' rebuilds do not reapply it.
            If Not String.IsNullOrEmpty(m_OutputPortsVisibility) Then
                ApplyVisibilityStringToPorts(m_OutputPortsVisibility, False)
                m_OutputPortsVisibility = Nothing
            End If
        End Sub

        ''' <summary>
        ''' The copy gets the source's visibility string and output names but no inner WirelessInput
        ''' blocks or links; its visibility is applied at its first BuildContent.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim wirelessModuleBlock = New WirelessModule()
            wirelessModuleBlock.m_OutputPortsVisibility = Me.GetPortVisibilityString(False)
            wirelessModuleBlock.CreateTemporaryOutputsFromModule(Me)
            Me.CopyShapeProperties(wirelessModuleBlock)
            Return wirelessModuleBlock
        End Function

        ''' <summary>
        ''' Names are joined with a trailing "¤": ports "A" and "B" give "A¤B¤", and no ports give
        ''' an empty string.
        ''' </summary>
        Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)
            Dim outputs = String.Empty

            For Each outputPort As IOutputPort In Me.OutputPorts
                outputs &= outputPort.Name & "¤"
            Next

            info.AddValue("Outputs", outputs)
        End Sub

        ''' <summary>
        ''' Outputs are recreated by name, as numeric ports without inner blocks, before the base
        ''' class reads its own data; RemoveEmptyEntries drops the empty piece after the trailing
        ''' delimiter.
        ''' </summary>
        Protected Overrides Sub SetObjectData(ByVal info As SerializationInfo)
            Dim outputs = info.GetString("Outputs").Split(New Char() {"¤"c}, StringSplitOptions.RemoveEmptyEntries)

            For Each outputName As String In outputs
                CreateExportedOutput(outputName, PortType.Numeric)
            Next

            MyBase.SetObjectData(info)
        End Sub

        Protected Overrides Sub OnAfterDeserialization(ByVal info As SerializationInfo)
            ' GetString throws when "OPV" is absent, so the empty catch lets a stream without a
            ' visibility string load with none.
            Try
                m_OutputPortsVisibility = info.GetString("OPV")
            Catch ex As Exception
            End Try

            MyBase.OnAfterDeserialization(info)
        End Sub

        ''' <summary>
        ''' Copies port names only, as numeric exported outputs, without the inner blocks behind
        ''' them.
        ''' </summary>
        Private Sub CreateTemporaryOutputsFromModule(ByVal wirelessModule As WirelessModule)

            For Each outputPort As IOutputPort In wirelessModule.OutputPorts
                Me.CreateExportedOutput(outputPort.Name, PortType.Numeric)
            Next
        End Sub

#End Region

    End Class

End Namespace
