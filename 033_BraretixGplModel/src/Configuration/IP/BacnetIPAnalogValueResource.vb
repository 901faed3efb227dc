' Models a BACnet IP analog value resource whose typed properties are entries of a keyed
' Properties collection created in InitializeProperties. Units are kept in step in two directions.
' Choosing an engineering-units resource format copies its unit id into ObjectUnit, and changing
' ObjectUnit can rebuild the resource format. Either path then reapplies the unit as base units on
' the default value, the COV increment and the alarm's high limit, low limit and dead band. While
' either path runs, the m_ManualChange flag is set so the property changes it makes do not
' re-enter the other handler.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Components.Common
Imports Braretix.Gpl.Model.Properties
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Gpl.Model.Utils
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.CustomEnumerations

Namespace Configuration.IP
    ''' <summary>
    ''' Définit une resource de type BACnet IP Analog Value
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    <DefaultResourceMode(ResourceMode.LevelOne Or ResourceMode.LevelTwo Or ResourceMode.LevelThree Or ResourceMode.LevelFour Or ResourceMode.LevelFive)>
    <IncludeInStatistics(True, True)>
    <Description("Analog Value")>
    <ResourceConfigurationInfo("BacnetAnalogValue")>
    <ResourceBlockInfo(GetType(BacnetIPAnalogValue))>
    <ObjectXmlReader(GetType(BacnetIPAnalogValueResourceXmlReader))>
    <ObjectXmlWriter(GetType(BacnetIPAnalogValueResourceXmlWriter))>
    Public Class BacnetIPAnalogValueResource
        Inherits BacnetIPObjectValueResource

