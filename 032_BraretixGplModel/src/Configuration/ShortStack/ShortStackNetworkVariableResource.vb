' Binds a configuration resource to one LON network variable found on the device platform, keeping
' its type, display format, unit information and network name in step with that variable. Type and
' format live in non-serialized fields, are saved as name strings, and are pushed to the variable
' on setup, on format changes and on every lookup through GetNetworkVariables. Name changes,
' saves, first use and changes to the manual-name flag all go through SetNvName, which recomputes
' the NetworkName property. A NetworkName change then triggers WriteNvName, which either queues a
' rename task or renames the variable on the spot. The same lookup also serves the unit and
' present-value interfaces.
Imports System.Drawing.Design
Imports Braretix.Gpl.Info.Odm
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Tasks
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Shared.Collections
Imports Braretix.Shared.FileSystem.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Xml

Namespace Configuration.ShortStack

    ''' <summary>
    ''' Exposes a NetworkVariable object (the object allows setting up associated Network Variable name)
    ''' </summary>
    <Serializable()>
    Public MustInherit Class ShortStackNetworkVariableResource
        Inherits ShortStackResource
        Implements INetworkVariableChangeableType,
                   INetworkVariableChangeableName,
                   IResourceWithUnits,
                   IPresentValueHolder

#Region " Fields (1) "

        ''' <summary>
        ''' Kept out of binary serialization; GetObjectData writes the type and format as name
        ''' strings, and SetObjectData rebuilds them.
        ''' </summary>
        <NonSerialized()> Private m_Type As TypeFormatInfo
        ''' <summary>
        ''' Null until setup or deserialization; most readers check for Nothing before using it.
        ''' </summary>
        <NonSerialized()> Private m_Format As TypeFormatInfo

        ''' <summary>
        ''' Flag that forces the Network Variable name to be sent
        ''' </summary>
        <NonSerialized> Private m_ForceSendNetworkVariableName As Boolean

        ''' <summary>
        ''' holds the memory value of the manual automated network variable parameter
        ''' </summary>
        <NonSerialized> Private m_Manual As Boolean

#End Region ' Fields 

