' Models a BACnet IP binary value resource whose typed properties are entries of a keyed
' Properties collection, created in InitializeProperties and read back by casting each entry by
' its string key. The resource format decides both how the default value is displayed and which
' state labels are offered for it. When ResourceFormat changes, the enum lookup method is set
' again and the default value's enum provider attribute is replaced, so the choices come from
' OnQueryDefaultValueMembers for the new format. After deserialization, the lookup method is
' assigned before the base class applies stored values.
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Components.Common
Imports Braretix.Gpl.Model.Properties
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Shared.Serialization
Imports Braretix.Gpl.Model.CustomEnumerations

Namespace Configuration.IP
    ''' <summary>
    ''' Définit une ressource de type BACnet IP Binary Value
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    <DefaultResourceMode(ResourceMode.LevelOne Or ResourceMode.LevelTwo Or ResourceMode.LevelThree Or ResourceMode.LevelFour Or ResourceMode.LevelFive)>
    <IncludeInStatistics(True)>
    <Description("Binary Value")>
    <ResourceConfigurationInfo("BacnetBinaryValue")>
    <ResourceBlockInfo(GetType(BacnetIPBinaryValue))>
    <ObjectXmlReader(GetType(BacnetIPBinaryValueResourceXmlReader))>
    <ObjectXmlWriter(GetType(BacnetIPBinaryValueResourceXmlWriter))>
    Public Class BacnetIPBinaryValueResource
        Inherits BacnetIPObjectValueResource

#Region "Properties"

        ''' <summary>
        ''' Obtient le type de l'objet BACnet.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectType As ObjectType
            Get
                Return ObjectType.BinaryValue
            End Get
        End Property

