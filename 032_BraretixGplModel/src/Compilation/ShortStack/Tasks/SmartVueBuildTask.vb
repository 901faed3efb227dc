' Turns SmartVue register bindings into ShortStack register-to-object binder shapes and adds them
' to the master drawing document. Run walks the SmartVue module resources in the project and
' generates binders for each module's own bindings under that module's index. It then does the
' same for the configuration of the last module found, under module index 0. Each binding that is
' bound to a ShortStack resource the project's resource manager can resolve yields one binder. The
' binder's memory element and object index depend on the resource's exact type.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Network.Data
Imports Braretix.Gpl.Model.Shapes
Imports System.Drawing
Imports Braretix.Gpl.Model.Platforms
Namespace Compilation.ShortStack.Tasks
    Public Class SmartVueBuildTask
        Inherits BuildTask

#Region "Constructor"

        Public Sub New(ByVal platform As Platform)
            MyBase.New(platform)
        End Sub

#End Region

#Region "Method"

        ''' <summary>
        ''' Always returns True; when there are no SmartVue modules, nothing is added.
        ''' </summary>
        Public Overrides Function Run(ByVal project As Project, ByVal compiler As IProjectCompiler, ByVal masterDocument As IDrawingDocument) As Boolean

            'SmartVue modules.
            Dim moduleList As List(Of ResourceUsageInfo) = project.ResourceManager.GetResources(GetType(ShortStackSmartVueModuleResource))
            Dim smartVueResource As SmartVueResource = Nothing

            ' The loop variable converts each list entry to ShortStackSmartVueModuleResource, so
            ' the resource list is expected to hold only that type.
            For Each resource As ShortStackSmartVueModuleResource In moduleList
                GenerateSmartVueRegisterBindings(masterDocument, resource.Index, resource.Config.SceneManager, resource.RegisterBindings)
                ' Overwritten on each pass, so after the loop this holds the configuration of the
                ' last module in list order.
                smartVueResource = resource.Config
            Next

            If smartVueResource IsNot Nothing Then
                ' Module index 0 is used for the configuration's own bindings, separate from the
                ' per-module indexes used above.
                GenerateSmartVueRegisterBindings(masterDocument, 0, smartVueResource.SceneManager, smartVueResource.RegisterBindings)
            End If

            Return True
        End Function

        Private Sub GenerateSmartVueRegisterBindings(ByVal masterDocument As IDrawingDocument, ByVal moduleIndex As Integer, ByVal sceneManager As SmartVueSceneManager, ByVal bindings As List(Of SmartVueBindingInfo))

            For Each bindingInfo As SmartVueBindingInfo In bindings

                'If the register is bound to a Shortstack object, then we build an own register to resource binder.
                If bindingInfo.IsBoundToShortStackResource AndAlso masterDocument.Project.ResourceManager IsNot Nothing Then
                    ' Reached only for bindings bound to a ShortStack resource while the project
                    ' has a resource manager; every other binding produces no binder.
                    Dim resource As ShortStackResource = bindingInfo.GetResourceFromObjectIdentifier(masterDocument.Project.ResourceManager)
                    ' A binding whose object identifier does not resolve to a resource is skipped
                    ' without any error.
                    If resource IsNot Nothing Then
                        Dim registerBinder As New ShortStackSmartVueRegisterToObjectBinder
                        ' Default object index; the network variable and setpoint cases below
                        ' replace it with values taken from the binding's object identifier.
                        registerBinder.ObjectIndex = resource.Index
                        registerBinder.RegisterModuleIndex = moduleIndex
                        registerBinder.RegisterIndex = bindingInfo.Register.Value.GetIndex(True)
                        ' Every generated binder gets this same fixed location rather than a
                        ' laid-out position.
                        registerBinder.Location = New Point(-10000, -10000)

                        'Assign memory element and object index related to type of ShortStack object.
                        Select Case True
                            ' Select Case True takes the first matching case, and each test
                            ' compares the exact runtime type with Is, so a subclass of a listed
                            ' type falls through to AnalogValue.
                            Case resource.GetType Is GetType(ShortStackNumericConstantResource)
                                registerBinder.MemoryElement = ShortStackMemoryElement.NumericConstant
                            Case resource.GetType Is GetType(ShortStackBooleanConstantResource)
                                registerBinder.MemoryElement = ShortStackMemoryElement.BooleanConstant
                            Case resource.GetType Is GetType(ShortStackEnumConstantResource)
                                registerBinder.MemoryElement = ShortStackMemoryElement.EnumConstant
                            Case resource.GetType Is GetType(ShortStackBooleanValueResource)
                                registerBinder.MemoryElement = ShortStackMemoryElement.BinaryValue
                            Case resource.GetType Is GetType(ShortStackEnumValueResource)
                                registerBinder.MemoryElement = ShortStackMemoryElement.MultiStateValue
                            Case resource.GetType Is GetType(ShortStackHardwareInputResource)
                                registerBinder.MemoryElement = ShortStackMemoryElement.HardwareInput
                            Case resource.GetType Is GetType(ShortStackHardwareOutputResource)
                                registerBinder.MemoryElement = ShortStackMemoryElement.HardwareOutput
                            Case resource.GetType Is GetType(ShortStackNetworkVariableInputResource)
                                ' A missing Type or TypeRootNode counts as a non-structure and
                                ' takes the Or 2047 branch; the output case below follows the same
                                ' rule.
                                Dim networkVariableInputResource As ShortStackNetworkVariableInputResource = CType(resource, ShortStackNetworkVariableInputResource)

                                'If the network variable is a structure then binds to the value property, otherwise bind to the last property (current below 1 WR / 1 property interface)
                                If networkVariableInputResource.Type IsNot Nothing AndAlso networkVariableInputResource.Type.TypeRootNode IsNot Nothing AndAlso networkVariableInputResource.Type.TypeRootNode.IsStructure Then
                                    registerBinder.ObjectIndex = bindingInfo.ObjectIdentifier.InstanceId
                                Else
                                    ' Or 2047 sets the low 11 bits: instance 5 becomes 2047 and
                                    ' instance 4096 becomes 6143, so any instance below 2048 maps
                                    ' to 2047.
                                    registerBinder.ObjectIndex = bindingInfo.ObjectIdentifier.InstanceId Or 2047
                                End If

                                registerBinder.MemoryElement = ShortStackMemoryElement.NetworkVariableInputValue
                            Case resource.GetType Is GetType(ShortStackNetworkVariableOutputResource)

                                Dim networkVariableOutputResource As ShortStackNetworkVariableOutputResource = CType(resource, ShortStackNetworkVariableOutputResource)

                                'If the network variable is a structure then binds to the value property, otherwise bind to the last property (current below 1 WR / 1 property interface)
                                If networkVariableOutputResource.Type IsNot Nothing AndAlso networkVariableOutputResource.Type.TypeRootNode IsNot Nothing AndAlso networkVariableOutputResource.Type.TypeRootNode.IsStructure Then
                                    registerBinder.ObjectIndex = bindingInfo.ObjectIdentifier.InstanceId
                                Else
                                    registerBinder.ObjectIndex = bindingInfo.ObjectIdentifier.InstanceId Or 2047
                                End If

                                registerBinder.MemoryElement = ShortStackMemoryElement.NetworkVariableOutputValue
                            Case resource.GetType Is GetType(ShortStackSetpointConstantResource)
                                ' Setpoint constants use the instance id from the binding rather
                                ' than the resource index.
                                registerBinder.ObjectIndex = bindingInfo.ObjectIdentifier.InstanceId
                                registerBinder.MemoryElement = ShortStackMemoryElement.SetpointConstant
                            Case Else
                                registerBinder.MemoryElement = ShortStackMemoryElement.AnalogValue
                        End Select

                        ' Each resolved binding adds exactly one shape to the master document.
                        masterDocument.Shapes.Add(CType(registerBinder, Shape))

                    End If
                End If
            Next
        End Sub

#End Region

    End Class
End Namespace
