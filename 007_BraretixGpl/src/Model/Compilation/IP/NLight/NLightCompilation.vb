' Turns nLight device, profile, channel and generic-channel blocks into stack-machine instructions
' that read or write elements of nLight objects. RegisterMethods keys each of the four block types
' to a private handler in the platform extension's compilation method table; each handler receives
' the compiler, the node, the generation mode and the port being compiled. The three
' resource-backed handlers resolve the port's object name against the block's configured resource
' and push a fixed one-based object index. The generic channel handler instead computes the object
' number at run time from a value already on the stack. After the index or object number, the
' handlers append a PopDevice write of the value element, or a PushDevice read chosen by the port
' name's suffix, with status bits isolated by shift and mask.
Imports Braretix.Gpl.Model.Platforms.Common
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.NLight
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP.NLight
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Model.Compilation.IP.NLight
''' <summary>
''' Holds no state; each handler takes everything it needs from the compiler, node and port
''' arguments passed on each call.
''' </summary>
Public Class NLightCompilation

    ''' <summary>
    ''' Adds one entry per block type, each pointing at a handler below with the same four-parameter
    ''' signature, so a block of that type is compiled by the matching handler.
    ''' </summary>
    Public Sub RegisterMethods(ByVal platformExtension As StackBasedPlatformExtension)
        platformExtension.CompilationMethods.Add(GetType(NLightDevice), AddressOf CompileNLightDevice)
        platformExtension.CompilationMethods.Add(GetType(NLightProfile), AddressOf CompileNLightProfile)
        platformExtension.CompilationMethods.Add(GetType(NLightChannel), AddressOf CompileNLightChannel)
        platformExtension.CompilationMethods.Add(GetType(GenericNLightChannel), AddressOf CompileGenericNLightChannel)
    End Sub

    ''' <summary>
    ''' Emits the instructions that read or write one nLight object of a device block. The object is
    ''' found by the prefix of the port name, and its one-based index is pushed before each device
    ''' access. No instructions are emitted for the node when the resource index check fails.
    ''' </summary>
    Private Sub CompileNLightDevice(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
        ' The implicit conversion relies on RegisterMethods having keyed this handler to
        ' NLightDevice.
        Dim device As NLightDevice = node.Block

        ' Only when IPCompilation.VerifyResourceIndex returns True is any instruction emitted;
        ' otherwise the method ends with no output.
        If IPCompilation.VerifyResourceIndex(compiler, node.Block) Then
            Dim resource As NLightDeviceResource = device.IndexProperty.Resource
            Dim objectName = port.Name
            ' Port names may carry a suffix after a dot, and only the first non-empty
            ' dot-separated part is kept: "Lamp.Fault" becomes "Lamp", and ".Fault" becomes
            ' "Fault" because empty entries are dropped.
            If objectName.Contains(".") Then
                objectName = objectName.Split(New String() {"."}, StringSplitOptions.RemoveEmptyEntries)(0)
            End If
            ' GetObject may give Nothing when the resource has no object by this name; the next
            ' line handles that case.
            Dim nLightObject = resource.GetObject(objectName)
            ' Object indices are held zero-based and pushed one-based, so Index 4 is pushed as 5.
            ' When the object is missing or its status is not InSync, -1 is pushed instead, so the
            ' emitted code still gets an index operand.
            Dim objectIndex = If(nLightObject IsNot Nothing AndAlso nLightObject.InSyncStatusProperty.Value = NLightConfigurationInSyncStatus.InSync, nLightObject.Index + 1, -1)
            ' Write mode always targets the value element, and the port suffix is not consulted,
            ' so a write through a port ending in Fault still goes to the object's value. The
            ' index is pushed last, so it is on top of the stack when PopDevice runs.
            If generationMode = InstructionGenerationMode.WriteValue Then
                'Push the Index 
                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & objectIndex & " to specify the index of the element to write.", New IPDataParameter(objectIndex)))

                'write the element
                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Write the value of NLight object " & objectName, New LiteralParameter(CInt(NLightMemoryElement.NLightDeviceObjectValue), 2)))

            Else
                ' Select Case True tests the cases in order and the first True one wins. The
                ' NumberOutput identity check comes first. The suffix tests use EndsWith, which is
                ' case-sensitive.
                Select Case True
                    ' The number output yields the block's own one-based index as a constant; no
                    ' device element is read and objectIndex is not used.
                    Case port Is device.NumberOutput
                        'Push the index to the stack the Index 
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & device.Index + 1 & " to specify the index of the element to read.", New IPDataParameter(device.Index + 1)))
                    ' OutOfService is bit 3 of the status flags: the flags word is shifted right
                    ' by 3 and masked with 1. For flags 10 (binary 1010) the result is 1. For
                    ' flags 6 (binary 0110) it is 0.
                    Case port.Name.EndsWith("OutOfService")
                        'Push the Index 
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & objectIndex & " to specify the index of the element to read.", New IPDataParameter(objectIndex)))

                        ' Read the Status Flags
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of NLight object " & objectName, New LiteralParameter(CInt(NLightMemoryElement.NLightDeviceObjectStatusFlags), 2)))
                        ' Shift by 3 bits (right)
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push 3 to specify the number of bits to shift.", New IPDataParameter(3)))
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
                        ' Masking with 1 reduces the shifted flags to a 0 or 1 result, whatever
                        ' the higher flag bits hold.
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push 1 to mask the bit.", New IPDataParameter(1)))
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))
                    ' Fault is bit 1 of the status flags. Flags 6 (binary 0110) shifted right by 1
                    ' gives 3, and masking gives 1. Flags 8 (binary 1000) gives 4, and masking
                    ' gives 0.
                    Case port.Name.EndsWith("Fault")
                        'Push the Index 
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & objectIndex & " to specify the index of the element to read.", New IPDataParameter(objectIndex)))

                        ' Read the Status Flags
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of NLight object " & objectName, New LiteralParameter(CInt(NLightMemoryElement.NLightDeviceObjectStatusFlags), 2)))
                        ' Shift by 1 bit (right)
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push 1 to specify the number of bits to shift.", New IPDataParameter(1)))
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push 1 to mask the bit.", New IPDataParameter(1)))
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))
                    ' Reliability and Update read their own elements directly with no bit
                    ' manipulation, so the pushed result is whatever the device holds for that
                    ' element.
                    Case port.Name.EndsWith("Reliability")
                        'Push the Index 
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & objectIndex & " to specify the index of the element to read.", New IPDataParameter(objectIndex)))

                        'read the element
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Reliability of NLight object " & objectName, New LiteralParameter(CInt(NLightMemoryElement.NLightDeviceObjectReliability), 2)))
                    ' A name is read as Update only if no earlier suffix matched. A port ending in
                    ' FaultUpdate is read as Update, while one ending in UpdateFault takes the
                    ' Fault branch above.
                    Case port.Name.EndsWith("Update")
                        'Push the Index 
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & objectIndex & " to specify the index of the element to read.", New IPDataParameter(objectIndex)))

                        'read the element
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Update of NLight object " & objectName, New LiteralParameter(CInt(NLightMemoryElement.NLightDeviceObjectUpdateReceived), 2)))
                    ' Any other port, including one whose name has no recognised suffix, reads the
                    ' object's value element.
                    Case Else
                        'Push the Index 
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & objectIndex & " to specify the index of the element to read.", New IPDataParameter(objectIndex)))

                        'read the element
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the value of NLight object " & objectName, New LiteralParameter(CInt(NLightMemoryElement.NLightDeviceObjectValue), 2)))
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Follows the same emission scheme as CompileNLightDevice, but resolves objects through the
    ''' profile's NLightProfileResource and reads or writes the NLightProfileObject memory elements.
    ''' Branch order and bit positions match the device handler, so a change to one handler's logic
    ''' usually belongs in the others too.
    ''' </summary>
    Private Sub CompileNLightProfile(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
        ' The implicit conversion relies on this handler being registered only for NLightProfile.
        Dim profile As NLightProfile = node.Block
        ' Nothing is emitted when the resource index check returns False.
        If IPCompilation.VerifyResourceIndex(compiler, node.Block) Then
            Dim resource As NLightProfileResource = profile.IndexProperty.Resource
            Dim objectName = port.Name
            If objectName.Contains(".") Then
                objectName = objectName.Split(New String() {"."}, StringSplitOptions.RemoveEmptyEntries)(0)
            End If
            Dim nLightObject = resource.GetObject(objectName)
            ' Gives -1 when the named object is missing or not InSync, and otherwise its
            ' zero-based Index plus 1.
            Dim objectIndex = If(nLightObject IsNot Nothing AndAlso nLightObject.InSyncStatusProperty.Value = NLightConfigurationInSyncStatus.InSync, nLightObject.Index + 1, -1)
            ' Writes always go to NLightProfileObjectValue, whatever the port suffix.
            If generationMode = InstructionGenerationMode.WriteValue Then
                'Push the Index 
                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & objectIndex & " to specify the index of the element to write.", New IPDataParameter(objectIndex)))

                'write the element
                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Write the value of NLight object " & objectName, New LiteralParameter(CInt(NLightMemoryElement.NLightProfileObjectValue), 2)))
            Else
                Select Case True
                    ' profile.Index + 1 is the profile block's own index, which is separate from
                    ' objectIndex of the named object.
                    Case port Is profile.NumberOutput
                        'Push the index to the stack the Index 
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & profile.Index + 1 & " to specify the index of the element to read.", New IPDataParameter(profile.Index + 1)))
                    ' Pushes bit 3 of the profile object's status flags as 0 or 1; for flags 8
                    ' (binary 1000) the result is 1.
                    Case port.Name.EndsWith("OutOfService")
                        'Push the Index 
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & objectIndex & " to specify the index of the element to read.", New IPDataParameter(objectIndex)))

                        ' Read the Status Flags
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of NLight object " & objectName, New LiteralParameter(CInt(NLightMemoryElement.NLightProfileObjectStatusFlags), 2)))
                        ' Shift by 3 bits (right)
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push 3 to specify the number of bits to shift.", New IPDataParameter(3)))
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push 1 to mask the bit.", New IPDataParameter(1)))
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))
                    ' Pushes bit 1 of the same flags word; for flags 2 (binary 0010) the result is
                    ' 1, and for flags 8 it is 0.
                    Case port.Name.EndsWith("Fault")
                        'Push the Index 
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & objectIndex & " to specify the index of the element to read.", New IPDataParameter(objectIndex)))

                        ' Read the Status Flags
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of NLight object " & objectName, New LiteralParameter(CInt(NLightMemoryElement.NLightProfileObjectStatusFlags), 2)))
                        ' Shift by 1 bit (right)
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push 1 to specify the number of bits to shift.", New IPDataParameter(1)))
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push 1 to mask the bit.", New IPDataParameter(1)))
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))
                    Case port.Name.EndsWith("Reliability")
                        'Push the Index 
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & objectIndex & " to specify the index of the element to read.", New IPDataParameter(objectIndex)))

                        'read the element
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Reliability of NLight object " & objectName, New LiteralParameter(CInt(NLightMemoryElement.NLightProfileObjectReliability), 2)))
                    ' Reached only when none of the earlier suffixes matched, so the order of
                    ' cases decides which element a combined suffix reads.
                    Case port.Name.EndsWith("Update")
                        'Push the Index 
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & objectIndex & " to specify the index of the element to read.", New IPDataParameter(objectIndex)))

                        'read the element
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Update of NLight object " & objectName, New LiteralParameter(CInt(NLightMemoryElement.NLightProfileObjectUpdateReceived), 2)))
                    ' Unrecognised suffixes, or no suffix at all, fall back to reading the profile
                    ' object's value.
                    Case Else
                        'Push the Index 
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & objectIndex & " to specify the index of the element to read.", New IPDataParameter(objectIndex)))

                        'read the element
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the value of NLight object " & objectName, New LiteralParameter(CInt(NLightMemoryElement.NLightProfileObjectValue), 2)))
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Follows the same scheme as the device and profile handlers for a channel block, using
    ''' NLightChannelResource for the lookup and the NLightChannelObject memory elements for each
    ''' access.
    ''' </summary>
    Private Sub CompileNLightChannel(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
        ' The implicit conversion relies on this handler being registered only for NLightChannel.
        Dim channel As NLightChannel = node.Block
        ' Nothing is emitted for the node when the resource index check returns False.
        If IPCompilation.VerifyResourceIndex(compiler, node.Block) Then
            Dim resource As NLightChannelResource = channel.IndexProperty.Resource
            Dim objectName = port.Name
            If objectName.Contains(".") Then
                objectName = objectName.Split(New String() {"."}, StringSplitOptions.RemoveEmptyEntries)(0)
            End If
            Dim nLightObject = resource.GetObject(objectName)
            ' Object Index 0 is pushed as 1. A missing or not-InSync object is pushed as -1.
            Dim objectIndex = If(nLightObject IsNot Nothing AndAlso nLightObject.InSyncStatusProperty.Value = NLightConfigurationInSyncStatus.InSync, nLightObject.Index + 1, -1)
            ' Writes always target NLightChannelObjectValue, with the index pushed on top just
            ' before PopDevice.
            If generationMode = InstructionGenerationMode.WriteValue Then
                'Push the Index 
                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & objectIndex & " to specify the index of the element to write.", New IPDataParameter(objectIndex)))

                'write the element
                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Write the value of NLight object " & objectName, New LiteralParameter(CInt(NLightMemoryElement.NLightChannelObjectValue), 2)))
            Else
                Select Case True
                    ' Pushes the channel block's own one-based index as a constant, with no device
                    ' read.
                    Case port Is channel.NumberOutput
                        'Push the index to the stack the Index 
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & channel.Index + 1 & " to specify the index of the element to read.", New IPDataParameter(channel.Index + 1)))
                    ' Extracts bit 3 of the channel object's status flags: flags 9 (binary 1001)
                    ' shifted right by 3 gives 1, and masking keeps 1.
                    Case port.Name.EndsWith("OutOfService")
                        'Push the Index 
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & objectIndex & " to specify the index of the element to read.", New IPDataParameter(objectIndex)))

                        ' Read the Status Flags
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of NLight object " & objectName, New LiteralParameter(CInt(NLightMemoryElement.NLightChannelObjectStatusFlags), 2)))
                        ' Shift by 3 bits (right)
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push 3 to specify the number of bits to shift.", New IPDataParameter(3)))
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push 1 to mask the bit.", New IPDataParameter(1)))
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))
                    ' Extracts bit 1: flags 9 (binary 1001) shifted right by 1 gives 4, and
                    ' masking gives 0.
                    Case port.Name.EndsWith("Fault")
                        'Push the Index 
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & objectIndex & " to specify the index of the element to read.", New IPDataParameter(objectIndex)))

                        ' Read the Status Flags
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of NLight object " & objectName, New LiteralParameter(CInt(NLightMemoryElement.NLightChannelObjectStatusFlags), 2)))
                        ' Shift by 1 bit (right)
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push 1 to specify the number of bits to shift.", New IPDataParameter(1)))
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push 1 to mask the bit.", New IPDataParameter(1)))
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))
                    ' Reliability is a plain element read, so no shift or mask follows the
                    ' PushDevice.
                    Case port.Name.EndsWith("Reliability")
                        'Push the Index 
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & objectIndex & " to specify the index of the element to read.", New IPDataParameter(objectIndex)))

                        'read the element
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Reliability of NLight object " & objectName, New LiteralParameter(CInt(NLightMemoryElement.NLightChannelObjectReliability), 2)))
                    Case port.Name.EndsWith("Update")
                        'Push the Index 
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & objectIndex & " to specify the index of the element to read.", New IPDataParameter(objectIndex)))

                        'read the element
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Update of NLight object " & objectName, New LiteralParameter(CInt(NLightMemoryElement.NLightChannelObjectUpdateReceived), 2)))
                    ' Every port not matched above reads the channel object's value element.
                    Case Else
                        'Push the Index 
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & objectIndex & " to specify the index of the element to read.", New IPDataParameter(objectIndex)))

                        'read the element
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the value of NLight object " & objectName, New LiteralParameter(CInt(NLightMemoryElement.NLightChannelObjectValue), 2)))
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles a channel whose number is only known at run time. Instead of looking up an object in
    ''' a resource, it maps the port's object name to an nLight feature and builds the object number
    ''' by arithmetic on the stack. No VerifyResourceIndex call and no InSync check are made here.
    ''' </summary>
    Private Sub CompileGenericNLightChannel(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
        Dim genericChannel As GenericNLightChannel = node.Block
        ' The NumberInput port gets no instructions; every other port is treated as an object
        ' access.
        If port IsNot genericChannel.NumberInput Then
            Dim objectName = port.Name
            If objectName.Contains(".") Then
                ' Keeps only the first non-empty dot-separated part, so "Dim.Fault" is matched
                ' against features as "Dim".
                objectName = objectName.Split(New String() {"."}, StringSplitOptions.RemoveEmptyEntries)(0)
            End If
            ' Both values start at -1 as a not-found marker, which is checked after the loop.
            Dim baseObjectIdentifier As Integer = -1
            Dim objectOffset As Integer = -1

            ' The loop stops at the first feature that matches, so the order of the enumeration's
            ' values decides which feature wins if two share a short form.
            For Each feature In [Enum].GetValues(GetType(NLightFeature))
                Dim featureType = NLightFeatureHelper.GetFeatureResourceType(CType(feature, NLightFeature))
                ' A feature matches only when its resource type is assignable to
                ' NLightChannelBacnetObjectResource and its short form equals objectName ignoring
                ' case, so "lamp" and "Lamp" select the same feature.
                If GetType(NLightChannelBacnetObjectResource).IsAssignableFrom(featureType) AndAlso String.Equals(objectName, NLightFeatureHelper.ShortFormatFeature(CType(feature, NLightFeature)), StringComparison.OrdinalIgnoreCase) Then
                    ' The return value reports whether the feature has an identifier offset. A
                    ' matching feature without one stops compilation with
                    ' InvalidOperationException.
                    If Not NLightFeatureHelper.GetFeatureObjectIdentifierOffset(CType(feature, NLightFeature), objectOffset) Then
                        Throw New InvalidOperationException(String.Format("nLight feature '{0}' does not provide an ObjectIdentifierOffset", feature.ToString()))
                    End If
                    ' The feature's minimum identifier becomes the base added to every channel's
                    ' scaled number.
                    baseObjectIdentifier = NLightObjectIdentifierHelper.GetFeatureMinIdentifier(CType(feature, NLightFeature))
                    Exit For
                End If
            Next

            ' Either marker still at -1 means no feature matched the name, or the base lookup
            ' itself gave -1. Compilation then stops with an exception instead of emitting an
            ' address.
            If baseObjectIdentifier = -1 OrElse objectOffset = -1 Then
                Throw New InvalidOperationException(String.Format("Failed to identifiy nLight channel feature '{0}' identifier", objectName))
            End If

            'Push the index to the stack 
            compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push 100 to specify the nLight channel multiplier.", New IPDataParameter(100)))
            ' The channel number must already be on the stack, and multiplying it by the pushed
            ' 100 spaces channels 100 object numbers apart. With hypothetical values of channel 2,
            ' base 1000 and offset 3, the emitted code computes 2 * 100 + 1000 + 3 = 1203.
            compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Multiplication, "Compute the nLight channel offset"))
            compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & baseObjectIdentifier & " to specify the offset of all nLight channels.", New IPDataParameter(baseObjectIdentifier)))
            ' Adding the base after scaling keeps the base outside the multiplication; reversing
            ' these steps would multiply the base by 100 as well.
            compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Addition, "Compute the rebased nLight channel offset"))
            compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & objectOffset & " to specify the offset of " & objectName & " object.", New IPDataParameter(objectOffset)))
            ' After this addition, the single computed object number sits on top of the stack in
            ' place of the index that the other handlers push.
            compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Addition, "Compute the " & objectName & " object number"))

            ' Writes go to the value element only, with the computed object number as the index
            ' operand. No separate index push is made.
            If generationMode = InstructionGenerationMode.WriteValue Then
                'write the element
                compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Write the value of " & objectName & "NLight object", New LiteralParameter(CInt(NLightMemoryElement.NLightChannelObjectValue), 2)))

            Else
                ' Uses the same case order and bit layout as the other handlers: OutOfService is
                ' bit 3 and Fault is bit 1 of the channel status flags. Reliability and Update are
                ' read directly, and anything else reads the value.
                Select Case True
                    ' For flags 12 (binary 1100), shifting right by 3 gives 1 and masking keeps 1.
                    Case port.Name.EndsWith("OutOfService")
                        ' Read the Status Flags
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of " & objectName & " NLight object", New LiteralParameter(CInt(NLightMemoryElement.NLightChannelObjectStatusFlags), 2)))
                        ' Shift by 3 bits (right)
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push 3 to specify the number of bits to shift.", New IPDataParameter(3)))
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push 1 to mask the bit.", New IPDataParameter(1)))
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))
                    ' For flags 12 (binary 1100), shifting right by 1 gives 6 and masking gives 0.
                    Case port.Name.EndsWith("Fault")
                        ' Read the Status Flags
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of " & objectName & " NLight object", New LiteralParameter(CInt(NLightMemoryElement.NLightChannelObjectStatusFlags), 2)))
                        ' Shift by 1 bit (right)
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push 1 to specify the number of bits to shift.", New IPDataParameter(1)))
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push 1 to mask the bit.", New IPDataParameter(1)))
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))
                    Case port.Name.EndsWith("Reliability")
                        'read the element
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Reliability of " & objectName & " NLight object", New LiteralParameter(CInt(NLightMemoryElement.NLightChannelObjectReliability), 2)))
                    ' Matched only when no earlier suffix fits, so a name ending in UpdateFault is
                    ' still read as a Fault bit.
                    Case port.Name.EndsWith("Update")
                        'read the element
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Update of " & objectName & " NLight object", New LiteralParameter(CInt(NLightMemoryElement.NLightChannelObjectUpdateReceived), 2)))
                    ' Any other suffix, or no suffix, reads the value element of the computed
                    ' channel object.
                    Case Else
                        'read the element
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the value of " & objectName & " NLight object", New LiteralParameter(CInt(NLightMemoryElement.NLightChannelObjectValue), 2)))
                End Select
            End If
        End If
    End Sub

End Class
End Namespace
