' Build step that turns SmartVue register bindings stored in project resources into
' IPSmartVueRegisterToObjectBinder shapes on the master document. Run walks every
' IPSmartVueModuleResource with its own index, then the scene configuration resources that some
' module uses, with module index 0. Both feed GenerateSmartVueRegisterBindings, which resolves
' each binding's object identifier to an IP resource and adds one shape per binding whose resource
' is of a recognised type. Run always returns True.
Imports System.Drawing
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP

Namespace Compilation.IP.Tasks
  Public Class IPSmartVueBuildTask
    Inherits BuildTask

    Public Sub New(platform As IPPlatform)
      MyBase.New(platform)
    End Sub

    Public Overrides Function Run(project As Project, compiler As IProjectCompiler, masterDocument As IDrawingDocument) As Boolean
      'Properties are updated at load time. This task's goal is to enforce the property layer through the shape layer.

      'Start with modules
      For Each resource As IPSmartVueModuleResource In project.ResourceManager.GetResources(GetType(IPSmartVueModuleResource))
        GenerateSmartVueRegisterBindings(project, masterDocument, resource.Index, resource.Config.SceneManager, resource.RegisterBindings)
      Next resource

      'There is a chance that projects have some leftover binding information in scene configuration resources not used. For safety, only scenes used by a module are processed.
      For Each scene As IPSmartVueSceneConfigurationResource In project.ResourceManager.GetResources(GetType(IPSmartVueSceneConfigurationResource), True)
        If scene.IsUsedByAnyModule Then GenerateSmartVueRegisterBindings(project, masterDocument, 0, scene.SceneManager, scene.RegisterBindings)
      Next scene
      Return True
    End Function

    Private Sub GenerateSmartVueRegisterBindings(project As Project, masterDocument As IDrawingDocument, moduleIndex As Integer, sceneManager As SmartVueSceneManager, bindings As List(Of SmartVueBindingInfo))
      ' A binding that is not bound to a BACnet object, or whose identifier does not resolve to a
      ' resource, is skipped without an error.
      For Each bindingInfo As SmartVueBindingInfo In bindings
        If bindingInfo.IsBoundToBACNetObject Then
          Dim BACNetObject As IPResource = (CType(Platform, IPPlatform)).GetResourceFromObjectIdentifier(project.ResourceManager, bindingInfo.ObjectIdentifier, False)
          If BACNetObject IsNot Nothing Then
            Dim shape As IPSmartVueRegisterToObjectBinder = New IPSmartVueRegisterToObjectBinder()
            ' Select Case True runs the first Case whose TypeOf test holds; each recognised
            ' resource class picks the IPMemoryElement area the register is bound to.
            Select Case True
              Case TypeOf BACNetObject Is BacnetIPHardwareInputResource
                shape.MemoryElement = IPMemoryElement.HardwareInput
              Case TypeOf BACNetObject Is BacnetIPHardwareOutputResource
                shape.MemoryElement = IPMemoryElement.HardwareOutput
              Case TypeOf BACNetObject Is BacnetIPAnalogValueResource
                shape.MemoryElement = IPMemoryElement.AnalogValue
              Case TypeOf BACNetObject Is BacnetIPBinaryValueResource
                shape.MemoryElement = IPMemoryElement.BinaryValue
              Case TypeOf BACNetObject Is BacnetIPMultiStateValueResource
                shape.MemoryElement = IPMemoryElement.MultiStateValue
              Case TypeOf BACNetObject Is BacnetIPVavDiffPressureResource
                shape.MemoryElement = IPMemoryElement.DiffPressureValue
              Case TypeOf BACNetObject Is BacnetIPVavActuatorPositionResource
                shape.MemoryElement = IPMemoryElement.InternalActuatorDamperFeedback
              Case TypeOf BACNetObject Is BacnetIPVavActuatorCommandResource
                shape.MemoryElement = IPMemoryElement.InternalActuatorDamperPosition
              Case TypeOf BACNetObject Is BacnetIPPidResource
                shape.MemoryElement = IPMemoryElement.LoopValue
              Case TypeOf BACNetObject Is BacnetIPCalendarResource
                shape.MemoryElement = IPMemoryElement.CalendarCurrentState
              Case TypeOf BACNetObject Is BacnetIPScheduleResource
                shape.MemoryElement = IPMemoryElement.ScheduleCurrentState
              ' Clearing the shape here means a resource of any other type adds nothing to the
              ' document.
              Case Else
                shape = Nothing
            End Select
            If shape IsNot Nothing Then
              shape.Location = New Point(-10000, -10000)
              ' The identifier's instance id is shifted down by one, so instance 1 becomes index 0
              ' and instance 7 becomes index 6.
              shape.ObjectIndex = bindingInfo.ObjectIdentifier.InstanceId - 1  'make sure to have zero-based value!
              shape.RegisterModuleIndex = moduleIndex
              shape.RegisterIndex = bindingInfo.Register.Value.GetIndex(True)
              shape.WritePriority = bindingInfo.WritePriority.Value
              ' Adding the binder to the master document makes it part of the document being
              ' compiled alongside the drawn shapes.
              masterDocument.Shapes.Add(shape)
            End If
          End If
        End If
      Next bindingInfo
    End Sub

  End Class

End Namespace
