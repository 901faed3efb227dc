' Pairs one custom image, possibly Nothing, with a set of module resources, written out as XML by
' the writer type named in its attribute.
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectWrite.Xml

Namespace Configuration.IP.SmartSense.Compilation

  <ObjectXmlWriter(GetType(SmartSenseCompilationCustomImageXmlWriter))>
  Public Class SmartSenseCompilationCustomImage
    Implements IWritableObject

    Public ReadOnly Property Image As SmartSenseCustomImage

    ''' <summary>
    ''' -1 when no image is set; otherwise the image's own index.
    ''' </summary>
    Public ReadOnly Property Index As Integer
      Get
        Return If(Me.Image IsNot Nothing, Me.Image.Index, -1)
      End Get
    End Property

    ''' <summary>
    ''' The set itself can't be replaced, but callers add to it, and adding a resource already
    ''' present changes nothing.
    ''' </summary>
    Public ReadOnly Property Modules As HashSet(Of SmartSenseModuleResource) = New HashSet(Of SmartSenseModuleResource)

    ''' <summary>
    ''' Nothing is accepted here, and then Index returns -1.
    ''' </summary>
    Public Sub New(value As SmartSenseCustomImage)
      Image = value
    End Sub

  End Class

End Namespace
