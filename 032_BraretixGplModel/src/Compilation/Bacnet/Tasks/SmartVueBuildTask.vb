' Runs a build task that turns SmartVue register bindings into binder blocks in the master
' document. Run takes every SmartVue module resource of the project and, for each one, passes its
' bindings together with the module's Index. It then passes the bindings of the SmartVue
' configuration held by the last module visited, under module index 0.
' GenerateSmartVueRegisterBindings skips entries not bound to a BACnet object. For the rest, it
' chooses a memory element from the object type and instance id and adds one binder block per
' entry. Run always reports success.
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.Model.Configuration
Imports System.Collections.Generic
Imports Braretix.Gpl.Model.Compilation

Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Compilation.Bacnet.Tasks
    Public Class SmartVueBuildTask
        Inherits BuildTask
#Region "Constructors"

        ''' <summary>
        ''' Initializes a new instance of the SmartVueBuildTask class.
        ''' </summary>
        ''' <param name="platform"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal platform As Platform)
            MyBase.New(platform)
        End Sub

#End Region

#Region "Public Functions"
        ''' <summary>
        ''' Computes and Generates the SmartVue register bindings into the master document.
        ''' </summary>
        ''' <param name="project"></param>
        ''' <param name="compiler"></param>
        ''' <param name="masterDocument"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function Run(ByVal project As Project, ByVal compiler As IProjectCompiler, ByVal masterDocument As IDrawingDocument) As Boolean
            ' Despite its name, this holds a deferred query over the module resources, each cast
            ' to BacnetSmartVueModuleResource.
            Dim configurationWriter = (From item In project.ResourceManager.GetResources(GetType(Configuration.Bacnet.BacnetSmartVueModuleResource)) Select DirectCast(item, Configuration.Bacnet.BacnetSmartVueModuleResource))
            Dim smartvueConfig As Configuration.Bacnet.SmartVueResource = Nothing

            For Each moduleConfig In configurationWriter
                GenerateSmartVueRegisterBindings(masterDocument, moduleConfig.Index, moduleConfig.Config.SceneManager, moduleConfig.RegisterBindings)
                ' This is overwritten on every pass, so only the Config of the last module is kept
                ' for the second step.
                smartvueConfig = moduleConfig.Config
            Next

            ' With no SmartVue module resources, the loop never runs, and neither does this step.
            If smartvueConfig IsNot Nothing Then
                ' The configuration's own bindings always go under module index 0, separate from
                ' the per-module indexes used above.
                GenerateSmartVueRegisterBindings(masterDocument, 0, smartvueConfig.SceneManager, smartvueConfig.RegisterBindings)
            End If

            Return True
        End Function
        ''' <summary>
        ''' Computes and Generates the SmartVue register bindings into the master document.
        ''' </summary>
        ''' <param name="masterDocument"></param>
        ''' <param name="moduleIndex"></param>
        ''' <param name="sceneManager"></param>
        ''' <param name="bindings"></param>
        ''' <remarks></remarks>
        Private Sub GenerateSmartVueRegisterBindings(masterDocument As IDrawingDocument, moduleIndex As Integer, sceneManager As Configuration.Common.SmartVueSceneManager, bindings As List(Of Configuration.Bacnet.SmartVueBindingInfo))
            'Create the binding blocks for every SmartVueRegister->Object
            For Each info As Configuration.Bacnet.SmartVueBindingInfo In bindings
                ' Entries without a BACnet object produce no block.
                If info.IsBoundToBacnetObject() Then


                    Dim smartvueRegisterToObject As New Shapes.Blocks.Bacnet.BacnetSmartVueRegisterToObjectBinder
                    ' The template supplies the hardware input and output counts that instance ids
                    ' are compared against below.
                    Dim deviceTemplate = DirectCast(Platform, BacnetPlatform).DeviceTemplate
                    Select Case info.ObjectIdentifier.ObjectType
                        Case ObjectType.AnalogValue
                            smartvueRegisterToObject.MemoryElement = BacnetMemoryElement.AnalogValue
                        Case ObjectType.BinaryValue
                            smartvueRegisterToObject.MemoryElement = BacnetMemoryElement.BinaryValue
                        Case ObjectType.MultiStateValue
                            smartvueRegisterToObject.MemoryElement = BacnetMemoryElement.MultiStateValue
                        Case ObjectType.AnalogInput, ObjectType.BinaryInput, ObjectType.MultiStateInput
                            ' Instance ids within the hardware input count map to HardwareInput.
                            ' Above the count, id 5 and id 6 get their own elements and any other
                            ' id still maps to HardwareInput. For example, with a count of 4,
                            ' instance 5 gives DiffPressureValue, but with a count of 8 it gives
                            ' HardwareInput.
                            If (info.ObjectIdentifier.InstanceId > deviceTemplate.GetComponentMaximumQuantity(GetType(Platforms.Common.DeviceTemplates.HardwareInputComponent))) Then
                                If (info.ObjectIdentifier.InstanceId = 5) Then
                                    smartvueRegisterToObject.MemoryElement = BacnetMemoryElement.DiffPressureValue
                                ElseIf (info.ObjectIdentifier.InstanceId = 6) Then
                                    smartvueRegisterToObject.MemoryElement = BacnetMemoryElement.InternalActuatorDamperFeedback
                                Else
                                    smartvueRegisterToObject.MemoryElement = BacnetMemoryElement.HardwareInput
                                End If
                            Else
                                smartvueRegisterToObject.MemoryElement = BacnetMemoryElement.HardwareInput
                            End If
                            ' Only input object types set a direction. Other types keep whatever
                            ' direction the binder starts with.
                            smartvueRegisterToObject.BindingDirection = Shapes.Blocks.Bacnet.SmartVueRegisterBindingDirection.ObjectToRegister
                        Case ObjectType.AnalogOutput, ObjectType.BinaryOutput, ObjectType.MultiStateOutput
                            ' Same scheme for outputs: above the hardware output count, id 7 gets
                            ' its own element and every other id falls back to HardwareOutput.
                            If (info.ObjectIdentifier.InstanceId > deviceTemplate.GetComponentMaximumQuantity(GetType(Platforms.Common.DeviceTemplates.HardwareOutputComponent))) Then
                                If (info.ObjectIdentifier.InstanceId = 7) Then
                                    smartvueRegisterToObject.MemoryElement = BacnetMemoryElement.InternalActuatorDamperPosition
                                Else
                                    smartvueRegisterToObject.MemoryElement = BacnetMemoryElement.HardwareOutput
                                End If
                            Else
                                smartvueRegisterToObject.MemoryElement = BacnetMemoryElement.HardwareOutput
                            End If
                        ' Any other object type is treated as an analog value.
                        Case Else
                            smartvueRegisterToObject.MemoryElement = BacnetMemoryElement.AnalogValue
                    End Select
                    smartvueRegisterToObject.Location = New Drawing.Point(-10000, -10000)
                    ' Converts the instance id to a zero-based index, so instance 1 becomes 0.
                    smartvueRegisterToObject.ObjectIndex = info.ObjectIdentifier.InstanceId - 1
                    smartvueRegisterToObject.RegisterModuleIndex = moduleIndex
                    smartvueRegisterToObject.RegisterIndex = info.Register.Value.GetIndex(True)  'Index is 0 based
                    smartvueRegisterToObject.WritePriority = info.WritePriority.Value
                    masterDocument.Shapes.Add(smartvueRegisterToObject)
                End If

            Next

        End Sub

#End Region
    End Class
End Namespace