#Region " Properties (6) "

        ''' <summary>
        ''' Gets the programmatic name of the real native Network Variable
        ''' </summary>
        Public MustOverride ReadOnly Property VariableName As String

        ''' <summary>
        ''' Key used to pick the LonMark object from the LON service before querying it for
        ''' VariableName.
        ''' </summary>
        Public MustOverride ReadOnly Property LmoName As String

        ''' <summary>
        ''' Setting a type also guarantees a format of that type: when the current format is missing
        ''' or has a different type, a default format for the project's measurement system replaces
        ''' it.
        ''' </summary>
        Public Property Type As TypeFormatInfo Implements INetworkVariableChangeableType.Type
            Get
                Return m_Type
            End Get
            Set(value As TypeFormatInfo)
                ' Only the type part of the incoming info is kept, so a value that also carries a
                ' format is reduced to its type before comparing.
                value = value.Type

                If m_Type <> value Then
                    Dim e As New PropertyChangedEventArgs(Me, "Type", m_Type, value)

                    ' A clone is stored so that later changes to the caller's object cannot alter
                    ' this resource.
                    m_Type = value.Clone
                    OnPropertyChanged(e)

                    Project.NotifyProjectChanged()
                End If

                ' This check runs even when the type did not change, so a resource whose format
                ' was never set still receives one here.
                If Format Is Nothing OrElse m_Type <> Format.Type Then
                    ' Build default format (Either SI or US, based on the target 
                    Dim newFormat = m_Type.Clone
                    ' Any system other than US falls back to SI defaults.
                    If Project.MeasurementSystem = MeasurementSystem.US Then
                        newFormat.ChangeToDefaultUS()
                    Else
                        newFormat.ChangeToDefaultSI()
                    End If

                    ' Update sensor format
                    Format = newFormat
                End If
            End Set
        End Property

        ''' <summary>
        ''' A new value reaches the device only when the network variable exists; otherwise m_Format
        ''' is updated silently, with no event and no port format change.
        ''' </summary>
        Public Overridable Property Format As TypeFormatInfo Implements INetworkVariableChangeableType.Format
            Get
                Return m_Format
            End Get
            Set(value As TypeFormatInfo)
                ' Object.Equals handles Nothing on either side, so assigning the same or an equal
                ' format does nothing.
                If Not Object.Equals(value, m_Format) Then

                    ' Create property change event infos
                    Dim e As New PropertyChangedEventArgs(Me, "Format", m_Format, value)

                    ' Store property value
                    m_Format = value.Clone

                    ' Check if network variable has changed
                    Dim nvar = GetNetworkVariables()(0)
                    ' GetNetworkVariables has already applied the new m_Format once without the
                    ' flag; the call below applies it again with the flag set to True.
                    If nvar IsNot Nothing Then

                        ' Change NV Format
                        nvar.ChangeFormat(m_Format.Clone, True)

                        ' Notify network variable format changed
                        OnNetworkVariableFormatChanged(CType(e.OldValue, TypeFormatInfo),
                                                       CType(e.NewValue, TypeFormatInfo))

                        'change port format
                        ResourceFormat = New DrfFormat(value.Clone)
                        ' AutoSelect is turned off so the port format stays the one derived from
                        ' this NV format.
                        CType(ResourceFormat, DrfFormat).AutoSelect = False

                        ' Notify resource property changed
                        OnPropertyChanged(e)

                        'Sync drivens users except connected ports (ConnectionManager)
                        UpdateResourceDrivenUsers()
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets a boolean indicating whether a custom name was set for the network variable
        ''' </summary>
        Public ReadOnly Property ManualNetworkName As BooleanProperty
            Get
                ' Created in InitializeProperties; the cast depends on that registration having
                ' run.
                Return CType(Properties("ManualNetworkName"), BooleanProperty)
            End Get
        End Property

        ''' <summary>
        ''' Explicit interface implementation that exposes the Boolean value of the
        ''' ManualNetworkName property.
        ''' </summary>
        Private Property INetworkVariableChangeableName_ManualNetworkName As Boolean Implements INetworkVariableChangeableName.ManualNetworkName
            Get
                Return ManualNetworkName.Value
            End Get
            Set(value As Boolean)
                ManualNetworkName.Value = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the associated Network Variable name, if any
        ''' </summary>
        Public ReadOnly Property NetworkName As StringProperty
            Get
                ' Holds the name that WriteNvName sends to the device; it is filled by SetNvName
                ' and is not included in the binary stream.
                Return CType(Properties("NetworkName"), StringProperty)
            End Get
        End Property

#End Region ' Properties 

