' Describes one extended-form field entry of a DRF field table as a structure of named elements.
' After the Offset byte from the base class it holds an 8-bit Parameters bit field (2 reserved
' bits, the Extended flag and a 5-bit FieldType), three signed 16-bit scale factors and an 8-bit
' Repeat count. The constructor builds this layout and sets the defaults, and the properties fetch
' the elements back by name.
Imports Braretix.Shared.Properties

Namespace Configuration.ShortStack

#Region "Classes"

Public Class DrfExtendedFieldInfoProperty
  Inherits DrfFieldInfoProperty

#Region "Properties"

  Public ReadOnly Property Parameters As ExtendedBitFieldProperty
    Get
      Return CType(Me.GetElement("Parameters"), ExtendedBitFieldProperty)
    End Get
  End Property

  Public Overrides ReadOnly Property FieldType As ScalarProperty
    Get
      ' FieldType sits inside Parameters rather than being its own element, so it is reached
      ' through GetField.
      Return Me.Parameters.GetField("FieldType")
    End Get
  End Property

  Public Overrides ReadOnly Property ScaleA As ScalarProperty
    Get
      ' ScaleA, ScaleB and Repeat are separate elements here, unlike the simple form, where they
      ' share the Parameters bit field.
      Return CType(Me.GetElement("ScaleA"), ScalarProperty)
    End Get
  End Property

  Public Overrides ReadOnly Property ScaleB As ScalarProperty
    Get
      Return CType(Me.GetElement("ScaleB"), ScalarProperty)
    End Get
  End Property

  Public ReadOnly Property ScaleC As ScalarProperty
    Get
      Return CType(Me.GetElement("ScaleC"), ScalarProperty)
    End Get
  End Property

  Public Overrides ReadOnly Property Repeat As ScalarProperty
    Get
      Return CType(Me.GetElement("Repeat"), ScalarProperty)
    End Get
  End Property

#End Region

#Region "Construction"

  Public Sub New(owner As Object, name As String)
    MyBase.New(owner, name)

    Me.AddNewElement(New ExtendedBitFieldProperty(Me, "Parameters"))
    Me.AddNewElement(New ScalarProperty(Me, "ScaleA", ScalarPropertyType.SignedInteger16Bits))
    Me.AddNewElement(New ScalarProperty(Me, "ScaleB", ScalarPropertyType.SignedInteger16Bits))
    Me.AddNewElement(New ScalarProperty(Me, "ScaleC", ScalarPropertyType.SignedInteger16Bits))

    Me.AddNewElement(New ScalarProperty(Me, "Repeat", ScalarPropertyType.UnsignedInteger8Bits))

    Me.Parameters.AddBitField("Reserved", 2)
    Me.Parameters.AddBitField("Extended", 1)
    Me.Parameters.AddBitField("FieldType", 5)

    ' Extended is set to 1 to mark this entry as the extended form, and the scale factors start at
    ' A=1, B=0, C=0.
    Me.Parameters.GetField("Extended").Value = 1
    Me.ScaleA.Value = 1
    Me.ScaleB.Value = 0
    Me.ScaleC.Value = 0
    Me.Save()
  End Sub

#End Region

End Class

#End Region

End Namespace
