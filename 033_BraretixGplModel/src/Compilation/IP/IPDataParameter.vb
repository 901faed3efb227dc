' A data literal fixed at 4 bytes, which IPInstruction.GetParameterBytes writes as a little-endian
' single-precision float.
Imports Braretix.Gpl.Model.Compilation.StackBased

Namespace Compilation.IP

  Public Class IPDataParameter

    Inherits LiteralParameter

#Region "Public Constructors"

    Public Sub New(value As Double)
      MyBase.New(value, 4)
    End Sub

#End Region

  End Class

End Namespace
