' Describes one point of a generic extension using Modbus-style attributes: address, address type,
' register type, data type, access type, default value, offset and length, each written as an XML
' attribute. The user Key is a plain field outside the property bag, carried only by custom
' serialization and CopyTo. The unit and enum offset are looked up in GenericExtensionManager by
' the owning IPGenericExtensionResource's extension id and this point's name, with register info
' checked before bitfield info. The unit is switched to its group's US base unit when the owning
' project uses the US measurement system.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Imports System.ComponentModel
Imports System.Runtime.Serialization

Namespace Configuration.IP

    ''' <summary>
    ''' Represents a generic extension point.
    ''' </summary>
    <Serializable()>
    <[Shared].Properties.XmlElementName("Point")>
    <DefaultName("Generic Extension Point")>
    <ObjectXmlReader(GetType(IPGenericExtensionPointXmlReader))>
    <ObjectXmlWriter(GetType(IPGenericExtensionPointXmlWriter))>
    Public Class IPGenericExtensionPoint
        Inherits [Shared].Properties.Component

#Region " Private members "

        ''' <summary>
        ''' Excluded from default field serialization; GetObjectData and SetObjectData write and
        ''' read it under "m_Key" instead.
        ''' </summary>
        <NonSerialized()>
        Private m_Key As String = String.Empty

#End Region

#Region " Properties area "

        ''' <summary>
        ''' Gets or Sets a user defined Key.
        ''' </summary>
        Public Property Key As String
            Get
                ' Key is not a registered property, so the base component's property handling does
                ' not cover it. Only CopyTo and the serialization overrides carry it.
                Return m_Key
            End Get
            Set(value As String)
                m_Key = value
            End Set
        End Property

        ''' <summary>
        ''' The name is written as an XML attribute and is excluded from searches.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.Attribute)>
        <SearchableProperty(False)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        ''' <summary>
        ''' Gets the Id of the point.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.Attribute)>
        <Reportable(False)>
        <Browsable(False)>
        Public ReadOnly Property Id As GenericProperty(Of Integer)
            Get
                ' The "Id" key must match the registration in InitializeProperties, as must every
                ' other getter key in this class.
                Return CType(Properties("Id"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Gets The PointDeviceIdentifier of the point specifying the Address and Type.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.Attribute)>
        <ValueRepresentation(ValueRepresentation.String)>
        <DefaultValue(ModbusPointAddressType.IEC61131)>
        <Browsable(False)>
        Public ReadOnly Property AddressType As GenericProperty(Of ModbusPointAddressType)
            Get
                Return CType(Properties("AddressType"), GenericProperty(Of ModbusPointAddressType))
            End Get
        End Property

        ''' <summary>
        ''' Gets the Address of the point as an integer.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.Attribute)>
        <Range(0, 65535)>
        <DefaultValue(1)>
        <Browsable(False)>
        Public ReadOnly Property Address As GenericProperty(Of Integer)
            Get
                ' The declared range is 0 to 65535 with a default of 1.
                Return CType(Properties("Address"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Gets the register type of the point.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.Attribute)>
        <DefaultValue(ModbusRegisterType.HoldingRegister)>
        <ValueRepresentation(ValueRepresentation.String)>
        <Browsable(False)>
        Public ReadOnly Property RegisterType As GenericProperty(Of ModbusRegisterType)
            Get
                Return CType(Properties("RegisterType"), GenericProperty(Of ModbusRegisterType))
            End Get
        End Property

        ''' <summary>
        ''' Gets the Data Type of the point.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.Attribute)>
        <DefaultValue(ModbusPointDataType.Uint32)>
        <ValueRepresentation(ValueRepresentation.String)>
        <Browsable(False)>
        Public ReadOnly Property DataType As GenericProperty(Of ModbusPointDataType)
            Get
                Return CType(Properties("DataType"), GenericProperty(Of ModbusPointDataType))
            End Get
        End Property

        ''' <summary>
        ''' Gets the Access type of  the point.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.Attribute)>
        <DefaultValue(ModbusPointAccessType.ReadOnly)>
        <ValueRepresentation(ValueRepresentation.String)>
        <Browsable(False)>
        Public ReadOnly Property AccessType As GenericProperty(Of ModbusPointAccessType)
            Get
                Return CType(Properties("AccessType"), GenericProperty(Of ModbusPointAccessType))
            End Get
        End Property

        ''' <summary>
        ''' Gets the default value of the point.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.Attribute)>
        <DefaultValue(0)>
        <Browsable(False)>
        Public ReadOnly Property DefaultValue As GenericProperty(Of Single)
            Get
                Return CType(Properties("DefaultValue"), GenericProperty(Of Single))
            End Get
        End Property

        ''' <summary>
        ''' Gets the offset of the point.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.Attribute)>
        <DefaultValue(0)>
        <Browsable(False)>
        Public ReadOnly Property Offset As GenericProperty(Of Integer)
            Get
                Return CType(Properties("Offset"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Gets the length of the point.
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.Attribute)>
        <DefaultValue(0)>
        <Browsable(False)>
        Public ReadOnly Property Length As GenericProperty(Of Integer)
            Get
                Return CType(Properties("Length"), GenericProperty(Of Integer))
            End Get
        End Property

#End Region

#Region " Constructor area "

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Constructor used for deserialization purposes.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Protected area "

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' Nine properties are registered here; their string keys are the ones the getters cast
            ' back from Properties.
            AddProperty(New GenericProperty(Of Int32)(Me, "Id"))
            AddProperty(New GenericProperty(Of ModbusPointAddressType)(Me, "AddressType"))
            AddProperty(New GenericProperty(Of Int32)(Me, "Address"))
            AddProperty(New GenericProperty(Of ModbusRegisterType)(Me, "RegisterType"))
            AddProperty(New GenericProperty(Of ModbusPointDataType)(Me, "DataType"))
            AddProperty(New GenericProperty(Of ModbusPointAccessType)(Me, "AccessType"))
            AddProperty(New GenericProperty(Of Single)(Me, "DefaultValue"))
            AddProperty(New GenericProperty(Of Int32)(Me, "Offset"))
            AddProperty(New GenericProperty(Of Int32)(Me, "Length"))

            ' Runs after every property is registered, so it covers all nine.
            Save()
        End Sub

        Protected Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)

            ' The "m_Key" entry name must match the one read in SetObjectData.
            info.AddValue("m_Key", m_Key)
        End Sub

        Protected Overrides Sub SetObjectData(info As SerializationInfo)
            MyBase.SetObjectData(info)

            ' The base data is restored first, so the Name.Value passed here already holds the
            ' deserialized name.
            SerializationTools.TryGetElementInSerializationInfo(info, "m_Key", m_Key, Name.Value)
        End Sub

