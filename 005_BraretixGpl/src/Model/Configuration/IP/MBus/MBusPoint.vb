' Models one configurable M-Bus data point: the data information block fields (function, tariff,
' storage number, subunit) and the value information block fields (VIF, unit, additional info,
' VIFE, VIFE unit, multiplier), each held as a GenericProperty registered in InitializeProperties.
' A VIF of 0 selects standard mode, where Unit and AdditionalInfo describe the value; any other
' VIF selects raw mode, where VIFE, VifeUnit and Multiplier apply instead. Property changes go
' through OnPropertyChanged to handlers that re-set OperationalAttribute flags on dependent
' properties and regenerate the point name while it still looks generated. ValidateProperty then
' checks only properties whose flag is operational or missing.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace Model.Configuration.IP.MBus

   <Serializable>
   <XmlElementName("Point")>
   <DefaultName("M-Bus Point")>
   <ObjectXmlReader(GetType(MBusPointXmlReader))>
   <ObjectXmlWriter(GetType(MBusPointXmlWriter))>
   Public Class MBusPoint
      Inherits Braretix.Shared.Properties.Component
      Implements IIPPointComponent


      ''' <summary>
      ''' IsDefaultName tests whether Name starts with this text, so "M-Bus Point 3" still counts as
      ''' generated and can be overwritten.
      ''' </summary>
      Public Const DefaultPointName As String = "M-Bus Point"
      Public Const DefaultAdditionalInfoDisplayName As String = "Additional Info"

