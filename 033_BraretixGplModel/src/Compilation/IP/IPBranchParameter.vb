' Supplies a branch operand whose value is the target instruction's address, read by casting the
' inherited Instruction to IPInstruction, with a fixed encoded size of 4 bytes.
Imports Braretix.Gpl.Model.Compilation.StackBased

Namespace Compilation.IP

  Public Class IPBranchParameter

    Inherits BranchParameter

#Region "Public Properties"

    ''' <inheritdoc/>
    Public Overrides ReadOnly Property Value As Double
      Get
        Dim instr As IPInstruction = CType(Instruction, IPInstruction)

        Return instr.Address
      End Get
    End Property

    ''' <inheritdoc/>
    Public Overrides ReadOnly Property Size As Integer
      Get
        ' Matches IPInstruction.IPAddressSize.
        Return 4
      End Get
    End Property

#End Region

#Region "Public Constructors"

    Public Sub New(instruction As Instruction)
      MyBase.New(instruction)
    End Sub

#End Region

  End Class

End Namespace
