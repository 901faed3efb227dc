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

Namespace Configuration.IP
    ''' <summary>
    ''' Définit une resource de type BACnet IP MultiState Value
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    <DefaultResourceMode(ResourceMode.LevelOne Or ResourceMode.LevelTwo Or ResourceMode.LevelThree Or ResourceMode.LevelFour Or ResourceMode.LevelFive)>
    <IncludeInStatistics(True)>
    <Description("Multi State Value")>
    <ResourceConfigurationInfo("BacnetMultiStateValue")>
    <ResourceBlockInfo(GetType(BacnetIPMultiStateValue))>
    <ObjectXmlReader(GetType(BacnetIPMultiStateValueResourceXmlReader))>
    <ObjectXmlWriter(GetType(BacnetIPMultiStateValueResourceXmlWriter))>
    Public Class BacnetIPMultiStateValueResource
        Inherits BacnetIPObjectValueResource

#Region "Properties"

        ''' <summary>
        ''' Obtient le type de l'objet BACnet.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectType As ObjectType
            Get
                Return ObjectType.MultiStateValue
            End Get
        End Property

        ''' <summary>
        ''' Obtient la valeur par defaut.
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("Default value")>
        <[Shared].Properties.XmlElementName("RelinquishDefault")>
        <Reportable(True, 25, "Default Value")>
        <DisplayValueProvider("GetFormattedDefaultValue")>
        <DefaultValue(1)>
        <CustomEnumProvider("OnQueryDefaultValueMembers")>
        Public ReadOnly Property DefaultValue As GenericProperty(Of Integer)
            Get
                Return DirectCast(Properties("DefaultValue"), GenericProperty(Of Integer))
            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Methods"

        Protected Overrides Sub OnDeserializationProcessCompleted(context As DeserializationStreamingContext)
            ' assign lookup methods before appying stored values
            AssignResourceFormatLookupMethod()
            ' The base call comes after AssignResourceFormatLookupMethod so that the lookup method
            ' is already set when the stored values are applied.
            MyBase.OnDeserializationProcessCompleted(context)
        End Sub

        ''' <summary>
        ''' Initialise les propriétés du composant
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' Propriétés spécifiques au composant
            Properties.Add(New GenericProperty(Of Integer)(Me, "DefaultValue"))
            ' Added before the Tags reorder and SetResource below, which both look up this Alarm
            ' entry.
            Properties.Add(New GenericProperty(Of BacnetIPAlarm)(Me, "Alarm", New BacnetIPMultiStateAlarm()))

            ' mise à jour ordre des propriétés
            Properties.MoveItemToIndex(Tags, Properties.IndexOf(AlarmProperty) - 1)

            ' resource
            AlarmProperty.Value.SetResource(Me)

            ' stats
            InitializeTrendingProperties()
        End Sub

        ''' <summary>
        ''' Traitement du changement
        ''' </summary>
        ''' <param name="e">Arguments à l'évènement de changement</param>
        Protected Overrides Sub OnPropertyChanged(ByVal e As Braretix.Gpl.Model.PropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)

            ' Any format change reassigns the lookup method and rebuilds the default value's state
            ' choices from the new format.
            If e.PropertyName = "ResourceFormat" Then
                ' Re-assigner les méthode de récupération
                AssignResourceFormatLookupMethod()

                ' Ré-initialiser la valeur par défaut
                DefaultValue.RemoveAttribute(Of CustomEnumProviderAttribute)()
                ' Re-added with the same arguments as the attribute on the DefaultValue
                ' declaration, which differ from the ones the binary value uses.
                DefaultValue.AddAttribute(New CustomEnumProviderAttribute("OnQueryDefaultValueMembers"))
            End If
        End Sub

        Protected Function OnQueryDefaultValueMembers(prop As ObjectProperty) As List(Of PropertyEnumMember)
            'Initialisation
            Dim result As New List(Of PropertyEnumMember)
            ' Multi-state values are numbered from 1, as in BACnet, so a three-state format gives
            ' members 1, 2 and 3. This matches the DefaultValue default of 1.
            Dim index As Integer = 1

            ' Lister tous les membres de l'enum
            For Each state As String In EnumStatesHelper.GetStatesFromFormat(ResourceFormat, Project)
                result.Add(New PropertyEnumMember(index, state))
                index += 1
            Next

            ' Result
            Return result
        End Function

        Protected Function GetFormattedDefaultValue() As String
            If ResourceFormat IsNot Nothing Then
                Return ResourceFormat.GetFormattedText(DefaultValue.Value, Project)
            Else
                ' Without a format the bare state number is shown, for example "2".
                Return CStr(DefaultValue.Value)
            End If
        End Function

#Region "Helpers"

        ''' <summary>
        ''' Assign look up method based on current state
        ''' </summary>
        Private Sub AssignResourceFormatLookupMethod()
            ' explicitly set look up method to UserDefined by default for state based format like boolenafo or enum format
            ' the view should explicitly set it too the "go to view" (lookup from view) when needed (ex: bacnet analog value -> enum format)
            Select Case True
                ' Both state formats are forced to UserDefined here, unlike the binary value,
                ' which sets FromView on an enum format. A format of any other type is left
                ' unchanged.
                Case TypeOf ResourceFormat Is BooleanFormat
                    DirectCast(ResourceFormat, BooleanFormat).LookupMethod = CustomEnumerations.EnumLookupMethod.ByMemberNumber

                Case TypeOf ResourceFormat Is EnumFormat
                    DirectCast(ResourceFormat, EnumFormat).LookupMethod = CustomEnumerations.EnumLookupMethod.ByMemberNumber
            End Select
        End Sub

#End Region

#End Region

    End Class
End Namespace
