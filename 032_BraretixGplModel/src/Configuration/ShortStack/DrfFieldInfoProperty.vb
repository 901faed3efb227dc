' Defines the layouts of DRF type and file entries as StructureProperty structures.
' DrfFieldInfoProperty is the abstract base for field entries: it adds only the 8-bit Offset and
' leaves FieldType, the scales and Repeat to subclasses that pack them differently.
' DrfTypeInfoProperty follows an 8-bit TypeIndex with a 16-bit field that packs a first field
' index, a type class and a DRF index. DrfFileInfoProperty packs a 60-bit program ID and a 4-bit
' scope into one 64-bit field and converts that field to and from ProgramIdInfo.
Imports Braretix.Shared.Properties
Imports Braretix.Network.Data.Lon

Namespace Configuration.ShortStack

#Region "Classes"

Public MustInherit Class DrfFieldInfoProperty
  Inherits StructureProperty

#Region "Properties"

  Public MustOverride ReadOnly Property FieldType As ScalarProperty

  Public ReadOnly Property Offset As ScalarProperty
    Get
      Return CType(Me.GetElement("Offset"), ScalarProperty)
    End Get
  End Property

  Public MustOverride ReadOnly Property ScaleA As ScalarProperty
  Public MustOverride ReadOnly Property ScaleB As ScalarProperty

  Public MustOverride ReadOnly Property Repeat As ScalarProperty

  ''' <summary>
  ''' This property is not added as an element, so it is not part of the stored layout; it only
  ''' links the entry to a Drf tree node.
  ''' </summary>
  Public Property TreeNode As Drf.TreeNodeBase

#End Region

#Region "Construction"

  Public Sub New(owner As Object, name As String)
    MyBase.New(owner, name)

    ' The base constructor runs before any subclass constructor, so Offset is added ahead of every
    ' subclass element.
    Me.AddNewElement(New ScalarProperty(Me, "Offset", ScalarPropertyType.UnsignedInteger8Bits))
    Me.Save()
  End Sub

#End Region

End Class

Public Class DrfTypeInfoProperty
  Inherits StructureProperty

#Region "Properties"

  Public ReadOnly Property TypeIndex As ScalarProperty
    Get
      Return CType(Me.GetElement("TypeIndex"), ScalarProperty)
    End Get
  End Property

  Public ReadOnly Property Parameters As ExtendedBitFieldProperty
    Get
      Return CType(Me.GetElement("Parameters"), ExtendedBitFieldProperty)
    End Get
  End Property

  Public ReadOnly Property TypeClass As ScalarProperty
    Get
      Return Me.Parameters.GetField("TypeClass")
    End Get
  End Property

  Public ReadOnly Property FirstFieldIndex As ScalarProperty
    Get
      Return Me.Parameters.GetField("FirstFieldIndex")
    End Get
  End Property

  Public ReadOnly Property DrfIndex As ScalarProperty
    Get
      Return Me.Parameters.GetField("DrfIndex")
    End Get
  End Property

#End Region

#Region "Construction"

  Public Sub New(owner As Object, name As String)
    MyBase.New(owner, name)

    Me.AddNewElement(New ScalarProperty(Me, "TypeIndex", ScalarPropertyType.UnsignedInteger8Bits))
    Me.AddNewElement(New ExtendedBitFieldProperty(Me, "Parameters"))
    ' The widths are 10 + 2 + 4 = 16 bits, so FirstFieldIndex ranges 0..1023, TypeClass 0..3 and
    ' DrfIndex 0..15.
    Me.Parameters.AddBitField("FirstFieldIndex", 10)
    Me.Parameters.AddBitField("TypeClass", 2)
    Me.Parameters.AddBitField("DrfIndex", 4)
    Me.Save()
  End Sub

#End Region

End Class

Public Class DrfFileInfoProperty
  Inherits StructureProperty

  ''' <summary>
  ''' The TypeFile is cached here, while the ScopePid bits hold only its scope and program ID.
  ''' </summary>
  Private m_TypeFile As Drf.TypeFile

#Region "Properties"

  Public ReadOnly Property ScopePid As ExtendedBitFieldProperty
    Get
      Return CType(Me.GetElement("ScopePid"), ExtendedBitFieldProperty)
    End Get
  End Property

  Public ReadOnly Property Scope As ScalarProperty
    Get
      Return Me.ScopePid.GetField("Scope")
    End Get
  End Property

  Public Property Pid As ProgramIdInfo
    Get
      ' Builds a 16-character hex string from PidByte0..PidByte7, two characters per byte.
      ' PidByte0 is only 4 bits wide, so its pair starts with 0, and that first character is
      ' replaced by 8: a stored PidByte0 of 0xA yields text starting "8A".
      Dim pidText As String = String.Empty

      For i As Integer = 0 To 7
        pidText += Convert.ToString(Convert.ToInt32(Me.ScopePid.GetField("PidByte" & i).Value), 16).ToUpper.PadLeft(2, "0"c)
      Next

      pidText = "8" + pidText.Substring(1)
      Return New ProgramIdInfo(pidText)

    End Get
    Set(value As ProgramIdInfo)
      ' Reverses the getter: the leading hex digit is forced to 0 so the first byte fits
      ' PidByte0's 4 bits, then each pair of characters is parsed into PidByte0..PidByte7. The
      ' string must hold at least 16 hex characters.
      Dim temp As String = value.ToString(Drf.FileScope.Product, False)
      temp = "0" + temp.Substring(1)

      For i As Integer = 0 To 7
        Me.ScopePid.GetField("PidByte" & i).Value = Convert.ToByte(temp.Substring(i * 2, 2), 16)
      Next
    End Set
  End Property

  Public Property TypeFile As Drf.TypeFile
    Get
      Return Me.m_TypeFile
    End Get
    Set(value As Drf.TypeFile)
      Me.m_TypeFile = value

      ' Assigning a TypeFile writes its scope into the 4-bit Scope field and its program ID
      ' through the Pid setter.
      Me.Scope.Value = CInt(value.Scope)
      Me.Pid = value.ProgramId
    End Set
  End Property

#End Region

#Region "Construction"

  Public Sub New(owner As Object, name As String)
    MyBase.New(owner, name)

    Me.AddNewElement(New ExtendedBitFieldProperty(Me, "ScopePid"))
    ' The widths total 7×8 + 4 + 4 = 64 bits. Pid reads and writes these fields by name, so their
    ' order here sets only the bit layout.
    Me.ScopePid.AddBitField("PidByte7", 8)
    Me.ScopePid.AddBitField("PidByte6", 8)
    Me.ScopePid.AddBitField("PidByte5", 8)
    Me.ScopePid.AddBitField("PidByte4", 8)
    Me.ScopePid.AddBitField("PidByte3", 8)
    Me.ScopePid.AddBitField("PidByte2", 8)
    Me.ScopePid.AddBitField("PidByte1", 8)
    Me.ScopePid.AddBitField("PidByte0", 4)
    Me.ScopePid.AddBitField("Scope", 4)
    Me.Save()
  End Sub

#End Region

End Class

#End Region

End Namespace
