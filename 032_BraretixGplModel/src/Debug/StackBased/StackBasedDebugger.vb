' Supplies debug values for outputs whose value is known without running the program: internal
' constants, and active default values on unconnected exported inputs of user-customizable
' composite blocks. For each one, the derived debugger builds a virtual debug point, and the value
' is fed through ManageDebugValueReceived as if the device had reported it. The ShortStack
' debugger calls RefreshVirtualDebugPoints once, right after its session starts.
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Configuration
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Platforms

Namespace Debug.StackBased
    ''' <summary>
    ''' Base class for <see cref="GPLDebugger"/> types that can target projects executed
    ''' by a stack based interpreter.
    ''' </summary>
    ''' <remarks>
    ''' <para>The following stack based interpreters are currently supported:</para>
    ''' <list type="bullet">
    ''' <item>ShortStack</item>
    ''' </list>
    ''' </remarks>
    Public MustInherit Class StackBasedDebugger
        Inherits GplDebugger

        Public Overrides Sub RefreshVirtualDebugPoints()
            RefreshVirtualDebugPointsForConstants()
            RefreshVirtualDebugPointsForDefaultValues()
        End Sub

        Protected Overridable Sub RefreshVirtualDebugPointsForConstants()
            For Each ic As InternalConstant In Project.GetShapesOfType(GetType(InternalConstant))
                ' Each constant is reported on its first output port, using its SingleValue.
                ManageDebugValueReceived(CreateVirtualDebugPoint(ic, ic.OutputPorts(0)), ic.SingleValue)
            Next
        End Sub

        Protected Overridable Sub RefreshVirtualDebugPointsForDefaultValues()
            For Each cb As CompositeBlock In Project.GetShapesOfType(GetType(CompositeBlock))
                If cb.UserCustomizable Then
                    For Each ip As IInputPort In cb.InputPorts
                        Dim eip As ExportedInputPort = TryCast(ip, ExportedInputPort)
                        ' A port wired as an input is skipped because its value comes from the
                        ' connection. Ports with no default, or with an inactive default, are
                        ' skipped too.
                        If eip IsNot Nothing AndAlso eip.DefaultValue IsNot Nothing AndAlso eip.DefaultValue.IsActive AndAlso Not eip.IsConnectedAsInput Then
                            ManageDebugValueReceived(CreateVirtualDebugPoint(cb, eip), eip.DefaultValue.Value)
                        End If
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' The point is not tied to any device instruction. The ShortStack version passes Nothing
        ''' for the instruction and marks the point static.
        ''' </summary>
        Protected MustOverride Function CreateVirtualDebugPoint(ByVal block As Block, ByVal output As IOutputPort) As DebugPoint


#Region " Construction/Destruction "

        Protected Sub New(ByVal platform As Platform, ByVal synchronizingObject As ISynchronizeInvoke)
            MyBase.New(platform, synchronizingObject)
        End Sub

#End Region

    End Class
End Namespace
