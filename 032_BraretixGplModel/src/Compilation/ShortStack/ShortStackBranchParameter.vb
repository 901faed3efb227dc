' Branch target parameter whose value is the destination instruction's Address, read each time
' Value is asked, so it reflects addresses assigned after the branch was built.
Namespace Compilation.ShortStack
    ''' <summary>
    ''' Represents a branch parameter.
    ''' </summary>
    Public Class ShortStackBranchParameter
        Inherits StackBased.BranchParameter

        ''' <inheritdoc/>
        Public Overrides ReadOnly Property Value() As Double
            Get
                Return CType(Me.Instruction, ShortStackInstruction).Address
            End Get
        End Property


        ''' <inheritdoc/>
        Public Overrides ReadOnly Property Size() As Integer
            Get
                ' Always the 4-byte ShortStack address width, whatever the destination.
                Return ShortStackInstruction.ShortStackAddressSize
            End Get
        End Property


        Public Sub New(ByVal instruction As StackBased.Instruction)
            MyBase.New(instruction)
        End Sub

    End Class
End Namespace