#End Region

#Region " Public area "

        Public Overrides Sub CopyTo(target As [Shared].Properties.Component)
            ' The target's validator setting is saved so the Finally block can restore it on both
            ' success and failure.
            Dim propertyValidatorsEnabled = target.PropertyValidatorsEnabled

            Try
                ' Validators are off while copying, so a half-copied target is not checked one
                ' property at a time.
                target.PropertyValidatorsEnabled = False

                MyBase.CopyTo(target)

                Dim extensionPoint = TryCast(target, IPGenericExtensionPoint)
                If extensionPoint IsNot Nothing Then
                    ' Key is copied only when the target is also an IPGenericExtensionPoint; other
                    ' components receive only the base properties.
                    extensionPoint.Key = Key
                End If

                If propertyValidatorsEnabled Then
                    ' Validation runs once over the finished copy, and only if it was enabled
                    ' before.
                    target.ValidateProperties()
                End If

            Catch ex As Exception
                ' Any failure cancels pending changes on the target and rethrows the same
                ' exception. The Finally block still restores the validator flag.
                target.Cancel()
                Throw
            Finally
                target.PropertyValidatorsEnabled = propertyValidatorsEnabled
            End Try
        End Sub

        ''' <summary>
        ''' Returns the generic extension associated to the IP InputRegister.
        ''' </summary>
        Public Function GetGenericExtensionResource() As IPGenericExtensionResource
            ' Returns Nothing when no owner of that type exists above this point.
            Return Me.NearestOwner(Of IPGenericExtensionResource)()
        End Function

        ''' <summary>
        ''' Returns the Generic Extension Register Info available for this Ip GenericExtensionPoint.
        ''' </summary>
        Private Function GetGenericExtensionRegisterInfo() As GenericExtensionRegisterInfo
            ' Without an owning resource, the lookup uses extension id -1. The flag passed is True
            ' exactly when the access type is WriteOnly.
            Dim extensionId = If(GetGenericExtensionResource()?.ExtensionId.Value, -1)
            Dim isReadOnly = (Me.AccessType.Value = ModbusPointAccessType.WriteOnly)
            Return GenericExtensionManager.GetGenericExtensionRegisterInfo(extensionId, Me.Name.Value, isReadOnly)
        End Function

        ''' <summary>
        ''' Returns the GenericExtension Bitfield Info available for this Ip genericExtensionPoint.
        ''' </summary>
        Private Function GetGenericExtensionBitFieldInfo() As GenericExtensionBitfieldInfo
            ' Uses the same extension id and flag rules as the register lookup, but queries
            ' bitfield info instead.
            Dim extensionId = If(GetGenericExtensionResource()?.ExtensionId.Value, -1)
            Dim isReadOnly = (Me.AccessType.Value = ModbusPointAccessType.WriteOnly)
            Return GenericExtensionManager.GetGenericExtensionBitFieldInfo(extensionId, Me.Name.Value, isReadOnly)
        End Function

        ''' <summary>
        ''' Returns the MEasurement system of the project associated
        ''' </summary>
        Private Function GetProjectMeasurementSystem() As MeasurementSystem
            ' Null propagation gives Nothing when there is no resource or no project;
            ' GetValueOrDefault then returns the enum's default member.
            Dim projectMeasurementSystem As MeasurementSystem? = GetGenericExtensionResource()?.Project?.MeasurementSystem
            Return projectMeasurementSystem.GetValueOrDefault()
        End Function

        ''' <summary>
        ''' Returns the Unit of The IPGenericExtension Point.
        ''' </summary>
        Public Function GetPointUnit() As EngineeringUnits
            'Default Engineering Unit is NoUnits
            Dim uni = EngineeringUnits.NoUnits
            ' -1 marks "no unit found" and leaves the NoUnits default in place.
            Dim siUnit = -1
            Dim genericExtRegInfo = GetGenericExtensionRegisterInfo()
            ' Register info takes precedence; bitfield info is consulted only when no register
            ' info exists.
            If genericExtRegInfo IsNot Nothing Then
                siUnit = genericExtRegInfo.SiUnit
            Else
                Dim genericExtBitfieldInfo = GetGenericExtensionBitFieldInfo()
                If genericExtBitfieldInfo IsNot Nothing Then
                    siUnit = genericExtBitfieldInfo.SiUnit
                End If
            End If

            ' A SiUnit of n ≥ 0 is cast directly to the EngineeringUnits member numbered n. A
            ' negative SiUnit keeps NoUnits.
            If siUnit >= 0 Then
                uni = CType(siUnit, EngineeringUnits)
                If GetProjectMeasurementSystem() = MeasurementSystem.US Then
                    ' In a US project, the unit is replaced by the base US unit of its group as
                    ' reported by UnitsManager.
                    uni = UnitsManager.GetUnit(uni).Group.BaseUsUnit.Id
                End If
            End If

            Return uni

        End Function

        ''' <summary>
        ''' Returns the EnumOffset to be used in case the IpGenericExtensionPoint is an EnumType.
        ''' </summary>
        Public Function GetPointEnumOffset() As Integer
            'Default enum offset is zero (0) for all enum types
            Dim enumOffset = 0
            Dim genExtRegInfo = GetGenericExtensionRegisterInfo()
            If genExtRegInfo IsNot Nothing Then
                ' When register info exists but is not an enum, the offset stays 0 and bitfield
                ' info is not consulted.
                If genExtRegInfo.IsEnum Then
                    enumOffset = genExtRegInfo.BacnetEnumOffset
                End If
            Else
                Dim genExtBitfieldInfo = GetGenericExtensionBitFieldInfo()
                If genExtBitfieldInfo IsNot Nothing AndAlso genExtBitfieldInfo.IsEnum Then
                    enumOffset = genExtBitfieldInfo.BacnetEnumOffset
                End If
            End If
            If AccessType.Value = ModbusPointAccessType.WriteOnly Then
                ' Write-only points use the negated offset, so 2 becomes -2; an offset of 0 stays
                ' 0.
                enumOffset = -1 * enumOffset
            End If

            Return enumOffset
        End Function

#End Region

    End Class

End Namespace