#Region " Constructors (3) "

        ''' <summary>
        ''' The index is passed on to the base resource; SetNvName only writes a name while Index is
        ''' 0 or more.
        ''' </summary>
        Public Sub New(index As Integer)
            MyBase.New(index)

        End Sub

        ''' <summary>
        ''' Serialization constructor; the type and format fields are rebuilt in SetObjectData.
        ''' </summary>
        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region ' Constructors 

#Region " Methods (15) "

        Protected Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)

            ' Stored as a name rather than as an object because the fields are NonSerialized.
            info.AddValue("Type", m_Type.FullTypeName)
            info.AddValue("Format", m_Format.FullFormatName)
        End Sub

        Protected Overrides Sub SetObjectData(info As System.Runtime.Serialization.SerializationInfo)
            MyBase.SetObjectData(info)

            m_Type = New TypeFormatInfo(info.GetString("Type"))
            Dim format As String = String.Empty
            ' Format is optional in the stream, so data written without it can still be read.
            If SerializationTools.TryGetElementInSerializationInfo(info, "Format", format) Then
                m_Format = New TypeFormatInfo(format)
            End If

            ' Without a stored format, the format becomes a copy of the type, so later code that
            ' clones Format still finds a value.
            If m_Format Is Nothing AndAlso m_Type IsNot Nothing Then
                m_Format = m_Type.Clone
            End If
        End Sub

        ''' <summary>
        ''' Both properties are registered before anything reads them, because ManualNetworkName and
        ''' NetworkName cast lookups by these exact keys.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            Properties.Add(New BooleanProperty(Me, "ManualNetworkName"))
            Properties.Add(New StringProperty(Me, "NetworkName"))

            ' Names are excluded from the binary stream and are handled through Save and SetNvName
            ' instead.
            ManualNetworkName.IncludeInBinaryStream = False
            NetworkName.IncludeInBinaryStream = False

            ManualNetworkName.Value = False

            'force save of name in case of readval (else never saved)
            Save()
        End Sub

        ''' <summary>
        ''' Can run several times for one resource, so type and format are set only while m_Type is
        ''' still Nothing.
        ''' </summary>
        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()

            'when nv have a special configuration (readval, short/double switch), it is called many times
            'setup type and format only 1
            If m_Type Is Nothing Then
                'if ODM file or LmoProfile
                If IsSpecialComponentSupported("LonMarkProfile") OrElse Boolean.Parse(OdmInfo.IsNvSetupFromTemplate) Then
                    ' Template setup fills m_Type and m_Format directly, so no property change
                    ' events or project change notices are raised.
                    SetupFromTemplate()
                Else
                    ' Default type and format used when no template applies.
                    m_Type = New TypeFormatInfo("SNVT_count_inc_f")
                    m_Format = New TypeFormatInfo("SNVT_count_inc_f")
                End If
            End If

            'Sync drivens users except connected ports (ConnectionManager)
            UpdateResourceDrivenUsers()

            ' Pushes the current format to the device variable after the driven users have been
            ' synced.
            InitializeNetworkVariable()
        End Sub

        ''' <summary>
        ''' Reads this variable's entry from the device XML template selected by the LON service's
        ''' program id and takes its display name and full type name from it.
        ''' </summary>
        Protected Sub SetupFromTemplate()
            Dim config As ILonService = DevicePlatform.Device.GetService(Of ILonService)()
            Dim xmlTemplate As New System.Xml.XmlDocument
            xmlTemplate.LoadXml(LonXmlDeviceTemplateManager.GetTemplate(config.ProgramId))
            ' Finds the NV element whose name attribute equals VariableName; the interpolated name
            ' goes straight into the XPath expression.
            Dim nv As System.Xml.XmlElement = xmlTemplate.SelectSingleNode($"//NV[@name='{VariableName}']")

            'not name a index, so if we import a project, name will be reached ?
            Name = XmlTools.GetAttributeValue("displayName", nv, Name)
            ' The format starts as a copy of the template type and is then switched to the default
            ' units of the measurement system.
            m_Type = New TypeFormatInfo(nv.GetAttribute("fullTypeName"))
            m_Format = m_Type.Clone

            'use default system
            If Project IsNot Nothing AndAlso Project.MeasurementSystem = MeasurementSystem.Metric Then
                ' Unlike the Type setter, this test checks for Metric, so a missing Project leads
                ' to US defaults.
                m_Format.ChangeToDefaultSI()
            Else
                m_Format.ChangeToDefaultUS()
            End If
        End Sub

        Private Function IsSpecialComponentSupported(name As String) As Boolean
            ' Assumes DevicePlatform is a ShortStackPlatform; the cast fails for any other
            ' platform type.
            Return CType(DevicePlatform, ShortStackPlatform).DeviceTemplate.IsComponentSupported(name)
        End Function

        ''' <summary>
        ''' Gets the network variable
        ''' </summary>
        ''' <returns></returns>
        Public Function GetNetworkVariables() As INetworkVariable() Implements INetworkVariableChangeableType.GetNetworkVariables
            ' The result always holds one slot; that slot is Nothing when the query finds no
            ' variable, which is what callers test after reading index 0.
            If DevicePlatform Is Nothing Then Return Nothing

            'Find Network Variable
            Dim config As ILonService = DevicePlatform.Device.GetService(Of ILonService)()
            Dim lmo As ILonObject = config.LonMarkObjects(LmoName)
            ' The query matches on the programmatic name, not on NetworkName, so renaming the
            ' variable does not break the lookup.
            Dim nvar As INetworkVariable = CType(lmo.GetObjectFromQuery(String.Concat("NetworkVariables:ProgrammaticName=", VariableName), False), INetworkVariable)

            If nvar IsNot Nothing AndAlso Format IsNot Nothing Then
                ' Each lookup also reapplies the current format to the variable, so every caller
                ' of this method has that side effect.
                nvar.ChangeFormat(Format.Clone)
            End If

            Return {nvar}
        End Function

        ''' <summary>
        ''' Returns either an empty dictionary or a single pairing of the variable with its desired
        ''' NetworkName.
        ''' </summary>
        Private Function GetNetworkVariablesWithNames() As Dictionary(Of INetworkVariable, String) Implements INetworkVariableChangeableName.GetNetworkVariablesWithNames
            Dim nvar = GetNetworkVariables()(0)
            If nvar Is Nothing Then Return New Dictionary(Of INetworkVariable, String)
            Return New Dictionary(Of INetworkVariable, String) From {{nvar, NetworkName.Value}}
        End Function

        ''' <summary>
        ''' Same lookup and format push as GetNetworkVariables, but without the DevicePlatform check
        ''' and without returning the variable.
        ''' </summary>
        Private Sub InitializeNetworkVariable()
            Dim config As ILonService = DevicePlatform.Device.GetService(Of ILonService)()
            Dim lmo As ILonObject = config.LonMarkObjects(LmoName)
            Dim nvar As INetworkVariable = CType(lmo.GetObjectFromQuery(String.Concat("NetworkVariables:ProgrammaticName=", VariableName), False), INetworkVariable)

            If nvar IsNot Nothing AndAlso Format IsNot Nothing Then
                nvar.ChangeFormat(Format.Clone)
            End If
        End Sub

        ''' <summary>
        ''' Changes the type only when the server can retype offline or the device is online, and
        ''' only for an unbound variable.
        ''' </summary>
        Public Overridable Sub SetType() Implements INetworkVariableChangeableType.SetType
            Dim nvar = GetNetworkVariables()(0)

            If nvar Is Nothing Then Return

            If DevicePlatform.Device.GetService(Of ILonService).IsFeatureSupported(ServerFeature.NetworkVariableChangeTypeOffline) OrElse DevicePlatform.DeviceIsOnline Then
                If Not nvar.IsBound Then
                    ' Type is applied before format so the format is set on a variable of the
                    ' matching type.
                    nvar.ChangeType(Type.Clone, False)
                    nvar.ChangeFormat(Format.Clone, True)

                    'Create Network Variable Definitions resource
                    CType(ResourceManager.CreateInactiveResource(GetType(ShortStackNvDefinitionResource), 0),
                          ShortStackNvDefinitionResource).ConfigureDeviceAsync(DevicePlatform)
                End If
            End If
        End Sub

        ''' <summary>
        ''' The interface asks for type filters; an empty list is returned on each call.
        ''' </summary>
        Private Function INetworkVariableChangeableType_GetIncludedTypes() As List(Of IObjectMemberEvaluator) Implements INetworkVariableChangeableType.GetIncludedTypes
            Return New List(Of IObjectMemberEvaluator)
        End Function

        Private Function INetworkVariableChangeableType_GetExcludedTypes() As List(Of IObjectMemberEvaluator) Implements INetworkVariableChangeableType.GetExcludedTypes
            Return New List(Of IObjectMemberEvaluator)
        End Function

        ''' <summary>
        ''' Converts a clone to the default units of the new system and assigns it through the
        ''' Format setter, so the variable and the port format follow.
        ''' </summary>
        Public Overrides Sub ChangeMeasurementSystem(newSystem As MeasurementSystem)
            MyBase.ChangeMeasurementSystem(newSystem)

            If Format IsNot Nothing Then
                Dim newFormat = Format.Clone()
                If newSystem = MeasurementSystem.Metric Then
                    newFormat.ChangeToDefaultSI()
                Else
                    newFormat.ChangeToDefaultUS()
                End If
                Format = newFormat
            End If
        End Sub

        ''' <summary>
        ''' Copying goes through the Type setter, so the target also gets a default format for its
        ''' own project's measurement system.
        ''' </summary>
        Public Overrides Sub CopyTo(resource As ConfigurableResource)
            MyBase.CopyTo(resource)

            If TypeOf resource Is ShortStackNetworkVariableResource Then
                CType(resource, ShortStackNetworkVariableResource).Type = Type
            End If
        End Sub

        ''' <summary>
        ''' Aborts before the base configuration when the variable cannot be found.
        ''' </summary>
        Protected Overrides Sub InternalConfigureDevice(platform As Platform)
            Dim nvar As INetworkVariable = GetNetworkVariables()(0)

            If nvar Is Nothing Then
                'Resource network variable does not exist !
                Return
            End If

            ' The device-side type is reread first so the comparison below uses the current value.
            nvar.RefreshType()

            If Type <> nvar.Type Then
                'Refresh nv type if changes
                SetType()
            End If

            MyBase.InternalConfigureDevice(platform)
        End Sub

        ''' <summary>
        ''' A rename of the resource recomputes the network name; an Index change reruns device
        ''' configuration.
        ''' </summary>
        Protected Overrides Sub OnPropertyChanged(e As PropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)

            'set nv name
            If e.PropertyName = "Name" Then SetNvName() : Return

            'set nv name as index changes (/!\ index just copy name part in /n)
            'print its name (because of rename) -> no error
            If e.PropertyName.Equals("Index") Then InternalConfigureDevice(DevicePlatform)
        End Sub

        ''' <summary>
        ''' m_Manual is True only while NeedToWriteNetworkName fills an empty name, which stops that
        ''' fill from queuing another rename.
        ''' </summary>
        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            MyBase.OnResourcePropertyChanged(e)

            'rename nv if automated and name property have changed
            If e.Property Is NetworkName Then
                If Not m_Manual Then
                    WriteNvName(False)
                End If
            ElseIf e.Property Is ManualNetworkName Then 'resync name if manual is changed
                ' Switching between manual and automatic naming recomputes NetworkName at once.
                SetNvName()
            End If
        End Sub

        ''' <summary>
        ''' NetworkName is recomputed before the base save so the stored name matches the current
        ''' rules.
        ''' </summary>
        Protected Overrides Sub InternalSave()
            SetNvName()

            MyBase.InternalSave()
        End Sub

        Protected Overrides Sub OnFirstUserAdded(user As ResourceUserInfo)
            MyBase.OnFirstUserAdded(user)

            ' Only a newly created resource gets a generated name when its first user is attached.
            If IsNew Then
                SetNvName()
            End If
        End Sub

        ''' <summary>
        ''' Returns an empty string when the name is manual, which tells callers to keep or supply a
        ''' name themselves.
        ''' </summary>
        Private Function GetConditionalName(prefix As String, programmaticName As String) As String
            Dim result As String = String.Empty

            ' Example with GeneralSettings.RenameNetworkVariable True, programmatic name
            ' "nvoValue", prefix "nvo" and Name "Pump": the result is "nvoPump" when prefixes are
            ' on, "Pump" when they are off, and "nvoValue" when Name equals the default display
            ' name.
            If Not ManualNetworkName.Value Then

                'setup via user preferences
                If GeneralSettings.RenameNetworkVariable Then
                    'programmatic name considered as its configuration

                    'just Ex is the name
                    If String.Equals(Name, GetDefaultNameToDisplay(), StringComparison.InvariantCultureIgnoreCase) Then
                        result = programmaticName
                    Else
                        'add prefix or not
                        result = $"{If(GeneralSettings.AddPrefixToNetWorkVariable, prefix, String.Empty)}{Name}"
                    End If

                Else
                    ' With renaming turned off in the settings, the generated name is always the
                    ' programmatic name.
                    result = programmaticName
                End If
            End If

            Return result
        End Function

        ''' <summary>
        ''' Dynamic name setting depending of the resource name and user preferences
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub SetNvName()
            ' The prefix is the first three characters of VariableName; a shorter VariableName
            ' makes Substring throw.
            Dim dName = GetConditionalName(VariableName.Substring(0, 3), VariableName)

            ' In manual mode the existing NetworkName is kept, and VariableName is used only when
            ' that is empty too.
            dName = If(String.IsNullOrEmpty(dName),
                        If(Not String.IsNullOrEmpty(NetworkName.Value),
                            NetworkName.Value, VariableName),
                        dName)

            ' The force flag is set when the chosen name equals the programmatic name and is
            ' passed to Rename in WriteNvName.
            m_ForceSendNetworkVariableName = VariableName.Equals(dName)
            SetNvName(dName, NetworkName)
        End Sub

        Private Sub SetNvName(name As String, prop As StringProperty)
            ' A resource with a negative index never has its name property written.
            If Index >= 0 Then
                ' The value is filtered, saved and then announced, so listeners see the final,
                ' cleaned name.
                prop.Value = FilterInvalidChars(name)
                prop.Save()
                prop.NotifyValueChanged(prop, Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Removes every character listed by Platform.GetInvalidFilenameChars and trims the result;
        ''' for example, " A:B " becomes "AB" if ':' is in that list.
        ''' </summary>
        Private Function FilterInvalidChars(name As String) As String
            'Filter invalid characters
            If Not String.IsNullOrEmpty(name) Then
                For Each c As Char In Platform.GetInvalidFilenameChars()
                    name = name.Replace(CStr(c), "")
                Next
            End If
            Return name.Trim
        End Function

        ''' <summary>
        ''' Lets callers suggest a name that is used only when no generated name applies, so it only
        ''' takes effect in manual mode.
        ''' </summary>
        Public Sub SetNvName(ByVal name As String)
            Dim dName = GetConditionalName(VariableName.Substring(0, 3), VariableName)
            ' Unlike the parameterless overload, there is no fallback to the current NetworkName;
            ' the caller's name is used as given.
            name = If(Not String.IsNullOrEmpty(dName), dName, name)

            m_ForceSendNetworkVariableName = VariableName.Equals(name)
            SetNvName(name, NetworkName)
        End Sub

#Region "net var */\*"

        ''' <summary>
        ''' check if the nvar name needs to be sent/written by ls5
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function NeedToWriteNetworkName()
            ' A missing variable means there is nothing to rename.
            Dim nvar = GetNetworkVariables()(0)
            If nvar Is Nothing Then Return False

            ' Fills an empty NetworkName without OnResourcePropertyChanged queuing another rename.
            m_Manual = True
            If String.IsNullOrEmpty(NetworkName.Value) Then SetNvName()
            m_Manual = False

            'only rename it (and .conf import properties (SetObjectData)) if its name udefer
            Return nvar.Name <> NetworkName.Value
        End Function

        ''' <summary>
        ''' write nv name if necessary
        ''' </summary>
        ''' <param name="sync"></param>
        Protected Sub WriteNvName(sync As Boolean)
            'Abort check: Prevent rename at project load
            If Project Is Nothing OrElse Project.ChangingDevicePlatform Then Return

            'Abort check: prevent rename at LS5 import or copy/paste
            Static inChanging As Boolean = False
            ' The Static guard keeps its value per instance between calls, so a synchronous rename
            ' that changes properties does not start a nested rename.
            If inChanging OrElse Not NeedToWriteNetworkName() Then Return

            If sync = False Then
                ' The queued task performs the rename later through the project's task manager.
                Dim task As New RenameNetworkVariableTask(Me, DevicePlatform)
                Project.TaskManager.AddTask(task)
            Else
                inChanging = True
                Try
                    If String.IsNullOrEmpty(NetworkName.Value) Then
                        SetNvName() 'if name is still empty, regenerate nv name
                    End If

                    Dim nvar = GetNetworkVariables()(0)
                    ' Leaving here still runs the Finally block, so the guard is always cleared.
                    If nvar Is Nothing Then Return

                    Try
                        ' Rename receives the force flag that SetNvName computed; setting Name
                        ' afterwards also updates a bound variable that Rename left unchanged.
                        nvar.Rename(NetworkName.Value, m_ForceSendNetworkVariableName)
                        nvar.Name = NetworkName.Value 'force rename if bound
                    Catch ex As Exception
                        'unbinded nv that can not be renamed
                        'we need to log to know why it failed (message too long for example)
                        ErrorManager.LogError(ex)
                    End Try

                Finally
                    inChanging = False
                End Try
            End If
        End Sub

        Private Sub WriteNetworkVariableNames(sync As Boolean) Implements INetworkVariableChangeableName.WriteNetworkVariableNames
            Me.WriteNvName(sync)
        End Sub

#End Region

        ''' <summary>
        ''' Hook that derived resources override; it runs after the device variable has received the
        ''' new format and before the port format is replaced.
        ''' </summary>
        Protected Overridable Sub OnNetworkVariableFormatChanged(ByVal oldFormat As TypeFormatInfo, ByVal newFormat As TypeFormatInfo)
        End Sub

        ''' <summary>
        ''' Collects leaf nodes depth first; for a root with leaf A and branch B holding B1 and B2,
        ''' the list becomes A, B1, B2, and a node without children adds itself.
        ''' </summary>
        Shared Sub FillTreeNodeList(list As List(Of Drf.TreeNodeBase), node As Drf.TreeNodeBase)
            If node.HasChildren Then
                For Each child In node.Nodes
                    If child.HasChildren Then
                        FillTreeNodeList(list, child)
                    Else
                        list.Add(child)
                    End If
                Next
            Else
                list.Add(node)
            End If
        End Sub

        ''' <summary>
        ''' Base and SI units both resolve in the metric system.
        ''' </summary>
        Private ReadOnly Property IResourceWithUnits_BaseUnits As Units.Unit Implements IResourceWithUnits.BaseUnits
            Get
                Return GetNetworkVariableUnit(MeasurementSystem.Metric)
            End Get
        End Property

        Private ReadOnly Property IResourceWithUnits_SIUnits As Units.Unit Implements IResourceWithUnits.SIUnits
            Get
                Return GetNetworkVariableUnit(MeasurementSystem.Metric)
            End Get
        End Property

        Private ReadOnly Property IResourceWithUnits_USUnits As Units.Unit Implements IResourceWithUnits.USUnits
            Get
                Return GetNetworkVariableUnit(MeasurementSystem.US)
            End Get
        End Property

        Private ReadOnly Property IResourceWithUnits_DefaultMeasurementSystem As MeasurementSystem Implements IResourceWithUnits.DefaultMeasurementSystem
            Get
                ' Starts from the project's system and overrides it with the system of whichever
                ' format gives a unit.
                Dim system = Project.MeasurementSystem

                'Get unit based on network var
                Dim unit = GetNetworkVariableUnit(MeasurementSystem.Metric, Format)
                ' When the NV format gives a metric unit, the format's own system wins, even if
                ' that is US.
                If unit IsNot Nothing AndAlso Format IsNot Nothing Then
                    system = Format.ConversionInfo.MeasurementSystem

                Else
                    'Get unit based on optional port format
                    unit = GetNetworkVariableUnit(ResourceFormat)
                    If unit IsNot Nothing Then
                        system = unit.MeasurementSystem
                    End If
                End If

                Return system
            End Get
        End Property

        ''' <summary>
        ''' Tries the NV format first and then the port format, returning Nothing when neither gives
        ''' a unit.
        ''' </summary>
        Private Function GetNetworkVariableUnit(targetedSystem As MeasurementSystem) As Units.Unit
            'First try to get unit based on nv format first
            Dim unit = GetNetworkVariableUnit(targetedSystem, Format)
            If unit IsNot Nothing Then Return unit

            'Second try to get unit based on fallback port format (no port format set for this resource in our case)
            Return GetNetworkVariableUnit(ResourceFormat)
        End Function

        Private Function GetNetworkVariableUnit(targetedSystem As MeasurementSystem, fromNvFormat As TypeFormatInfo) As Units.Unit
            If fromNvFormat Is Nothing Then Return Nothing

            ' Converts a clone, so reading units for the other system never changes Format itself.
            If fromNvFormat.ConversionInfo.MeasurementSystem <> targetedSystem Then
                fromNvFormat = fromNvFormat.Clone()
                If targetedSystem = MeasurementSystem.Metric Then
                    fromNvFormat.ChangeToDefaultSI()
                Else
                    fromNvFormat.ChangeToDefaultUS()
                End If
            End If

            Return LonUnitMappingManager.GetUnit(fromNvFormat)
        End Function

        ''' <summary>
        ''' Only engineering-unit and DRF port formats give a unit; any other port format returns
        ''' Nothing.
        ''' </summary>
        Private Function GetNetworkVariableUnit(fromPortFormat As PortFormat) As Units.Unit
            Dim unit As Units.Unit = Nothing
            If TypeOf fromPortFormat Is EngineeringUnitsFormat Then
                unit = CType(fromPortFormat, EngineeringUnitsFormat).Units

            ElseIf TypeOf fromPortFormat Is DrfFormat Then
                unit = LonUnitMappingManager.GetUnit(CType(fromPortFormat, DrfFormat).Format)
            End If

            Return unit
        End Function

#End Region

#Region "IPresentValueHolder"

        ''' <summary>
        ''' Returns Nothing when the variable is not found; otherwise the value read from the device
        ''' variable.
        ''' </summary>
        Private Function IPresentValueHolder_GetValue() As Object Implements IPresentValueHolder.GetValue
            Dim nv = GetNetworkVariables()(0)
            If nv Is Nothing Then Return Nothing

            Return nv.Value
        End Function

        Private Function IPresentValueHolder_GetFormattedValue() As String Implements IPresentValueHolder.GetFormattedValue
            ' A missing value becomes Nothing after CStr, so Single.TryParse fails and it is
            ' returned as it is.
            Dim value = CStr(IPresentValueHolder_GetValue())

            'if array, no formatting
            Dim val_as_float As Single
            ' Only values that parse as a single number are formatted; arrays and text pass
            ' through unchanged.
            If Single.TryParse(value, val_as_float) Then
                If ResourceFormat IsNot Nothing Then
                    Return ResourceFormat.GetFormattedText(val_as_float, Project)
                End If
            End If

            Return value
        End Function

        Private Function IPresentValueHolder_GetFormat() As PortFormat Implements IPresentValueHolder.GetFormat
            ' A new DrfFormat wrapping the current NV format is built on every call.
            Return New DrfFormat(Format)
        End Function

#End Region

    End Class

End Namespace