#Region " Properties "

      ''' <summary>
      ''' Returns the base Name object unchanged so the interface member and the `Is Name` check in
      ''' OnPropertyChanged refer to the same property.
      ''' </summary>
      Public Overrides ReadOnly Property Name() As GenericProperty(Of String) Implements IIPPointComponent.Name
         Get
            Return MyBase.Name
         End Get
      End Property

      ''' <summary>
      ''' Hidden from XML and reports. For types whose IsPropertySupported rejects "Index",
      ''' BeginCopyFrom and EndCopyFrom keep its default during copies.
      ''' </summary>
      <DisplayName("Index")>
      <Category("Address")>
      <DefaultValue(0)>
      <XmlVisible(False)>
      <Reportable(False)>
      <Operational(False, PropertyOperationState.Reset Or PropertyOperationState.Creation)>
      Public Overridable ReadOnly Property Index() As GenericProperty(Of Integer)
         Get
            Return Properties("Index")
         End Get
      End Property

      Public ReadOnly Property Id() As GenericProperty(Of Integer) Implements IIPPointComponent.Id
         Get
            Return Properties("Id")
         End Get
      End Property

      <DisplayName("Function")>
      <Category("Data Information Block")>
      <DefaultValue(0)>
      <XmlRepresentation(XmlRepresentation.Attribute)>
      <ValueRepresentation(ValueRepresentation.Name)>
      Public ReadOnly Property FunctionField() As GenericProperty(Of MBusPointFunctionField)
         Get
            Return Properties("FunctionField")
         End Get
      End Property

      ''' <summary>
      ''' Upper bound 1048575 is 2^20 − 1, the largest 20-bit value.
      ''' </summary>
      <Category("Data Information Block")>
      <XmlRepresentation(XmlRepresentation.Attribute)>
      <Range(0, 1048575)>
      Public ReadOnly Property Tariff() As GenericProperty(Of Integer)
         Get
            Return Properties("Tariff")
         End Get
      End Property

      ''' <summary>
      ''' Upper bound 2199023255551 is 2^41 − 1, which needs a Long rather than an Integer.
      ''' </summary>
      <DisplayName("Storage Number")>
      <Category("Data Information Block")>
      <XmlRepresentation(XmlRepresentation.Attribute)>
      <Range(0, 2199023255551L)>
      Public ReadOnly Property StorageNumber() As GenericProperty(Of Long)
         Get
            Return Properties("StorageNumber")
         End Get
      End Property

      ''' <summary>
      ''' Upper bound 1023 is 2^10 − 1.
      ''' </summary>
      <DisplayName("Device Subunit")>
      <Category("Data Information Block")>
      <XmlRepresentation(XmlRepresentation.Attribute)>
      <ValueRepresentation(ValueRepresentation.Name)>
      <Range(0, 1023)>
      Public ReadOnly Property DeviceSubunit() As GenericProperty(Of Integer)
         Get
            Return Properties("DeviceSubunit")
         End Get
      End Property

      ''' <summary>
      ''' Default 0 is the value that IsStandardVifSelected treats as standard mode. Any other byte
      ''' switches the point to raw VIF handling.
      ''' </summary>
      <DisplayName("VIF (hex)")>
      <Category("Value Information Block")>
      <DefaultValue(0)>
      <XmlRepresentation(XmlRepresentation.Attribute)>
      <NumericRepresentation(NumericRepresentation.Hexadecimal)>
      Public Overridable ReadOnly Property Vif() As GenericProperty(Of Byte)
         Get
            Return Properties("Vif")
         End Get
      End Property

      ''' <summary>
      ''' Choices come from GetUnits. UpdateUnitVisibility leaves it operational only while standard
      ''' VIF is selected.
      ''' </summary>
      <DisplayName("Unit")>
      <Category("Value Information Block")>
      <XmlRepresentation(XmlRepresentation.Attribute)>
      <CustomEnumProvider("GetUnits", True, True)>
      <Operational(True)>
      Public Overridable ReadOnly Property Unit() As GenericProperty(Of Integer)
         Get
            Return Properties("Unit")
         End Get
      End Property

      ''' <summary>
      ''' Choices depend on the current Unit through GetUnitAdditionalInfoList. OnUnitChanged makes
      ''' it operational and renames it only when the chosen unit has additional info.
      ''' </summary>
      <DisplayName("Additional Info")>
      <Category("Value Information Block")>
      <XmlRepresentation(XmlRepresentation.Attribute)>
      <DefaultValue(0)>
      <CustomEnumProvider("GetUnitAdditionalInfoList", False, True)>
      <Operational(False)>
      Public ReadOnly Property AdditionalInfo() As GenericProperty(Of Integer)
         Get
            Return Properties("AdditionalInfo")
         End Get
      End Property

      ''' <summary>
      ''' Hex text checked by OnValidateVife. It is operational only while IsVifeAvailable is true.
      ''' </summary>
      <DisplayName("VIFE (hex)")>
      <Category("Value Information Block")>
      <XmlRepresentation(XmlRepresentation.Attribute)>
      <CustomValidator("OnValidateVife")>
      <Operational(False)>
      Public Overridable ReadOnly Property Vife() As GenericProperty(Of String)
         Get
            Return Properties("VIFE")
         End Get
      End Property

      ''' <summary>
      ''' Used in raw VIF mode to build the generated name from the engineering unit's group and
      ''' short name.
      ''' </summary>
      <DisplayName("Unit")>
      <Category("Value Information Block")>
      <ValueRepresentation(ValueRepresentation.Description)>
      <DefaultValue(EngineeringUnits.none)>
      <XmlRepresentation(XmlRepresentation.Attribute)>
      <XmlVisible(False)>
      <Operational(False)>
      Public Overridable ReadOnly Property VifeUnit() As GenericProperty(Of EngineeringUnits)
         Get
            Return Properties("VifeUnit")
         End Get
      End Property

      <DisplayName("Multiplier")>
      <Category("Value Information Block")>
      <XmlRepresentation(XmlRepresentation.Attribute)>
      <NumericPrecision(10)>
      <DefaultValue(1)>
      <Operational(False)>
      Public Overridable ReadOnly Property Multiplier() As GenericProperty(Of Single)
         Get
            Return Properties("Multiplier")
         End Get
      End Property

      ''' <summary>
      ''' A derived class returning False removes the Standard entry from GetVif and makes
      ''' IsStandardVifSelected always false.
      ''' </summary>
      Public Overridable ReadOnly Property IsStandardVifSupported As Boolean
         Get
            Return True
         End Get
      End Property

      Public ReadOnly Property IsStandardVifSelected As Boolean
         Get
            ' Example: with support and Vif = 0 this gives True. With Vif = 0x13, or when support
            ' is off, it gives False and the point is in raw mode.
            Return IsStandardVifSupported AndAlso Vif.Value = 0
         End Get
      End Property

      Public Overridable ReadOnly Property IsVifeAvailable As Boolean
         Get
            ' Overridable so a derived class can offer VIFE independently of the standard/raw
            ' switch.
            Return Not IsStandardVifSelected
         End Get
      End Property

#End Region

