' Models a generic BACnet extension module selected by an ExtensionId from the extension
' catalogue, and keeps a set of owned BacnetGenericExtensionRegisterResource children in step with
' it. Changing ExtensionId renames the module, deletes its old registers and creates one register
' per catalogue register info, each linked by a single-ownership relation. Changing the module's
' index renumbers those registers unless the catalogue fixes a static module index. When the
' device is configured, the register data of every possible register slot is concatenated and
' written into the device file given by the "GenericExtensionRegister" memory map entry.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms
Imports System.Collections.Generic
Imports System.Linq
Imports System.Reflection
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services

Namespace Configuration.Bacnet

    ''' <summary>
    ''' Represents a BACnet subnet
    ''' </summary>
    <SerializableAttribute()>
    <ComponentModel.Description("Subnet Extension")>
    <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic)>
    <ResourceConfigurationInfo("GenericExtension")>
    Public Class BacnetGenericExtensionResource
        Inherits BacnetResource

#Region " Properties "

        ''' <summary>
        ''' Gets the extension id property
        ''' </summary>
        Public ReadOnly Property ExtensionId As ScalarProperty
            Get
                Return DirectCast(Properties("ExtensionId"), ScalarProperty)
            End Get
        End Property

#End Region

#Region " Methods "

        ''' <summary>
        ''' Initializes a new instance of a subnet resource
        ''' </summary>
        ''' <param name="index">The index of this resource</param>
        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub


        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            ' Skipped while no ResourceManager is attached, since rebuilding the registers needs
            ' it to create and relate resources.
            If ReferenceEquals(e.Property, ExtensionId) AndAlso ResourceManager IsNot Nothing Then
                ' Runs before the base notification, so handlers of the change already see the new
                ' name and register set.
                Me.AssignGenericExtensionResources()
            End If

            MyBase.OnResourcePropertyChanged(e)
        End Sub

        Private Sub AssignGenericExtensionResources()
            Dim info As GenericExtensionInfo = GenericExtensionManager.GetGenericExtensionInfo(ExtensionId.Value)

            ' An unknown extension id leaves the name and the existing registers unchanged.
            If info IsNot Nothing Then
                Me.ConfigureProperties(info)
                Me.AssignGenericExtensionRegisterResources(info)
            End If
        End Sub

        Private Sub AssignGenericExtensionRegisterResources(extensionInfo As GenericExtensionInfo)
            ' All previously owned registers are deleted before new ones are created, so a switch
            ' of extension never keeps registers of the old one.
            For Each relation As ResourceRelationship In Me.GetRelationsAsSource(GetType(BacnetGenericExtensionRegisterResource))
                relation.ToResource.Delete()
            Next

            For Each registerInfo As GenericExtensionRegisterInfo In extensionInfo.GenericExtensionRegisterDataInfos
                ' Takes the next free index for register resources; when no resource is returned
                ' that register info is skipped.
                Dim res As BacnetGenericExtensionRegisterResource = DirectCast(Me.ResourceManager.CreateNextResource(GetType(BacnetGenericExtensionRegisterResource), Nothing), BacnetGenericExtensionRegisterResource)

                If res IsNot Nothing Then
                    ' Configured before the module number and name are set, so
                    ' RegisterResourceInfo is already cached on the new register.
                    res.ConfigureProperties(registerInfo)

                    ' Default module number
                    res.ModuleNumber.Value = If(extensionInfo.StaticExtensionIndex >= 0, extensionInfo.StaticExtensionIndex, Me.Index)
                    ' ProgrammerName must equal the info name, because the register later finds
                    ' its info again by this name.
                    res.ProgrammerName.Value = registerInfo.Name
                    res.Save()

                    ' The relation makes this module the owner; the register's own lookups rely on
                    ' it being the first relation where the register is the target.
                    Me.ResourceManager.AddRelation(Me, res, ResourceRelationshipType.SingleOwnership)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Get module number of generic extension resource
        ''' </summary>
        ''' <returns></returns>
        Public Function GetModuleNumber() As Integer
            Dim moduleInfo As GenericExtensionInfo = GenericExtensionManager.GetGenericExtensionInfo(Me.ExtensionId.Value)

            If moduleInfo IsNot Nothing Then
                ' Same rule as for new registers: a static index of 0 or more wins, otherwise the
                ' resource index. An unknown extension id gives -1.
                Return If(moduleInfo.StaticExtensionIndex >= 0, moduleInfo.StaticExtensionIndex, index)
            End If

            Return -1
        End Function

        ''' <summary>
        ''' Configures this BACnet extension with a given <see cref="GenericExtensionInfo"/>.
        ''' </summary>
        ''' <param name="moduleInfo">The module info.</param>
        Public Sub ConfigureProperties(moduleInfo As GenericExtensionInfo)
            If moduleInfo IsNot Nothing Then
                Me.Name = moduleInfo.Name
            End If

            ' Needs ResourceManager and its Project; it runs even when moduleInfo is Nothing.
            Me.ChangeMeasurementSystem(Me.ResourceManager.Project.MeasurementSystem)
        End Sub

        Protected Overrides Sub InitializeProperties()
            ' Stored as a signed 8-bit value; -1 marks that no extension has been chosen yet.
            Me.Properties.Add(New ScalarProperty(Me, "ExtensionId", ScalarPropertyType.SignedInteger8Bits))
            Me.ExtensionId.Value = -1
            Me.ExtensionId.ResourceDrivenUserTrigger = True
            ' Every property is kept out of the binary stream, so this resource adds no bytes of
            ' its own; the device data comes from the registers written in
            ' InternalConfigureDevice.
            For Each propertyItem In Properties
                CType(propertyItem, ResourceProperty).IncludeInBinaryStream = False
            Next
            Me.Save()
        End Sub

        Public Overrides Function CanCopyTo(resource As ConfigurableResource) As Boolean
            If Not MyBase.CanCopyTo(resource) Then
                Return False
            End If

            Return Me.IsConfigurationSupported(resource)
        End Function

        Public Overrides Sub ValidateConfiguration(platform As Braretix.Gpl.Model.Platforms.Platform)
            MyBase.ValidateConfiguration(platform)
            Me.ValidateExtensionId()
        End Sub

        Public Sub ValidateExtensionId()
            Dim extensionIdFound As Boolean = False

            ' Looks for the id among the extensions the platform supports for its supported
            ' extension device names; the default -1 fails unless some entry uses that id.
            For Each infoItem As GenericExtensionInfo In GenericExtensionManager.GetSupportedGenericExtensions(Me.DevicePlatform, BacnetDeviceTemplateManager.Instance.GetSupportedExtensionDeviceNames(Me.DevicePlatform))
                If Me.ExtensionId.Value = infoItem.ExtensionId Then
                    extensionIdFound = True
                    Exit For
                End If
            Next

            If Not extensionIdFound Then
                ' Throwing here stops InternalConfigureDevice before anything is written to the
                ' device.
                Throw New InvalidConfigurationException(String.Format("{0}: The extension id '{1}' is invalid or not supported by the device's type.", Me.GetDefaultNameToDisplay, Me.ExtensionId.Value))
            End If
        End Sub

        Private Function IsConfigurationSupported(resource As ConfigurableResource) As Boolean
            ' No problem copying any type of BACnet object
            Return True
        End Function

        Protected Overrides Sub InternalConfigureDevice(platform As Braretix.Gpl.Model.Platforms.Platform)
            Me.ValidateConfiguration(platform)

            If platform.DeviceIsOnline Then
                ' A stand-alone register at index -1 supplies the data for slots that have no
                ' resource. It has no owning extension, so its lookup of register info finds
                ' nothing.
                Dim defaultRegisterItem As BacnetGenericExtensionRegisterResource = New BacnetGenericExtensionRegisterResource(-1)
                defaultRegisterItem.SetResourceManager(Me.ResourceManager, False)

                Dim registrerBinaryData As List(Of Byte) = New List(Of Byte)()

                ' Iterates over every slot up to the platform maximum, not just existing
                ' registers, so each slot contributes its data in index order.
                For currentRegisterIndex = 0 To Me.DevicePlatform.GetMaximumNumberOfResource(GetType(BacnetGenericExtensionRegisterResource)) - 1

                    ' Temporary hack (waiting for the UI to be able to fext info) 
                    ' => support the resource even if not instantiated
                    Dim ioResources = DirectCast(Me.ResourceManager.GetResourceInfo(GetType(BacnetGenericExtensionRegisterResource), currentRegisterIndex, True), BacnetGenericExtensionRegisterResource)
                    If ioResources Is Nothing Then
                        ioResources = defaultRegisterItem
                    End If

                    ' Each register refreshes its properties from the catalogue inside
                    ' GetConfigurationData before its binary data is produced.
                    registrerBinaryData.AddRange(DirectCast(ioResources.GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData)
                Next

                ' Write register content
                Dim entry As MemoryMapEntry = CType(CType(platform, BacnetPlatform).DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent).GetEntry("GenericExtensionRegister")
                Dim file As DeviceFile = platform.Device.GetService(Of IBacnetService).GetObject(Of DeviceFile)(entry.FileId)
                Dim offset As Integer = entry.FileOffset

                ' The write happens only when the device returns the file object.
                If file IsNot Nothing Then
                    CType(platform, BacnetPlatform).ConfigurationWriter.WriteFile(file, offset, True, registrerBinaryData.ToArray)
                End If

                Me.OnSuccessfulConfigurationWrite(platform)
            End If
        End Sub

        ''' <summary>
        ''' Gets the extension display name
        ''' </summary>
        ''' <returns>the extension display name</returns>
        Public Function GetExtensionDisplayName() As String
            Try
                Dim info As GenericExtensionInfo = GenericExtensionManager.GetGenericExtensionInfo(ExtensionId.Value)

                ' An unknown id makes info Nothing and the access throw; this and any other
                ' exception yield an empty string.
                Return info.Name
            Catch exception As Exception
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Gets a specific register resource
        ''' </summary>
        ''' <param name="name">The name of the resource</param>
        ''' <param name="direction">The direction of the resource }</param>
        ''' <returns>The register resource</returns>
        Public Function GetRegisterResourceByName(name As String, direction As GenericExtensionRegisterDirection) As BacnetGenericExtensionRegisterResource
            For Each relation As ResourceRelationship In Me.GetRelationsAsSource(GetType(BacnetGenericExtensionRegisterResource))
                Dim registerResource As BacnetGenericExtensionRegisterResource = DirectCast(relation.ToResource, BacnetGenericExtensionRegisterResource)

                ' Reading RegisterResourceInfo may trigger the register's lazy catalogue lookup.
                If registerResource.RegisterResourceInfo.Direction = direction Then
                    ' Bit and Update registers are matched by any of their bit field names, other
                    ' registers by ProgrammerName. The first owned register that matches is
                    ' returned.
                    If registerResource.DataType = GenericExtensionRegisterDataType.Bit OrElse
                            registerResource.DataType = GenericExtensionRegisterDataType.Update Then

                        For Each bitfieldInfo As GenericExtensionBitfieldInfo In registerResource.RegisterResourceInfo.Bitfields
                            If bitfieldInfo.Name = name Then
                                Return registerResource
                            End If
                        Next
                    Else
                        If DirectCast(relation.ToResource, BacnetGenericExtensionRegisterResource).ProgrammerName.Value = name Then
                            Return DirectCast(relation.ToResource, BacnetGenericExtensionRegisterResource)
                        End If
                    End If


                End If
            Next

            Return Nothing
        End Function

#End Region

#Region " Event Handlers "

        Protected Overrides Sub OnIndexChanged(oldIndex As Integer, newIndex As Integer)
            MyBase.OnIndexChanged(oldIndex, newIndex)
            ' Base handling runs first, then the owned registers are renumbered.
            UpdateRegisterResourceModuleNumber(oldIndex, newIndex)
        End Sub

        Private Sub UpdateRegisterResourceModuleNumber(oldIndex As Integer, newIndex As Integer)
            Dim moduleInfo As GenericExtensionInfo = GenericExtensionManager.GetGenericExtensionInfo(Me.ExtensionId.Value)
            ' Registers keep their module number when the catalogue fixes a static index or the
            ' extension id is unknown. Example: index changes from 1 to 4 with no static index, so
            ' every owned register gets ModuleNumber 4.
            If moduleInfo IsNot Nothing AndAlso moduleInfo.StaticExtensionIndex < 0 Then

                For Each relation As ResourceRelationship In GetRelationsAsSource(GetType(BacnetGenericExtensionRegisterResource))
                    CType(relation.ToResource, BacnetGenericExtensionRegisterResource).ModuleNumber.Value = newIndex
                    CType(relation.ToResource, BacnetGenericExtensionRegisterResource).ModuleNumber.Save()
                Next

            End If
        End Sub

#End Region

    End Class

End Namespace
