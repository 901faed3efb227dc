' Models one register of a generic BACnet extension module as a configurable resource whose
' properties (module number, register type, address, packed options, default value, programmer
' name) are filled from a GenericExtensionRegisterInfo. The register is owned through a relation
' by a BacnetGenericExtensionResource. It recovers its register info lazily by asking that owner
' for its ExtensionId, looking up the extension catalogue and matching the register whose Name
' equals ProgrammerName. ConfigureProperties is the single point that copies an info object into
' the properties. The register info is not serialized and is rebuilt on demand, for instance
' before configuration data is produced.
Imports System.Linq
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Network.Data.Bacnet.Services

Namespace Configuration.Bacnet

    ''' <summary>
    ''' Represents a BACnet subnet
    ''' </summary>
    <SerializableAttribute()>
    <ComponentModel.Description("Subnet Extension Register")>
    <IncludeInStatistics(True)>
    <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic)>
    <ResourceConfigurationInfo("GenericExtensionRegister")>
    Public Class BacnetGenericExtensionRegisterResource
        Inherits BacnetResource

#Region " Attributes "

        ''' <summary>
        ''' Kept out of serialization; after deserialization it is Nothing and the
        ''' RegisterResourceInfo getter rebuilds it from the owning extension.
        ''' </summary>
        <NonSerialized>
        Private m_RegisterResourceInfo As GenericExtensionRegisterInfo

#End Region

#Region " Properties "

        ''' <summary>
        ''' Gets the module number property
        ''' </summary>
        Public ReadOnly Property ModuleNumber() As ScalarProperty
            Get
                Return DirectCast(Properties("ModuleNumber"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property Address() As ScalarProperty
            Get
                Return DirectCast(Properties("Address"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property Options() As ExtendedBitFieldProperty
            Get
                Return DirectCast(Properties("Options"), ExtendedBitFieldProperty)
            End Get
        End Property

        Public ReadOnly Property ReadWrite() As Boolean
            Get
                ' Any non-zero value in the ReadWrite field counts as writable.
                Return Options.GetField("ReadWrite").Value <> 0
            End Get
        End Property

        Public ReadOnly Property Endianness() As Integer
            Get
                Return CInt(Options.GetField("Endianness").Value)
            End Get
        End Property

        Public ReadOnly Property [Default]() As ScalarProperty
            Get
                Return CType(Properties.Item("Default"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property DataType() As GenericExtensionRegisterDataType
            Get
                ' The raw field value is cast to the enum, so values outside the enum pass through
                ' unchecked.
                Return CType(Options.GetField("DataType").Value, GenericExtensionRegisterDataType)
            End Get
        End Property

        Public ReadOnly Property RegisterType As EnumerationProperty(Of GenericExtensionRegisterType)
            Get
                Return DirectCast(Properties("RegisterType"), EnumerationProperty(Of GenericExtensionRegisterType))
            End Get
        End Property


        ''' <summary>
        ''' The getter loads lazily: when the field is Nothing it runs
        ''' ReadRegisterConfigurationFromFile, which ends in ConfigureProperties and sets this
        ''' property. It still returns Nothing when there is no owning extension, the extension id
        ''' is unknown or no register name matches ProgrammerName.
        ''' </summary>
        Public Property RegisterResourceInfo As GenericExtensionRegisterInfo
            Get
                If m_RegisterResourceInfo Is Nothing Then
                    ReadRegisterConfigurationFromFile()
                End If
                Return m_RegisterResourceInfo
            End Get
            Set(value As GenericExtensionRegisterInfo)
                m_RegisterResourceInfo = value
            End Set
        End Property


        Public Overrides Property Active() As Boolean
            Get
                Return MyBase.Active
            End Get
            Set(value As Boolean)
                ' * Generic extension register resources should always be active since it is a port 
                ' * otherwise if not active, register properties will stay readonly whereas they are not and should be subject io input
                MyBase.Active = True
            End Set
        End Property


        <Braretix.Shared.Properties.SearchableProperty(False)>
        Public ReadOnly Property ProgrammerName() As StringProperty
            Get
                Return DirectCast(Properties("ProgrammerName"), StringProperty)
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

        Protected Overrides Sub InitializeProperties()
            ' Properties are added by name; the typed accessors above look them up with these
            ' exact strings, so a rename must change both.
            Me.Properties.Add(New ScalarProperty(Me, "ModuleNumber", ScalarPropertyType.UnsignedInteger8Bits))
            Me.Properties.Add(New EnumerationProperty(Of GenericExtensionRegisterType)(Me, "RegisterType", GenericExtensionRegisterType.RegisterTypeDiscreateInput))
            Me.Properties.Add(New ScalarProperty(Me, "Address", ScalarPropertyType.UnsignedInteger16Bits))

            ' The array gives one entry per bit field, and the three fields are renamed in order
            ' so GetField("DataType"), ("ReadWrite") and ("Endianness") can find them.
            Me.Properties.Add(New ExtendedBitFieldProperty(Me, "Options", {4, 1, 3}))
            Options.Bits(0).ChangeName("DataType")
            Options.Bits(1).ChangeName("ReadWrite")
            Options.Bits(2).ChangeName("Endianness")

            ' Default starts as a 32-bit real; ConfigureProperties may later retype it according
            ' to the register's data type.
            Me.Properties.Add(New ScalarProperty(Me, "Default", ScalarPropertyType.Real32Bits))
            Me.Properties.Add(New StringProperty(Me, "ProgrammerName"))

            ' 255 stays the module number until an owning extension supplies one through
            ' NotifyRelationAdded or its own assignment code.
            Me.ModuleNumber.Value = 255
            ' ProgrammerName is only used to match the register to its catalogue entry, so it is
            ' left out of the binary configuration.
            Me.ProgrammerName.IncludeInBinaryStream = False

            Me.Save()
        End Sub

        ''' <summary>
        ''' Configures this resource's properties using a <paramref name="resourceInfo"/>.
        ''' </summary>
        ''' <param name="resourceInfo">The generic extension register info</param>
        Public Overloads Sub ConfigureProperties(resourceInfo As GenericExtensionRegisterInfo)
            ' Set first so that later reads of RegisterResourceInfo return this object and do not
            ' trigger another lookup.
            Me.RegisterResourceInfo = resourceInfo

            Me.RegisterType.Value = resourceInfo.RegisterType

            Options.GetField("DataType").Value = CInt(resourceInfo.DataType)
            Options.GetField("ReadWrite").Value = If(resourceInfo.ReadWrite, 1, 0)
            Options.GetField("Endianness").Value = resourceInfo.Endianness

            ' This depends on the value of the property datatype 
            Select Case resourceInfo.DataType
                ' Example: a UByte register gets an unsigned 32-bit Default; an Int-like type
                ' falls into Case Else and gets a signed 32-bit Default. None and Float keep
                ' whatever type Default already has, which is Real32 after InitializeProperties.
                Case GenericExtensionRegisterDataType.ULong, GenericExtensionRegisterDataType.UInteger, GenericExtensionRegisterDataType.UByte
                    Me.Default.Type = ScalarPropertyType.UnsignedInteger32Bits

                Case GenericExtensionRegisterDataType.None, GenericExtensionRegisterDataType.Float
                    ' do nothing for now

                Case Else
                    Me.Default.Type = ScalarPropertyType.SignedInteger32Bits
            End Select

            ' Assigned after the type change so the value is stored under the new scalar type.
            Me.Default.Value = resourceInfo.DefaultValue
            Me.Address.Value = resourceInfo.Address

            ' Needs ResourceManager and its Project to be set; calling this on a resource without
            ' a manager fails here.
            Me.ChangeMeasurementSystem(Me.ResourceManager.Project.MeasurementSystem)
        End Sub

        Public Overrides Function CanCopyTo(resource As ConfigurableResource) As Boolean
            If Not MyBase.CanCopyTo(resource) Then
                Return False
            End If

            ' IsConfigurationSupported always returns True, so the result equals the base class
            ' check.
            Return Me.IsConfigurationSupported(resource)
        End Function

        Private Function IsConfigurationSupported(resource As ConfigurableResource) As Boolean
            ' No problem copying any type of BACnet object
            Return True
        End Function

        Public Overrides Function GetConfigurationData() As IResourceConfigurationData
            ' Refreshes the properties from the extension catalogue so the data produced by the
            ' base class reflects the current register definition.
            ReadRegisterConfigurationFromFile()
            Return MyBase.GetConfigurationData()
        End Function

        Private Sub ReadRegisterConfigurationFromFile()
            ' Only the first relation where this register is the target is used, and its source is
            ' cast to BacnetGenericExtensionResource; a source of another type makes the cast
            ' throw.
            If GetRelationsAsTarget().Count > 0 Then
                Dim moduleInfo As GenericExtensionInfo = GenericExtensionManager.GetGenericExtensionInfo(CType(GetRelationsAsTarget()(0).FromResource, BacnetGenericExtensionResource).ExtensionId.Value)
                If moduleInfo IsNot Nothing Then
                    For Each genericExtensionRegisterDataInfo As GenericExtensionRegisterInfo In moduleInfo.GenericExtensionRegisterDataInfos
                        ' The first register info whose Name equals ProgrammerName wins; if none
                        ' matches, the properties are left as they were.
                        If genericExtensionRegisterDataInfo.Name.Equals(Me.ProgrammerName.Value) Then
                            ConfigureProperties(genericExtensionRegisterDataInfo)
                            Return
                        End If
                    Next
                End If
            End If
        End Sub

        Public Function GetGenericExtensionResource() As BacnetGenericExtensionResource
            ' Same rule as ReadRegisterConfigurationFromFile: the first incoming relation's source
            ' is taken as the owner, or Nothing when there is none.
            If GetRelationsAsTarget().Count > 0 Then
                Return CType(GetRelationsAsTarget()(0).FromResource, BacnetGenericExtensionResource)
            End If

            Return Nothing
        End Function

        Public Overrides Function GetDefaultNameToDisplay() As String
            Return String.Format("{0} {1}", ResourceManager.GetResourceDisplayName(Me.GetType()), Me.GetIndexToDisplay())
        End Function
        ''' <summary>
        ''' Gets the bit-encoded register index of a given port
        ''' </summary>
        ''' <param name="name">The register resource name</param>
        ''' <returns>The register resource index (bit encoded)</returns>
        Public Function GetPortRegisterIndex(name As String) As Integer

            ' Only Bit and Update registers are split into bit fields; every other data type, or a
            ' name that matches no bit field, returns the plain resource Index.
            If DataType = GenericExtensionRegisterDataType.Bit OrElse DataType = GenericExtensionRegisterDataType.Update Then
                'Handle bitfields 
                For Each bitfieldInfo As GenericExtensionBitfieldInfo In RegisterResourceInfo.Bitfields
                    If bitfieldInfo.Name.Equals(name) Then
                        ' Packs length into bits 0–3, offset into bits 4–7 and the resource index
                        ' into bits 8–15; larger values are cut by the masks. Example: Length 3,
                        ' Offset 2, Index 5 gives 0x003 Or 0x020 Or 0x500 = 0x523 (1315).
                        Return (bitfieldInfo.Length And &HF) Or ((bitfieldInfo.Offset << 4) And &HF0) Or ((Me.Index << 8) And &HFF00)
                    End If
                Next
            End If
            ' Assign the port index to the property (Real32 => mocked to be convertible in a int32)
            Return Me.Index

        End Function

        Protected Friend Overrides Sub NotifyRelationAdded(relation As ResourceRelationship)
            MyBase.NotifyRelationAdded(relation)

            If TypeOf relation.FromResource Is BacnetGenericExtensionResource Then
                ' GetModuleNumber returns -1 when the owner's extension id is unknown, so the
                ' check below leaves the current module number untouched in that case.
                Dim moduleNumber As Double = DirectCast(relation.FromResource, BacnetGenericExtensionResource).GetModuleNumber()

                If moduleNumber >= 0 Then
                    Me.ModuleNumber.Value = moduleNumber
                    Me.ModuleNumber.Save()
                End If
            End If
        End Sub

#End Region

    End Class

End Namespace