#Region "Members"

        ''' <summary>
        ''' This flag is True only while a handler is applying its own changes, and a Finally block
        ''' resets it. It is NonSerialized, so it is not persisted and is False on a deserialized
        ''' instance.
        ''' </summary>
        <NonSerialized> Private m_ManualChange As Boolean

#End Region

#Region "Properties"

        ''' <summary>
        ''' Obtient le type de l'objet BACnet.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectType As ObjectType
            Get
                Return ObjectType.AnalogValue
            End Get
        End Property

        ''' <summary>
        ''' Obtient l'unité de la variable.
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("Units")>
        <XmlElementName("Units")>
        <ValueRepresentation(ValueRepresentation.Unspecified)>
        <DefaultValue(CInt(EngineeringUnits.No_Units))>
        Public ReadOnly Property ObjectUnit As GenericProperty(Of EngineeringUnits)
            Get
                ' OnResourcePropertyChanged watches this property, so a change can rebuild the
                ' resource format and the base units of the unit-bearing properties.
                Return DirectCast(Properties("ObjectUnit"), GenericProperty(Of EngineeringUnits))
            End Get
        End Property

        ''' <summary>
        ''' Obtient l'incrément de variation de valeur requis pour envoyer une notification
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("COV increment")>
        <DefaultValue(1)>
        Public ReadOnly Property CovIncrement As PropertyWithUnits(Of Single)
            Get
                ' Its base units follow ObjectUnit through UpdateDefaultValueUnitAndRange.
                Return DirectCast(Properties("CovIncrement"), PropertyWithUnits(Of Single))
            End Get
        End Property

        ''' <summary>
        ''' Obtient la valeur par defaut.
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("Default value")>
        <XmlElementName("RelinquishDefault")>
        <Reportable(True, 25, "Default Value")>
        <DisplayValueProvider("GetFormattedDefaultValue")>
        <DefaultValue(0)>
        Public ReadOnly Property DefaultValue As PropertyWithUnits(Of Single)
            Get
                ' Base units follow ObjectUnit. The display text comes from
                ' GetFormattedDefaultValue, which the DisplayValueProvider attribute names by
                ' string.
                Return DirectCast(Properties("DefaultValue"), PropertyWithUnits(Of Single))
            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' This is the serialization constructor; all state comes from the base class.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Initialise les propriétés du composant
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            ' Base properties are added first, so the alarm index used when reordering Tags counts
            ' them.
            MyBase.InitializeProperties()

            ' Propriétés spécifiques au composant
            Properties.Add(New PropertyWithUnits(Of Single)(Me, "CovIncrement"))
            Properties.Add(New GenericProperty(Of EngineeringUnits)(Me, "ObjectUnit"))
            Properties.Add(New PropertyWithUnits(Of Single)(Me, "DefaultValue"))
            ' UpdateAlarmUnitAndRange casts this alarm to BacnetIPAnalogAlarm, so the instance
            ' type must stay analog; Tags is then moved one place before it.
            Properties.Add(New GenericProperty(Of BacnetIPAlarm)(Me, "Alarm", New BacnetIPAnalogAlarm()))

            ' mise à jour ordre des propriétés
            Properties.MoveItemToIndex(Tags, Properties.IndexOf(AlarmProperty) - 1)

            ' Resource
            AlarmProperty.Value.SetResource(Me)
            ' FreezeUnits is set on both unit-bearing values, while their base units are set
            ' separately by UpdateDefaultValueUnitAndRange.
            DefaultValue.FreezeUnits = True
            CovIncrement.FreezeUnits = True

            ' Stats
            InitializeTrendingProperties()
        End Sub

        ''' <summary>
        ''' Méthode de detection des changement par code. Permet d'eviter le reentrance de l'evenement
        ''' </summary>
        ''' <param name="e"></param>
        Protected Overloads Function ShouldHandleChange(ByVal e As PropertyValueChangedEventArgs) As Boolean
            ' Returns False while m_ManualChange is set or when the old and new values are equal,
            ' and True otherwise. The shared Equals treats two Nothing values as equal, and
            ' changing Seconds to Seconds gives False.
            Return If(m_ManualChange, False, If(Equals(e.RootEvent.OldValue, e.RootEvent.NewValue), False, True))
        End Function

        ''' <summary>
        ''' Traitement du changement
        ''' </summary>
        ''' <param name="e">Evenement du changement d'une propriété</param>
        Protected Overrides Sub OnPropertyChanged(ByVal e As Braretix.Gpl.Model.PropertyChangedEventArgs)
            ' Base handling runs first; the block below reacts only to format changes this class
            ' did not make itself.
            MyBase.OnPropertyChanged(e)

            ' The flag check skips ResourceFormat changes made by OnResourcePropertyChanged, which
            ' sets the flag before it assigns ResourceFormat.
            If e.PropertyName = "ResourceFormat" AndAlso Not m_ManualChange Then
                m_ManualChange = True
                Try
                    ' Only an engineering-units format affects ObjectUnit; switching to another
                    ' format or to Nothing leaves the unit unchanged.
                    If TypeOf e.NewValue Is EngineeringUnitsFormat Then
                        Dim unitsFormat = DirectCast(e.NewValue, EngineeringUnitsFormat)

                        ' Only unit ids up to 255 are copied into ObjectUnit. Larger ids leave
                        ' ObjectUnit and the base units unchanged; for example, id 62 is copied
                        ' and id 300 is ignored.
                        If CInt(unitsFormat.Units.Id) <= 255 Then
                            ' Modification de l'unité
                            Me.ObjectUnit.Value = unitsFormat.Units.Id

                            ' Save the new units
                            Me.ObjectUnit.Save()

                            ' Update alarm and default value units and ranges
                            UpdateConfigurationUnitsAndRanges()
                        End If
                    End If
                Finally
                    ' The reset sits in Finally so an exception cannot leave the flag set, which
                    ' would make every later change be skipped.
                    m_ManualChange = False
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Recoit les update de changements de propriétés
        ''' </summary>
        ''' <param name="e"></param>
        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            MyBase.OnResourcePropertyChanged(e)

            ' Skips events raised while a handler holds the flag, and events where the value did
            ' not actually change.
            If ShouldHandleChange(e) Then
                m_ManualChange = True
                Try
                    ' Only ObjectUnit changes are handled; any other property change takes no
                    ' action.
                    Select Case e.RootEvent.Property Is ObjectUnit
                        Case True
                            ' modification of the units
                            If ShouldAutoUpdateProperties() Then
                                ' No_Units clears the format instead of building an
                                ' engineering-units format. If this assignment raises a
                                ' ResourceFormat change, the flag set above makes
                                ' OnPropertyChanged skip it.
                                If ObjectUnit.Value = EngineeringUnits.No_Units Then
                                    ResourceFormat = Nothing
                                Else
                                    ResourceFormat = New EngineeringUnitsFormat(UnitsManager.GetUnit(ObjectUnit.Value))
                                End If
                            End If

                            ' Update default value units and ranges
                            UpdateConfigurationUnitsAndRanges()

                    End Select
                Finally
                    ' The reset sits in Finally so a failure here cannot block later change
                    ' handling.
                    m_ManualChange = False
                End Try
            End If
        End Sub

#Region "Helpers"

        ''' <summary>
        ''' Obtient l'unite de mesure de l'objet
        ''' </summary>
        ''' <returns>L'unité courante</returns>
        Private Function GetObjectUnit() As Unit
            ' Nothing stands for no base unit. It is returned when ObjectUnit is No_Units, so
            ' SetBaseUnits then receives Nothing.
            Dim currentUnit As Unit = Nothing

            If ObjectUnit.Value <> EngineeringUnits.No_Units Then
                currentUnit = UnitsManager.GetUnit(ObjectUnit.Value)
            End If

            Return currentUnit
        End Function

        ''' <summary>
        ''' The default value and COV increment are updated first, then the alarm limits; both use
        ''' the same ObjectUnit lookup.
        ''' </summary>
        Private Sub UpdateConfigurationUnitsAndRanges()
            ' Update default value units and ranges
            UpdateDefaultValueUnitAndRange()

            ' Update alarm units and ranges
            UpdateAlarmUnitAndRange()
        End Sub

        Private Sub UpdateDefaultValueUnitAndRange()
            ' GetObjectUnit is called once per property, and each call looks the unit up again
            ' from ObjectUnit.
            DefaultValue.SetBaseUnits(GetObjectUnit())
            CovIncrement.SetBaseUnits(GetObjectUnit())
        End Sub

        Private Sub UpdateAlarmUnitAndRange()
            ' DirectCast throws if the alarm is not a BacnetIPAnalogAlarm; InitializeProperties
            ' creates that type.
            DirectCast(AlarmProperty.Value, BacnetIPAnalogAlarm).HighLimit.SetBaseUnits(GetObjectUnit())
            DirectCast(AlarmProperty.Value, BacnetIPAnalogAlarm).LowLimit.SetBaseUnits(GetObjectUnit())
            DirectCast(AlarmProperty.Value, BacnetIPAnalogAlarm).DeadBand.SetBaseUnits(GetObjectUnit())
        End Sub

        Protected Function GetFormattedDefaultValue() As String
            If ResourceFormat IsNot Nothing Then
                ' The value is already a Single, so it is passed straight to the format with no
                ' conversion, unlike the Boolean default of the binary resource.
                Return ResourceFormat.GetFormattedText(DefaultValue.Value, Project)
            End If
            ' Without a format, CStr gives the number's text in the current culture, for example
            ' 21.5.
            Return CStr(DefaultValue.Value)
        End Function

#End Region

#End Region

    End Class
End Namespace
