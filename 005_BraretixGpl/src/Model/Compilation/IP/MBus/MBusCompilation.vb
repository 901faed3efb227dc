' Compiles M-Bus device blocks for the stack-based IP platform. RegisterMethods maps the
' MBusDevice block type to GenerateMBusDevice, which the compiler then calls per port and
' generation mode. Writing the hidden trigger port pushes the device index shifted into the upper
' 16 bits, then pops it into the device's trigger element. Reading resolves the port name back to
' a point of the device resource, pushes a combined index and point id address, and pushes the
' value, update flag or status element, chosen by the port suffix.
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP.MBus
Imports Braretix.Gpl.Model.Platforms.Common
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.MBus

Namespace Model.Compilation.IP.MBus
    Public Class MBusCompilation

        ''' <summary>
        ''' Must run before compilation so the compiler has a callback for MBusDevice blocks.
        ''' </summary>
        Public Sub RegisterMethods(ByVal platformExtension As StackBasedPlatformExtension)

            platformExtension.CompilationMethods.Add(GetType(MBusDevice), New BlockCompilationCallback(AddressOf GenerateMBusDevice))

        End Sub

        ''' <summary>
        ''' Emits nothing when the block's resource index fails verification, and nothing for
        ''' generation modes other than WriteValue and ReadValue.
        ''' </summary>
        Protected Overridable Sub GenerateMBusDevice(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As Blocks.IPort)

            If IPCompilation.VerifyResourceIndex(compiler, node.Block) Then

                ' Retrieve point name for later use
                Dim sPortName = port.Name
                ' Update and status ports are named after their point plus a suffix, so the suffix
                ' is cut off to recover the point name; for example 'Flow.Status' becomes 'Flow'.
                If sPortName.EndsWith(MBusDevice.UpdatePortNameEnding) OrElse sPortName.EndsWith(MBusDevice.StatusPortNameEnding) Then
                    ' Cutting at the last dot keeps dots inside the point name, so
                    ' 'Meter.Flow.Update' becomes 'Meter.Flow'.
                    sPortName = sPortName.Remove(sPortName.LastIndexOf("."))
                End If

                ' Both lambdas capture the sPortName variable rather than its current value, so
                ' the trimming done before the fallback search is seen by the second one.
                Dim pointPortNameMatches = Function(p As Configuration.IP.MBus.MBusPoint) _
                                            String.Equals(p.Name.Value, sPortName, StringComparison.InvariantCultureIgnoreCase)
                ' The null-conditional trim means a point with no name never matches.
                Dim trimmedPointPortNameMatches = Function(p As Configuration.IP.MBus.MBusPoint) _
                                            String.Equals(p.Name.Value?.Trim(), sPortName, StringComparison.InvariantCultureIgnoreCase)

                ' These casts rely on the registration above mapping this callback to MBusDevice
                ' blocks.
                Dim device = CType(node.Block, MBusDevice)
                Dim resource = CType(device.IndexProperty.Resource, Configuration.IP.MBus.MBusDeviceResource)

                If generationMode = InstructionGenerationMode.WriteValue Then
                    ' The device index is placed in the upper 16 bits, and the trigger is written
                    ' with MBusTrigger (278) as a 2-byte parameter.
                    If port Is device.TriggerInput Then
                        ' Push the device index
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push,
                                                                             "Push " & resource.Index & " << 16 to specify the device index to write.",
                                                                             New IPDataParameter(resource.Index << 16)))

                        ' Perform the device write
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice,
                                                                             "Write M-Bus device " & resource.Index & " trigger",
                                                                             New LiteralParameter(CInt(MBusMemoryElement.MBusTrigger), 2)))
                    End If

                ElseIf generationMode = InstructionGenerationMode.ReadValue Then

                    ' An exact, case-insensitive name match is tried first; if several points
                    ' share that name, the first in the resource list wins.
                    Dim targetPoint = resource.Points.Value.FirstOrDefault(pointPortNameMatches)
                    If targetPoint Is Nothing Then
                        ' Trim leading and trailing spaces from the point name
                        sPortName = sPortName.Trim()

                        ' All trimmed matches are collected so that names differing only by
                        ' surrounding spaces, such as 'Flow ' and ' Flow', are reported as
                        ' ambiguous instead of one being picked.
                        Dim matchingPoints = resource.Points.Value.Where(trimmedPointPortNameMatches).ToList()
                        If (matchingPoints.Count = 0) Then
                            ' Both error paths return without emitting any instruction for this
                            ' port.
                            compiler.Output.AddError(node.Block, Nothing, port, node.Block.Document,
                                                     $"No point named '{sPortName}' can be found.",
                                                     ErrorSeverity.CanNotContinueError)
                            Exit Sub
                        End If

                        If (matchingPoints.Count > 1) Then
                            compiler.Output.AddError(node.Block, Nothing, port, node.Block.Document,
                                                     $"'{sPortName}' is ambiguous. Please ensure that point names do not include leading or trailing spaces.",
                                                     ErrorSeverity.CanNotContinueError)
                            Exit Sub
                        End If

                        targetPoint = matchingPoints(0)

                    End If

                    ' Worked example: device index 3 and point id 5 give (3 << 16) Or 5 = 196613,
                    ' so the index sits in the upper 16 bits and the point id in the lower bits.
                    Dim sourceAddress = (resource.Index << 16) Or targetPoint.Id.Value

                    ' Push source address
                    compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push,
                                                                             "Push " & sourceAddress & " to specify the device index and point id to read.",
                                                                             New IPDataParameter(sourceAddress)))

                    ' The suffix test uses the original port name, not the trimmed point name; a
                    ' port with neither suffix is the point's value port.
                    If port.Name.EndsWith(MBusDevice.UpdatePortNameEnding) Then
                        ' The update port was requested.
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice,
                                                                             "Read the Update flag of M-Bus Point " & targetPoint.Name.Value,
                                                                             New LiteralParameter(CInt(MBusMemoryElement.MbusPointValueUpdate), 2)))
                    ElseIf port.Name.EndsWith(MBusDevice.StatusPortNameEnding) Then
                        ' The status port was requested.
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice,
                                                                             "Read the Status flag of M-Bus Point " & targetPoint.Name.Value,
                                                                             New LiteralParameter(CInt(MBusMemoryElement.MbusPointReliability), 2)))
                    Else
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice,
                                                                             "Read the value of M-Bus Point " & targetPoint.Name.Value,
                                                                             New LiteralParameter(CInt(MBusMemoryElement.MBusPointValue), 2)))

                    End If

                End If
            End If


        End Sub

    End Class
End Namespace
