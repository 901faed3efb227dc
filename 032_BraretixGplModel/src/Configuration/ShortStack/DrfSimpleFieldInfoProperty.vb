' Describes the compact 16-bit form of a DRF field entry, where Repeat, ScaleB, ScaleA, the
' Extended flag and FieldType all share one Parameters bit field after the base Offset byte.
' ScaleAActualValue translates between the stored 2-bit code and the scale factor it stands for.
' CanCompileAsSimpleField decides whether a scalar tree node's scales and repeat count fit these
' narrow fields.
Imports Braretix.Shared.Properties
Imports Braretix.Network.Data.Lon.Drf

Namespace Configuration.ShortStack

#Region "Classes"

Public Class DrfSimpleFieldInfoProperty
  Inherits DrfFieldInfoProperty

#Region "Properties"

  Public ReadOnly Property Parameters As ExtendedBitFieldProperty
    Get
      Return CType(Me.GetElement("Parameters"), ExtendedBitFieldProperty)
    End Get
  End Property

  Public Overrides ReadOnly Property FieldType As ScalarProperty
    Get
      Return Me.Parameters.GetField("FieldType")
    End Get
  End Property

  Public Overrides ReadOnly Property ScaleA As ScalarProperty
    Get
      Return Me.Parameters.GetField("ScaleA")
    End Get
  End Property

  ' The ScaleA bit field of a simple bitfield is encoded as follow:
  '
  ' 3.....2.....1.....0
  ' =================== (Interpretation)
  ' 00001 = 4bit = 0000
  ' 00010 = 8bit = 0001
  ' 00100 = 6bit = 0010
  ' 00101 = Array of byte = 0011
	'
	' Used to obtain "natural" decoding of the scale factor
	Public Property ScaleAActualValue As Integer
		Get
			' Maps the codes 0..3 to the factors 1, 2, 4 and 5; for example, a stored 2 reads back
			' as 4.
			Dim actualValue As Double = Me.Parameters.GetField("ScaleA").Value

			If actualValue = 0 Then
				Return 1
			ElseIf actualValue = 1 Then
				Return 2
			ElseIf actualValue = 2 Then
				Return 4
			ElseIf actualValue = 3 Then
				Return 5
			End If
		End Get
		Set(newValue As Integer)
			' Only 1, 2, 4 and 5 are stored; any other value leaves the field unchanged.
			Select Case newValue
				Case 1
					Me.Parameters.GetField("ScaleA").Value = 0
				Case 2
					Me.Parameters.GetField("ScaleA").Value = 1
				Case 4
					Me.Parameters.GetField("ScaleA").Value = 2
				Case 5
					Me.Parameters.GetField("ScaleA").Value = 3
			End Select
		End Set
	End Property

  Public Overrides ReadOnly Property ScaleB As ScalarProperty
    Get
      Return Me.Parameters.GetField("ScaleB")

    End Get
  End Property

  Public Overrides ReadOnly Property Repeat As ScalarProperty
    Get
      Return Me.Parameters.GetField("Repeat")
    End Get
  End Property

#End Region

#Region "Construction"

  Public Sub New(owner As Object, name As String)
    MyBase.New(owner, name)

    Me.AddNewElement(New ExtendedBitFieldProperty(Me, "Parameters"))
    ' The widths are 4 + 4 + 2 + 1 + 5 = 16 bits, so Repeat and ScaleB each have 16 possible
    ' values, ScaleA has four and FieldType has 32.
    Me.Parameters.AddBitField("Repeat", 4)
    Me.Parameters.AddBitField("ScaleB", 4)
    Me.Parameters.AddBitField("ScaleA", 2)
    Me.Parameters.AddBitField("Extended", 1)
    Me.Parameters.AddBitField("FieldType", 5)

    Me.ScaleA.Value = 0
    Me.ScaleB.Value = 0
    Me.Save()
  End Sub

#End Region

#Region "Methods"

  Public Shared Function CanCompileAsSimpleField(node As ScalarTreeNode) As Boolean
    ' ScaleA must be one of the four factors that ScaleAActualValue can encode, because IndexOf
    ' returns -1 for anything else.
    Dim result As Integer = Array.IndexOf(Of Integer)(New Integer() {1, 2, 4, 5}, node.Scale.ScaleA)

    If result = -1 Then
      Return False
    End If

    ' ScaleB is stored on 4 bits, thus allowed values are limited
    If node.Scale.ScaleB < -8 OrElse node.Scale.ScaleB > 7 Then
      Return False
    End If

	' ScaleC not supported yet
	If node.Scale.ScaleC <> 0 Then
		Return False
	End If

	' Number of repeats limited to 16
	If TypeOf node.Parent Is ArrayTreeNode AndAlso CType(node.Parent, ArrayTreeNode).Nodes.Count > 16 Then
		Return False
	End If

    Return True
  End Function

#End Region

End Class

#End Region

End Namespace