#Region " Construction "

      Public Sub New()
         AdjustName(DefaultPointName)
      End Sub

      ''' <summary>
      ''' Validators are off while CopyTo runs, so copied values go in without passing this point's
      ''' validators. The Finally block restores the earlier setting even if CopyTo throws.
      ''' </summary>
      Public Sub New(ByVal point As MBusPoint)
         Dim validatorsEnabled As Boolean = Me.PropertyValidatorsEnabled
         Me.PropertyValidatorsEnabled = False
         Try
            point.CopyTo(Me)
         Finally
            Me.PropertyValidatorsEnabled = validatorsEnabled
         End Try
      End Sub

      Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo,
                        ByVal context As Runtime.Serialization.StreamingContext)
         MyBase.New(info, context)
      End Sub

      ''' <summary>
      ''' Pairs with EndCopyFrom: while a copy is in progress, Index keeps its default on types that
      ''' do not support it, and the flag is cleared afterwards.
      ''' </summary>
      Protected Overrides Sub BeginCopyFrom(ByVal source As Braretix.Shared.Properties.Component)
         MyBase.BeginCopyFrom(source)
         If Not MBusPointHelper.IsPointPropertySupported(Me, Me.Index.Name) Then
            Me.Index.KeepDefaultOnClone = True
         End If
      End Sub

      Protected Overrides Sub EndCopyFrom(ByVal source As Braretix.Shared.Properties.Component)
         MyBase.EndCopyFrom(source)

         If Not MBusPointHelper.IsPointPropertySupported(Me, Me.Index.Name) Then
            Me.Index.KeepDefaultOnClone = False
         End If
      End Sub

      ''' <summary>
      ''' Registers every property before anything reads it. Operational flags are not recomputed
      ''' during deserialization, and Save runs last, after all properties and attributes exist.
      ''' </summary>
      Protected Overrides Sub InitializeProperties()
         MyBase.InitializeProperties()
         AddProperty(New GenericProperty(Of Integer)(Me, "Index"))
         AddProperty(New GenericProperty(Of Integer)(Me, "Id"))
         AddProperty(New GenericProperty(Of MBusPointFunctionField)(Me, "FunctionField"))
         AddProperty(New GenericProperty(Of Integer)(Me, "Tariff"))
         AddProperty(New GenericProperty(Of Long)(Me, "StorageNumber"))
         AddProperty(New GenericProperty(Of Integer)(Me, "DeviceSubunit"))
         AddProperty(New GenericProperty(Of Byte)(Me, "Vif"))
         AddProperty(New GenericProperty(Of Integer)(Me, "Unit"))
         AddProperty(New GenericProperty(Of Integer)(Me, "AdditionalInfo"))
         AddProperty(New GenericProperty(Of String)(Me, "Vife"))
         AddProperty(New GenericProperty(Of EngineeringUnits)(Me, "VifeUnit"))
         AddProperty(New GenericProperty(Of Single)(Me, "Multiplier"))

         UpdateVifAttributes()
         If Not InDeserializationProcess Then
            UpdateConfigurationState()
         End If

         Save()
      End Sub

      ''' <summary>
      ''' Matches by reference identity against this instance's properties. The specific handler
      ''' runs before the base class handles the change.
      ''' </summary>
      Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyValueChangedEventArgs)
         If e.Property Is Vif Then
            OnVifChanged(e)
         ElseIf e.Property Is Unit Then
            OnUnitChanged(e)
         ElseIf e.Property Is AdditionalInfo Then
            OnAdditionalInfoChanged(e)
         ElseIf e.Property Is Name Then
            OnNameChanged(e)
         ElseIf e.Property Is VifeUnit Then
            OnVifeUnitChanged(e)
         End If
         MyBase.OnPropertyChanged(e)
      End Sub

      ''' <summary>
      ''' A VIF change can switch between standard and raw mode, so all four operational flags are
      ''' recomputed, the same set as in UpdateConfigurationState.
      ''' </summary>
      Private Sub OnVifChanged(ByVal e As PropertyValueChangedEventArgs)
         UpdateUnitVisibility()
         UpdateVifeVisibility()
         UpdateVifeUnitVisibility()
         UpdateMultiplierVisibility()
      End Sub

      ''' <summary>
      ''' The old generated name is computed from the old unit and the still-current AdditionalInfo,
      ''' before AdditionalInfo is reset to 0. This lets AdjustName recognise a name produced for
      ''' the previous unit.
      ''' </summary>
      Private Sub OnUnitChanged(ByVal e As PropertyValueChangedEventArgs)
         Dim hasOperationalAttribute As Boolean = Unit.GetAttribute(Of OperationalAttribute)().Operational
         Dim oldDefaultPointName As String = GetDefaultPointName(CInt(e.OldValue), AdditionalInfo.Value)
         Dim unitInfo As MBusPointUnitInfo = MBusPointUnitManager.GetUnitInfo(CInt(e.Property.Value))
         ' An unknown unit gives Nothing from the null-conditional, which GetValueOrDefault turns
         ' into False, so the else branch runs.
         If hasOperationalAttribute AndAlso (unitInfo?.HasAdditionalInfo).GetValueOrDefault() Then
            AdditionalInfo.AddAttribute(New OperationalAttribute(True))
            AdditionalInfo.AddAttribute(New DisplayNameAttribute(unitInfo.AdditionalInfoGroupName))
         Else
            AdditionalInfo.AddAttribute(New OperationalAttribute(False))
            AdditionalInfo.AddAttribute(New DisplayNameAttribute(MBusPoint.DefaultAdditionalInfoDisplayName))
         End If
         AdditionalInfo.FastSetValue(0)


         ' The new name uses the one-argument overload. In standard mode that yields the unit's
         ' name without any additional-info part, since AdditionalInfo was just reset.
         AdjustName(oldDefaultPointName, GetDefaultPointName(CInt(e.Property.Value)))
      End Sub

      ''' <summary>
      ''' Renames only while AdditionalInfo is operational, replacing the name built from the old
      ''' (unit, info) pair with the one built from the new pair.
      ''' </summary>
      Private Sub OnAdditionalInfoChanged(ByVal e As PropertyValueChangedEventArgs)
         If AdditionalInfo.GetAttribute(Of OperationalAttribute)().Operational Then
            AdjustName(GetDefaultPointName(Unit.Value, CInt(e.OldValue)),
                        GetDefaultPointName(Unit.Value, CInt(e.NewValue)))
         End If
      End Sub

      ''' <summary>
      ''' A cleared name is refilled: with the unit-derived name when the unit is known, otherwise
      ''' with DefaultPointName.
      ''' </summary>
      Private Sub OnNameChanged(ByVal e As PropertyValueChangedEventArgs)
         If String.IsNullOrEmpty(CStr(e.Property.Value)) Then
            If MBusPointUnitManager.GetUnitInfo(Unit.Value) IsNot Nothing Then
               AdjustName(GetDefaultPointName())
            Else
               AdjustName(DefaultPointName)
            End If
         End If
      End Sub

      ''' <summary>
      ''' Relevant in raw mode, where the one-argument GetDefaultPointName reads the unit id as an
      ''' EngineeringUnits value.
      ''' </summary>
      Private Sub OnVifeUnitChanged(ByVal e As PropertyValueChangedEventArgs)
         Dim oldDefaultPointName As String = GetDefaultPointName(CInt(e.OldValue))
         AdjustName(oldDefaultPointName, GetDefaultPointName(CInt(e.Property.Value)))
      End Sub

      Private Sub UpdateConfigurationState()
         UpdateUnitVisibility()
         UpdateVifeVisibility()
         UpdateVifeUnitVisibility()
         UpdateMultiplierVisibility()
      End Sub

      ''' <summary>
      ''' Unit is operational only in standard mode.
      ''' </summary>
      Private Sub UpdateUnitVisibility()
         Unit.AddAttribute(New OperationalAttribute(Me.IsStandardVifSelected))
      End Sub

      Private Sub UpdateVifeVisibility()
         Vife.AddAttribute(New OperationalAttribute(Me.IsVifeAvailable))
      End Sub

      ''' <summary>
      ''' VifeUnit and Multiplier are the mirror of Unit: operational only in raw mode.
      ''' </summary>
      Private Sub UpdateVifeUnitVisibility()
         VifeUnit.AddAttribute(New OperationalAttribute(Not Me.IsStandardVifSelected))
      End Sub

      Private Sub UpdateMultiplierVisibility()
         Multiplier.AddAttribute(New OperationalAttribute(Not Me.IsStandardVifSelected))
      End Sub

      ''' <summary>
      ''' Updates the attributes of the <see cref="Vif"/> property if necessary so that derived classes
      ''' can choose exposed <see cref="MBusPointVif">VIF bytes</see> based on the platform requirements.
      ''' </summary>
      Protected Overridable Sub UpdateVifAttributes()
         ' Base behaviour: the VIF choices come from GetVif, which drops Standard when
         ' IsStandardVifSupported is false.
         Vif.AddAttribute(New CustomEnumProviderAttribute("GetVif", False, False))
      End Sub

      Private Sub AdjustName(ByVal newName As String)
         AdjustName(Name.Value, newName)
      End Sub

      ''' <summary>
      ''' The name is replaced when oldName is empty, when Name starts with DefaultPointName, or
      ''' when Name starts with oldName. For example, Name "X_2" with oldName "X" becomes newName
      ''' and the suffix is lost. A name starting with neither is kept, and nothing changes during
      ''' deserialization.
      ''' </summary>
      Private Sub AdjustName(ByVal oldName As String, ByVal newName As String)
         If Not InDeserializationProcess Then
            If String.IsNullOrEmpty(oldName) OrElse IsDefaultName() OrElse Name.Value.StartsWith(oldName) Then
               Name.FastSetValue(newName)
            End If
         End If
      End Sub

      Private Function IsDefaultName() As Boolean
         Return Name.Value.StartsWith(MBusPoint.DefaultPointName)
      End Function

      Private Function GetDefaultPointName() As String
         Return GetDefaultPointName(Unit.Value, AdditionalInfo.Value)
      End Function

      ''' <summary>
      ''' In raw VIF mode unitId is read as an EngineeringUnits value, and the name is built from
      ''' its group name and short name. If unitId is none, the plain default name is used.
      ''' </summary>
      Private Function GetDefaultPointName(ByVal unitId As Integer) As String
         If IsStandardVifSelected Then
            Return MBusPointUnitManager.GetUnitProgrammaticName(unitId)
         ElseIf CType(unitId, EngineeringUnits) <> EngineeringUnits.none Then
            Dim unitDefinition = UnitsManager.GetUnit(CType(unitId, EngineeringUnits))
            ' The result is "<group name> <short name>" of the engineering unit, passed through
            ' FixProgrammaticName.
            Return MBusPointUnitManager.FixProgrammaticName(unitDefinition.Group.Name & " " & unitDefinition.ShortName)
         Else
            Return DefaultPointName
         End If
      End Function

      ''' <summary>
      ''' In raw mode both arguments are ignored and the plain default name is returned.
      ''' </summary>
      Private Function GetDefaultPointName(ByVal unitId As Integer, ByVal additionalInfoId As Integer) As String
         If IsStandardVifSelected Then
            Return MBusPointUnitManager.GetUnitProgrammaticName(unitId, additionalInfoId)
         Else
            Return DefaultPointName
         End If
      End Function

      ''' <summary>
      ''' Nothing is accepted. Otherwise the text must be one or more pairs of hex digits, so "0A1F"
      ''' passes while "A1F" and "" throw.
      ''' </summary>
      Protected Overridable Function OnValidateVife(ByVal prop As ObjectProperty, ByVal value As Object) As Object
         If value Is Nothing Then Return value

         If Not Regex.IsMatch(value.ToString(), "^([a-fA-F0-9][a-fA-F0-9])+$") Then
            Throw New ArgumentException("VIFE must be hexadecimal (0-9, A-F) and length must be even.")
         End If

         Return value
      End Function

      ''' <summary>
      ''' Properties flagged non-operational skip validation, so, for example, a leftover VIFE in
      ''' standard mode does not fail. Properties with no flag are still validated.
      ''' </summary>
      Public Overrides Sub ValidateProperty(ByVal prop As ObjectProperty)
         Dim op As OperationalAttribute = prop.GetAttribute(Of OperationalAttribute)()
         If op Is Nothing OrElse op.Operational Then
            MyBase.ValidateProperty(prop)
         End If
      End Sub

      ''' <summary>
      ''' Adds every MBusPointVif member except Standard when standard VIF is unsupported, using the
      ''' numeric value as a Double and the member's description as the display text.
      ''' </summary>
      Protected Function GetVif() As List(Of PropertyEnumMember)
         Dim result As New List(Of PropertyEnumMember)
         For Each item As MBusPointVif In System.Enum.GetValues(GetType(MBusPointVif))
            If item <> MBusPointVif.Standard OrElse IsStandardVifSupported Then
               result.Add(New PropertyEnumMember(CDbl(item), EnumTools.GetEnumMemberDescription(GetType(MBusPointVif), item)))
            End If
         Next
         Return result
      End Function

      Protected Shared Function GetUnits() As List(Of PropertyEnumMember)
         Return MBusPointUnitManager.GetUnits()
      End Function

      ''' <summary>
      ''' Evaluated against the current Unit, so the list changes whenever the unit changes.
      ''' </summary>
      Protected Function GetUnitAdditionalInfoList() As List(Of PropertyEnumMember)
         Return MBusPointUnitManager.GetUnitAdditionalInfoList(Unit.Value)
      End Function

#End Region

      ''' <summary>
      ''' Checks against MBusPoint itself, not the runtime type. Unknown names and "Index" give
      ''' False, any other public property gives True, and reflection errors such as an ambiguous
      ''' match also give False.
      ''' </summary>
      Public Shared Function IsPropertySupported(ByVal propertyName As String) As Boolean
         Try
            Dim property_ As PropertyInfo = GetType(MBusPoint).GetProperty(propertyName)
            If property_ IsNot Nothing Then
               Return Not String.Equals(property_.Name, NameOf(Index))
            End If
         Catch ex As Exception
         End Try
         Return False
      End Function

   End Class

End Namespace