#Region "General"

        ''' <summary>
        ''' Indique si les points de statistique sur les valeurs discrètes doivent être conservées.
        ''' </summary>
        <Category("General")>
        <DisplayName("Persist binary statistics")>
        Public ReadOnly Property PersistBinaryStats As GenericProperty(Of Boolean)
            Get
                ' The key must match the name used in InitializeProperties, because the getter
                ' looks the entry up by that string and casts it to the type that was added there.
                Return DirectCast(Properties("PersistBinaryStats"), GenericProperty(Of Boolean))
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Obtient la valeur par defaut.
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("Default value")>
        <[Shared].Properties.XmlElementName("RelinquishDefault")>
        <DefaultValue(False)>
        <Reportable(True, 25, "Default Value")>
        <DisplayValueProvider("GetFormattedDefaultValue")>
        <CustomEnumProvider("OnQueryDefaultValueMembers", False, True)>
        Public ReadOnly Property DefaultValue As GenericProperty(Of Boolean)
            Get
                ' The DisplayValueProvider and CustomEnumProvider attributes name
                ' GetFormattedDefaultValue and OnQueryDefaultValueMembers as strings, so renaming
                ' those methods means updating these attributes and the copy built in
                ' OnPropertyChanged.
                Return DirectCast(Properties("DefaultValue"), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' Durée minimale de l'état actif
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("Minimum on time")>
        <DefaultValue(0)>
        Public Overridable ReadOnly Property MinimumOnTime As PropertyWithUnits(Of Integer)
            Get
                ' The value is in seconds, the unit given when the property is created, and
                ' FreezeUnits is set on it during initialization.
                Return DirectCast(Properties("MinimumOnTime"), PropertyWithUnits(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Durée minimale de l'état inactif
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("Minimum off time")>
        <DefaultValue(0)>
        Public Overridable ReadOnly Property MinimumOffTime As PropertyWithUnits(Of Integer)
            Get
                Return DirectCast(Properties("MinimumOffTime"), PropertyWithUnits(Of Integer))
            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' This is the serialization constructor; stored values are applied later, in
        ''' OnDeserializationProcessCompleted.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Methods"

        Protected Overrides Sub OnDeserializationProcessCompleted(context As DeserializationStreamingContext)
            ' assign lookup methods before appying stored values
            AssignResourceFormatLookupMethod()
            ' The base call comes after the lookup assignment, so an EnumFormat already uses
            ' ByMemberIndex when the base class applies stored values.
            MyBase.OnDeserializationProcessCompleted(context)
        End Sub

        ''' <summary>
        ''' Initialise les propriétés du composant
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            ' Base properties are added first, so the indexes used when reordering below include
            ' them.
            MyBase.InitializeProperties()

            ' Propriétés spécifiques au composant
            Properties.Add(New GenericProperty(Of Boolean)(Me, "PersistBinaryStats", False))
            ' DefaultValue is created without an explicit initial value, unlike
            ' PersistBinaryStats, which starts at False.
            Properties.Add(New GenericProperty(Of Boolean)(Me, "DefaultValue"))
            Properties.Add(New PropertyWithUnits(Of Integer)(Me, "MinimumOnTime", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            Properties.Add(New PropertyWithUnits(Of Integer)(Me, "MinimumOffTime", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            ' The alarm must be added before the reordering step, which moves Tags to one place
            ' before the alarm's index; for example, if the alarm lands at index 8, Tags is moved
            ' to index 7.
            Properties.Add(New GenericProperty(Of BacnetIPAlarm)(Me, "Alarm", New BacnetIPBInaryAlarm()))

            ' mise à jour ordre des propriétés
            Properties.MoveItemToIndex(Tags, Properties.IndexOf(AlarmProperty) - 1)

            ' display units
            MinimumOnTime.FreezeUnits = True
            MinimumOffTime.FreezeUnits = True

            ' resource
            AlarmProperty.Value.SetResource(Me)

            ' stats
            InitializeTrendingProperties()

            ' Dans le cas d'une nouvelle resource, définir le format
            If IsNew Then
                ' Only a new resource gets a default BooleanFormat; a loaded resource keeps its
                ' stored format.
                ResourceFormat = New BooleanFormat()
            End If
        End Sub

        ''' <summary>
        ''' Traitement du changement
        ''' </summary>
        ''' <param name="e">Arguments à l'évènement de changement</param>
        Protected Overrides Sub OnPropertyChanged(ByVal e As Braretix.Gpl.Model.PropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)

            ' The property name is compared as a string, so it must match the ResourceFormat
            ' property's name exactly.
            If e.PropertyName = "ResourceFormat" Then
                ' Re-assigner les méthode de récupération
                AssignResourceFormatLookupMethod()

                ' Ré-initialiser la valeur par défaut
                DefaultValue.RemoveAttribute(Of CustomEnumProviderAttribute)()
                ' The provider attribute is replaced with the same arguments as the declaration on
                ' DefaultValue, so the state list follows the new format; keep both sets of
                ' arguments in sync.
                DefaultValue.AddAttribute(New CustomEnumProviderAttribute("OnQueryDefaultValueMembers", False, True))
            End If
        End Sub

        ''' <summary>
        ''' Builds the default value choices from the binary state labels of the current format,
        ''' numbered from 0 in the order they are returned; two states give members 0 and 1, which
        ''' lines up with False as 0 and True as 1.
        ''' </summary>
        Protected Function OnQueryDefaultValueMembers(prop As ObjectProperty) As List(Of PropertyEnumMember)
            ' Initialisation
            Dim result As New List(Of PropertyEnumMember)
            Dim index As Integer = 0

            ' Lister tous les membres de l'enum
            For Each state As String In EnumStatesHelper.GetBinaryStatesFromFormat(ResourceFormat, Project)
                result.Add(New PropertyEnumMember(index, state))
                index += 1
            Next

            ' Result
            Return result
        End Function

        Protected Function GetFormattedDefaultValue() As String
            If ResourceFormat IsNot Nothing Then
                ' The Boolean is converted to a number so the format can render it; for example,
                ' True passes 1.0 to GetFormattedText and False passes 0.0.
                Return ResourceFormat.GetFormattedText(Convert.ToSingle(DefaultValue.Value), Project)
            Else
                ' Without a format, the raw Boolean text is shown, for example True.
                Return CStr(DefaultValue.Value)
            End If
        End Function

#Region "Helpers"

        ''' <summary>
        ''' Assign look up method based on current state
        ''' </summary>
        Private Sub AssignResourceFormatLookupMethod()
            ' explicitly set look up method for enum format
            If TypeOf ResourceFormat Is EnumFormat Then
                ' EnumFormat is set to resolve by member index, matching the 0-based indexes from
                ' OnQueryDefaultValueMembers; any other format type is left unchanged.
                DirectCast(ResourceFormat, EnumFormat).LookupMethod = EnumLookupMethod.ByMemberIndex
            End If
        End Sub

#End Region

#End Region

    End Class
End Namespace
