' Links a floating output to its open and close hardware outputs. When one of those outputs
' changes, it rewrites the floating output's stored indices and, if needed, moves the floating
' output to the IO module that owns the open output.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP

Namespace Platforms.IP
  Public Class IPFloatingPairReferenceInfo
    Inherits ExplicitReferenceInfo

    ''' <summary>
    ''' Holds the floating output itself. The base keeps only the open output, as From.Owner, and
    ''' the close output, as To.
    ''' </summary>
    Private m_InfoOwner As BacnetIPFloatingOutputResource

    Public ReadOnly Property OpenHardwareOutputResource() As BacnetIPHardwareOutputResource
      Get
        Return CType(From.Owner, BacnetIPHardwareOutputResource)
      End Get
    End Property

    Public ReadOnly Property FloatingOutputResource() As BacnetIPFloatingOutputResource
      Get
        Return m_InfoOwner
      End Get
    End Property

    Public ReadOnly Property CloseHardwareOutputResource() As BacnetIPHardwareOutputResource
      Get
        Return CType([To], BacnetIPHardwareOutputResource)
      End Get
    End Property

    Public Sub New(ByVal referenceable As IReferenceable, ByVal floatingOutput As BacnetIPFloatingOutputResource)
      MyBase.New(referenceable, floatingOutput.GetOpenOutputResource(), floatingOutput.GetCloseOutputResource())
      m_InfoOwner = floatingOutput
    End Sub

    Protected Overrides Sub Update()

      ' Nothing is rewritten when the floating output itself is the referenceable. Only a change
      ' to one of the hardware outputs triggers this update.
      If TypeOf MyBase.Referenceable IsNot BacnetIPFloatingOutputResource Then
        ' The first lookup finds the IO module that currently owns the floating output; the next
        ' line finds the IO module that owns the open hardware output. Either result may be
        ' Nothing.
        Dim openOutputRelation = FloatingOutputResource.ResourceManager.GetRelationsAsTarget(FloatingOutputResource).Where(Function(rel) TypeOf rel.FromResource Is BacnetIPIOModuleResource).FirstOrDefault()
        Dim closeOutputRelation = FloatingOutputResource.ResourceManager.GetRelationsAsTarget(OpenHardwareOutputResource).Where(Function(rel) TypeOf rel.FromResource Is BacnetIPIOModuleResource).FirstOrDefault()
        If closeOutputRelation?.FromResource IsNot Nothing Then
          If openOutputRelation?.FromResource IsNot Nothing Then
            ' Ownership moves only when both modules exist and differ, and the original relation
            ' type is kept.
            If Not ReferenceEquals(openOutputRelation.FromResource, closeOutputRelation.FromResource) Then
              FloatingOutputResource.ResourceManager.OnChangeRelationOwnership(FloatingOutputResource, openOutputRelation.FromResource, closeOutputRelation.FromResource, openOutputRelation.Type)
            End If
          End If
        End If
        ' Both indices are stored as they are, without the +1 used by several other references.
        FloatingOutputResource.OpenOutput.FastSetValue(OpenHardwareOutputResource.Index)
        FloatingOutputResource.CloseOutput.FastSetValue(CloseHardwareOutputResource.Index)
        FloatingOutputResource.Save()
      End If
    End Sub

    ''' <summary>
    ''' The referenceable is described by the floating output's runtime type, and the reference by
    ''' the hardware output type.
    ''' </summary>
    Public Overrides Function GetReferenceableDescription() As String
      Return ResourceManager.GetResourceDisplayName(FloatingOutputResource.[GetType]())
    End Function

    Public Overrides Function GetReferenceTypeDescription() As String
      Return ResourceManager.GetResourceDisplayName(GetType(BacnetIPHardwareOutputResource))
    End Function

  End Class

End Namespace
