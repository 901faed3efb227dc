' Models an extension module whose ExtensionId picks a definition from GenericExtensionManager,
' and keeps a set of owned register resources built from that definition's register list. Changing
' the id deletes the old registers and creates new ones through the ResourceManager, linking each
' by a SingleOwnership relation. A register's module number is the definition's
' StaticExtensionIndex when it is non-negative, otherwise this resource's Index, and it is
' renumbered when the index changes. Device configuration first validates the id against the
' extensions the platform supports. It then concatenates the binary data of every register slot up
' to the platform maximum and writes it with a single FTP file write.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace Configuration.ShortStack
    ''' <summary>
    ''' Represents a generic extension device module.
    ''' </summary>
    <Serializable(), Description("Subnet Extension")> _
    <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic)> _
    <ResourceConfigurationInfo("GenericExtension")> _
    Public Class ShortStackGenericExtensionResource
        Inherits ShortStackResource

        ''' <summary>
        ''' Backed by the "ExtensionId" entry that InitializeProperties adds to Properties; reading
        ''' it before that entry exists fails the cast.
        ''' </summary>
        Public ReadOnly Property ExtensionId As ScalarProperty
            Get
                Return CType(MyBase.Properties("ExtensionId"), ScalarProperty)
            End Get
        End Property

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)
            ' Registers are rebuilt only when a ResourceManager is attached, because creating
            ' resources and relations needs it; the base handler runs in every case.
            If e.Property Is ExtensionId AndAlso ResourceManager IsNot Nothing Then
                AssignGenericExtensionResources()
            End If

            MyBase.OnResourcePropertyChanged(e)
        End Sub

        Private Sub AssignGenericExtensionResources()
            ' When the lookup returns Nothing, for example for an id no definition has, neither
            ' the properties nor the registers are touched.
            Dim genericExtensionInfo As GenericExtensionInfo = GenericExtensionManager.GetGenericExtensionInfo(CInt(ExtensionId.Value))
            If genericExtensionInfo IsNot Nothing Then
                ConfigureProperties(genericExtensionInfo)

                AssignGenericExtensionRegisterResources(genericExtensionInfo)
            End If
        End Sub

        Private Sub AssignGenericExtensionRegisterResources(ByVal extensionInfo As GenericExtensionInfo)
            ' Every register previously owned is deleted first, so switching ids never leaves
            ' registers from the old definition alongside the new ones.
            For Each relation As ResourceRelationship In GetRelationsAsSource(GetType(ShortStackGenericExtensionRegisterResource))
                relation.ToResource.Delete()
            Next

            For Each registerInfo As GenericExtensionRegisterInfo In extensionInfo.GenericExtensionRegisterDataInfos
                ' CreateNextResource can return Nothing, which is checked; that register is then
                ' skipped and the loop continues.
                Dim resource As ShortStackGenericExtensionRegisterResource = DirectCast(ResourceManager.CreateNextResource(GetType(ShortStackGenericExtensionRegisterResource), Nothing), ShortStackGenericExtensionRegisterResource)
                If resource IsNot Nothing Then
                    resource.ConfigureProperties(registerInfo)
                    ' With StaticExtensionIndex 2 the module number is 2 whatever Index is; with
                    ' -1 and Index 5 it is 5.
                    resource.ModuleNumber.Value = If(extensionInfo.StaticExtensionIndex >= 0, extensionInfo.StaticExtensionIndex, Index)
                    resource.ProgrammerName.Value = registerInfo.Name
                    resource.Save()
                    ' These relations are what GetRelationsAsSource finds later for deletion, name
                    ' lookup and renumbering.
                    ResourceManager.AddRelation(Me, resource, ResourceRelationshipType.SingleOwnership)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Uses the same rule as register creation, and returns -1 when no definition matches the
        ''' current id.
        ''' </summary>
        Public Function GetModuleNumber() As Integer
            Dim extensionInfo As GenericExtensionInfo = GenericExtensionManager.GetGenericExtensionInfo(CInt(ExtensionId.Value))
            If extensionInfo IsNot Nothing Then
                Return If(extensionInfo.StaticExtensionIndex >= 0, extensionInfo.StaticExtensionIndex, Index)
            Else
                Return -1
            End If
        End Function

        Public Sub ConfigureProperties(ByVal moduleInfo As GenericExtensionInfo)
            If moduleInfo IsNot Nothing Then
                Name = moduleInfo.Name
            End If

            ' Runs even when moduleInfo is Nothing, and needs ResourceManager and its Project to
            ' be set.
            ChangeMeasurementSystem(ResourceManager.Project.MeasurementSystem)
        End Sub

        Protected Overrides Sub InitializeProperties()
            ' The initial value -1 fails ValidateExtensionId unless some supported extension has
            ' that id.
            Properties.Add(New ScalarProperty(Me, "ExtensionId", ScalarPropertyType.SignedInteger8Bits))
            ExtensionId.Value = -1
            ExtensionId.ResourceDrivenUserTrigger = True

            ' Make sure all of the properties are excluded from the binary stream
            For Each genericModuleProp As ResourceProperty In Properties
                genericModuleProp.IncludeInBinaryStream = False
            Next

            Save()
        End Sub

        Public Overrides Function CanCopyTo(ByVal resource As ConfigurableResource) As Boolean
            If MyBase.CanCopyTo(resource) Then
                ' IsConfigurationSupported always returns True, so the result equals the base
                ' check.
                Return IsConfigurationSupported(resource)
            Else
                Return False
            End If
        End Function

        Public Overrides Sub ValidateConfiguration(ByVal platform As Platforms.Platform)
            ' The id is checked before the base validation, so an unsupported id throws
            ' InvalidConfigurationException first.
            ValidateExtensionId()
            MyBase.ValidateConfiguration(platform)
        End Sub

        Public Sub ValidateExtensionId()
            Dim isValid As Boolean = False

            ' Linear search over the extensions supported for this platform and its template's
            ' extension device names; the first equal id ends the search.
            For Each info As GenericExtensionInfo In GenericExtensionManager.GetSupportedGenericExtensions(DevicePlatform, ShortStackDeviceTemplateManager.Instance.GetSupportedExtensionDeviceNames(DevicePlatform))
                If ExtensionId.Value = info.ExtensionId Then
                    isValid = True
                    Exit For
                End If
            Next

            If Not isValid Then
                Throw New InvalidConfigurationException(String.Format("{0}: The extension id '{1}' is invalid or not supported by the device's type.", GetDefaultNameToDisplay(), ExtensionId.Value))
            End If
        End Sub

        Private Function IsConfigurationSupported(ByVal resource As ConfigurableResource) As Boolean
            Return True
        End Function

        Protected Overrides Sub InternalConfigureDevice(ByVal platform As Platform)
            ' Validation runs even when the device is offline, so an invalid id throws before any
            ' online check.
            ValidateConfiguration(platform)

            If platform.DeviceIsOnline Then
                ' A blank register with index -1 fills the slots that have no resource, so each
                ' slot contributes its bytes in index order.
                Dim resource As New ShortStackGenericExtensionRegisterResource(-1)
                resource.SetResourceManager(ResourceManager, False)

                Dim configData As New List(Of Byte)()
                ' With a maximum of 8 and registers only at indices 0 and 3, slots 1, 2 and 4 to 7
                ' use the blank register's data, giving eight blocks in index order.
                For i As Integer = 0 To DevicePlatform.GetMaximumNumberOfResource(GetType(ShortStackGenericExtensionRegisterResource)) - 1
                    Dim genericExtensionResource As ShortStackGenericExtensionRegisterResource = DirectCast(ResourceManager.GetResourceInfo(GetType(ShortStackGenericExtensionRegisterResource), i, True), ShortStackGenericExtensionRegisterResource)
                    If genericExtensionResource Is Nothing Then
                        genericExtensionResource = resource
                    End If

                    configData.AddRange(CType(genericExtensionResource.GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData)
                Next

                ' The "GenericExtensionRegister" memory-map entry supplies the file id and offset;
                ' the whole buffer goes out in one call.
                Dim memMapEntry As MemoryMapEntry = CType(DirectCast(platform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent).GetEntry("GenericExtensionRegister")
                platform.Device.GetService(Of ILonService)().WriteFtpFile(memMapEntry.FileId, memMapEntry.FileOffset, configData.ToArray())

                ' Reached only if the write returns normally; an exception from it skips this
                ' notification.
                OnSuccessfulConfigurationWrite(platform)
            End If
        End Sub

        Public Function GetExtensionDisplayName() As String
            Try
                ' Any exception, including the NullReferenceException when no definition matches,
                ' yields an empty string.
                Return GenericExtensionManager.GetGenericExtensionInfo(CInt(ExtensionId.Value)).Name
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Searches owned registers with the given direction. Bit and Update registers match
        ''' against their bitfield names, the others against ProgrammerName. The first match wins;
        ''' Nothing means no match.
        ''' </summary>
        Public Function GetRegisterResourceByName(ByVal name As String, ByVal direction As GenericExtensionRegisterDirection) As ShortStackGenericExtensionRegisterResource
            For Each relation As ResourceRelationship In GetRelationsAsSource(GetType(ShortStackGenericExtensionRegisterResource))
                Dim resource As ShortStackGenericExtensionRegisterResource = DirectCast(relation.ToResource, ShortStackGenericExtensionRegisterResource)
                If resource.RegisterResourceInfo.Direction = direction Then
                    ' If the data type is set to Bit or Update
                    If resource.DataType = GenericExtensionRegisterDataType.Bit OrElse resource.DataType = GenericExtensionRegisterDataType.Update Then
                        For Each currentBit As GenericExtensionBitfieldInfo In resource.RegisterResourceInfo.Bitfields
                            ' Then check if the name matches the individual bit name
                            If currentBit.Name = name Then
                                Return resource
                            End If
                        Next
                        ' Skips the ProgrammerName comparison, so a Bit or Update register is
                        ' found only by one of its bitfield names.
                        Continue For
                    End If

                    ' Otherwise, for the other data types, do a simple comparison with the resource name.
                    If DirectCast(relation.ToResource, ShortStackGenericExtensionRegisterResource).ProgrammerName.Value = name Then
                        Return DirectCast(relation.ToResource, ShortStackGenericExtensionRegisterResource)
                    End If
                End If
            Next

            Return Nothing
        End Function

        Protected Overrides Sub OnIndexChanged(ByVal oldIndex As Integer, ByVal newIndex As Integer)
            MyBase.OnIndexChanged(oldIndex, newIndex)

            ' The base handler runs first, then the owned registers are renumbered.
            UpdateRegisterResourceModuleNumber(oldIndex, newIndex)
        End Sub

        Private Sub UpdateRegisterResourceModuleNumber(ByVal oldIndex As Integer, ByVal newIndex As Integer)
            Dim info As GenericExtensionInfo = GenericExtensionManager.GetGenericExtensionInfo(CInt(ExtensionId.Value))

            ' Registers of a definition with a static index keep their fixed number; only the
            ' others follow newIndex.
            If info IsNot Nothing AndAlso info.StaticExtensionIndex < 0 Then
                For Each relation As ResourceRelationship In GetRelationsAsSource(GetType(ShortStackGenericExtensionRegisterResource))
                    DirectCast(relation.ToResource, ShortStackGenericExtensionRegisterResource).ModuleNumber.Value = newIndex
                    ' Only the ModuleNumber property is saved, not the whole register resource.
                    DirectCast(relation.ToResource, ShortStackGenericExtensionRegisterResource).ModuleNumber.Save()
                Next
            End If
        End Sub

    End Class
End Namespace
