Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Braretix.Shared.Runtime
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared.Data
Imports Braretix.Shared.Xml
Imports System.Xml

Namespace Lon.Lns
    Public Class LnsNetworkVariable
        Inherits NetworkVariable
        Implements ILnsEntity
        Implements ILnsMonitorable

#Region " Members "
        Private m_LnsNetworkVariable As Echelon.LNS.Interop.LcaNetworkVariable
        Private m_ProgrammaticName As String
        Private m_Type As TypeFormatInfo
        Private m_Length As Integer = -1
        Private m_MaxLength As Integer = -1
        Private m_Format As TypeFormatInfo
        Private m_ConfigurationProperties As GenericNetworkObjectCollection(Of IConfigurationProperty)
        Private m_ConfigurationPropertyName As String
        Private m_MonitoringKey As String
        Private m_IsNci As Boolean
#End Region

        ''' <summary>
        ''' Get or sets the name of the object
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Property Name() As String
            Get
                Try
                    Return m_LnsNetworkVariable.Name
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
            Set(ByVal value As String)
                Rename(value, False)
            End Set
        End Property

        ''' <summary>
        ''' Gets the programmatic name in Active, not sure about others...
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Try
                    ' A null or empty cached name is re-read from LNS on every access.
                    If String.IsNullOrEmpty(m_ProgrammaticName) Then
                        m_ProgrammaticName = m_LnsNetworkVariable.ProgrammaticName
                    End If
                    Return m_ProgrammaticName
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Determines if the NV is a changeable type
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property IsChangeableType() As Boolean
            Get
                Try
                    Select Case m_LnsNetworkVariable.ChangeableTypeSupport
                        ' Only support levels 1 and 2 count as changeable. ChangeType writes SI
                        ' data only for level 2.
                        Case 1, 2
                            Return True
                        Case Else
                            Return False
                    End Select
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Gets the type of this network variable
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property Type() As TypeFormatInfo
            Get
                If m_Type Is Nothing Then
                    RefreshType()
                End If
                Return m_Type
            End Get
        End Property

        ''' <summary>
        ''' Gets the index of the NV
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property Index() As Integer
            Get
                Return m_LnsNetworkVariable.Index
            End Get
        End Property

        ''' <summary>
        ''' Determines if the network variable is local to the device (SNVT_nv_templates will give the length of the serialized NV, which is MaxLength)
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property MaxLength() As Integer
            Get
                ' -1 means not yet resolved. InitializeFromDeviceTemplate may preset it from the
                ' template's maxLength attribute.
                If m_MaxLength = -1 Then
                    Try
                        ' The device template is looked up by the device's program ID. Its
                        ' matching NV length is preferred over the device's own value.
                        Dim dtRef As LnsDeviceTemplate = Network.GetEntityFromQuery("DeviceTemplates:ProgramId=" & Device.ProgramId.ToString())
                        Dim networkVariableRef As LnsNetworkVariable = Nothing
                        ' A LonMarkObjectNumber of 0 or more means the NV sits under a LonMark
                        ' object in the template, so it is searched there.
                        If (m_LnsNetworkVariable.LonMarkObjectNumber) >= 0 Then
                            networkVariableRef = dtRef.GetEntityFromQuery("LonMarkObjects/NetworkVariables:ProgrammaticName=" & m_LnsNetworkVariable.ProgrammaticName)
                        Else
                            networkVariableRef = dtRef.GetEntityFromQuery("NetworkVariables:ProgrammaticName=" & m_LnsNetworkVariable.ProgrammaticName)
                        End If
                        If networkVariableRef IsNot Nothing Then
                            m_MaxLength = networkVariableRef.Length
                        Else
                            '(& .MaxLength -1 is the original value if array)
                            Try
                                ' If MaxLength throws, the current Length is used instead.
                                m_MaxLength = m_LnsNetworkVariable.MaxLength
                            Catch ex As Exception
                                m_MaxLength = m_LnsNetworkVariable.Length
                            End Try
                        End If
                    Catch ex As Exception
                        ' On failure m_MaxLength stays -1, so the next read tries again.
                        ErrorManager.LogErrorBackgroundOnly(ex)
                        Throw
                    End Try
                End If
                Return m_MaxLength
            End Get
        End Property

        ''' <summary>
        ''' Determines the length of the NV depending on its type
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property Length() As Integer
            Get
                ' -1 means not yet read. RefreshType and ChangeType reset it to -1.
                If m_Length = -1 Then
                    Try
                        m_Length = m_LnsNetworkVariable.Length
                    Catch ex As Exception
                        ErrorManager.LogErrorBackgroundOnly(ex)
                        Throw
                    End Try
                End If
                Return m_Length
            End Get
        End Property

        ''' <summary>
        ''' Identifies the format applied to this NV
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property Format() As TypeFormatInfo
            Get
                If m_Format Is Nothing Then
                    Try
                        ' Without a device the format is resolved without a program ID.
                        If Device Is Nothing Then
                            m_Format = New TypeFormatInfo(m_LnsNetworkVariable.DsFormatType)
                        Else
                            m_Format = New TypeFormatInfo(m_LnsNetworkVariable.DsFormatType, Device.ProgramId)
                        End If
                    Catch ex As Exception
                        ErrorManager.LogErrorBackgroundOnly(ex, "The NV " & Path & " caused an exception when creating the format. The error was: ")
                        Throw
                    End Try
                End If
                Return m_Format
            End Get
        End Property

        ''' <summary>
        ''' Identifies if this NV is an input or an output NV
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property Direction() As NetworkVariableDirection
            Get
                Try
                    Return CType(m_LnsNetworkVariable.Direction, NetworkVariableDirection)
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Determines if this network variable exists as a part of a LonMark object
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsUnderLonMarkObject() As Boolean
            Get
                If (m_LnsNetworkVariable Is Nothing) Then
                    ' Nothing converts to False for a Boolean.
                    Return Nothing
                End If
                Try
                    ' A LonMarkMemberIndex of -1 means the NV is not a LonMark object member.
                    Return m_LnsNetworkVariable.LonMarkMemberIndex <> -1
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Gets the NV type index of this NV
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property TypeIndex() As Integer
            Get
                Try
                    Return m_LnsNetworkVariable.SnvtId
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Gets the selector of the NV
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property Selector() As Integer
            Get
                Try
                    Return m_LnsNetworkVariable.Selector
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Indicates wether this is a Network Configuration Input
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property IsNci() As Boolean
            Get
                Return m_IsNci
            End Get
        End Property

#Region " ILnsEntity Members "
        ''' <summary>
        ''' Used for monitoring purposes
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property MonitoringKey() As String Implements Lns.ILnsMonitorable.MonitoringKey
            Get
                Return m_MonitoringKey
            End Get
            Set(ByVal Value As String)
                m_MonitoringKey = Value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Returns the network interface with which this network variable is associated
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend ReadOnly Property LnsInteropNetworkVariable() As Echelon.LNS.Interop.LcaNetworkVariable Implements Lns.ILnsEntity.LnsInteropEntity
            Get
                Return m_LnsNetworkVariable
            End Get
        End Property

        Public Overrides ReadOnly Property ConfigurationPropertyName() As String
            Get
                Return m_ConfigurationPropertyName
            End Get
        End Property
        Public Overrides ReadOnly Property ConfigurationProperties() As GenericNetworkObjectCollection(Of IConfigurationProperty)
            Get
                Return m_ConfigurationProperties
            End Get
        End Property

        ''' <summary>
        ''' Creates a new instance of this object
        ''' </summary>
        ''' <param name="owner"></param>
        ''' <param name="lnsNetworkVariable"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal owner As RootEntity, ByVal lnsNetworkVariable As Echelon.LNS.Interop.LcaNetworkVariable)
            MyBase.New(owner)
            m_LnsNetworkVariable = lnsNetworkVariable
            ' Configuration properties come from the LNS object's ConfigProperties collection.
            Dim collectionLoader As New LnsEntityCollectionLoader(m_LnsNetworkVariable, "ConfigProperties", GetType(LnsConfigurationProperty))
            m_ConfigurationProperties = New GenericNetworkObjectCollection(Of IConfigurationProperty)(Me, "Configuration Properties", collectionLoader)
            SubObjects.Add(m_ConfigurationProperties)
        End Sub

        ''' <summary>
        ''' This constructor leaves the LNS object Nothing. Members that read it fail until
        ''' InitializeFromDeviceTemplate has run.
        ''' </summary>
        Public Sub New(ByVal owner As RootEntity)
            MyBase.New(owner)
        End Sub

        Public Overrides Sub InitializeFromDeviceTemplate(ByVal nvNode As XmlNode)
            ' m_ProgrammaticName must be set before the LNS lookups below, which search by it.
            m_ProgrammaticName = XmlTools.GetAttributeValue("name", nvNode)
            m_ConfigurationPropertyName = XmlTools.GetAttributeValue("cpName", nvNode, String.Empty)
            m_MaxLength = XmlTools.GetAttributeValue("maxLength", nvNode, -1)
            m_IsNci = XmlTools.GetAttributeValue("isNci", nvNode, False)
            Dim fullTypeName As String = XmlTools.GetAttributeValue("fullTypeName", nvNode)
            ' An NCI without fullTypeName takes its type from cpFullTypeName.
            If String.IsNullOrEmpty(fullTypeName) AndAlso m_IsNci Then fullTypeName = XmlTools.GetAttributeValue("cpFullTypeName", nvNode)
            If Device IsNot Nothing Then
                m_Format = New TypeFormatInfo(fullTypeName, Device.ProgramId)
            Else
                m_Format = New TypeFormatInfo(fullTypeName)
            End If
            ' Any owner that is not an LnsDevice is cast to LnsLonMarkObject. Other owner types
            ' throw InvalidCastException.
            If (TypeOf (Owner) Is LnsDevice) Then
                m_LnsNetworkVariable = CType(CType(CType(Owner, LnsDevice).LnsInteropDevice.Interface, Echelon.LNS.Interop.LcaInterface).NetworkVariables, Echelon.LNS.Interop.LcaNetworkVariables).ItemByProgrammaticName(m_ProgrammaticName)
            Else
                m_LnsNetworkVariable = CType(CType(Owner, LnsLonMarkObject).LnsInteropLonMarkObject.NetworkVariables, Echelon.LNS.Interop.LcaNetworkVariables).ItemByProgrammaticName(m_ProgrammaticName)
            End If

            ' The collection is created without a loader and then given one that reads the
            ' template's CPS/CP nodes, not the device.
            Me.m_ConfigurationProperties = New GenericNetworkObjectCollection(Of IConfigurationProperty)(Me, "Configuration Properties", Nothing)
            Me.SubObjects.Add(Me.m_ConfigurationProperties)

            'Set load mechanism
            Me.ConfigurationProperties.CollectionLoader = New LonXmlEntityCollectionLoader(nvNode, "CPS/CP", GetType(LnsConfigurationProperty))

        End Sub

        Private Function GetRawValue() As Byte()
            Dim message As New ExplicitMessage(ExplicitMessageType.Read, ExplicitMessageCode.NetworkVariableFetchRequest)
            Dim isHostBased As Boolean = CType(Device, LnsDevice).IsHostBased
            If (Not isHostBased) Then
                ' Only the low eight bits of the index fit in this single-byte form.
                message.Data = New Byte() {CType(m_LnsNetworkVariable.Index And &HFF, Byte)}
            Else
                ' Host-based devices get a 255 escape byte followed by the 16-bit index, high byte
                ' first. For example, index 300 is sent as {255, 1, 44}.
                message.Data = New Byte() {255, CType(((m_LnsNetworkVariable.Index >> 8) And &HFF), Byte), CType(m_LnsNetworkVariable.Index And &HFF, Byte)}
            End If
            Dim output As ExplicitMessage = Device.SendMessage(message)
            ' For host-based devices the reply data from byte 2 onward is returned. Other devices
            ' get the whole reply data.
            If (isHostBased) Then
                Dim result As Byte() = New Byte(output.Data.Length - 3) {}
                Array.Copy(output.Data, 2, result, 0, output.Data.Length - 2)
                Return result
            Else
                Return output.Data
            End If
        End Function

        Private Function GetRawValueForTurbo() As Byte()
            Dim tempByteArray As Byte()
            Try
                ' RawValue comes back as a plain Array whose bounds are not fixed here. Copying it
                ' into a new zero-based Byte() gives callers an ordinary array of the same length.
                Dim tempArray As Array = CType(m_LnsNetworkVariable.GetDataPoint(0), Echelon.LNS.Interop.LcaDataPoint).RawValue
                ReDim tempByteArray(tempArray.Length - 1)
                Array.Copy(tempArray, tempByteArray, tempArray.Length)
                Return tempByteArray
            Catch ex As COMException
                ErrorManager.LogErrorBackgroundOnly(ex)
                ' COM failures reach callers as NetworkException. Other exceptions are rethrown
                ' unchanged.
                Throw New NetworkException(ex.Message, ex)
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try

        End Function

        Private Sub SetRawValue()
            ' The value is taken at the current Length. If Length is stale after a type change,
            ' the bytes written will have the old size.
            Dim rawValue As Byte() = RootFieldNode.GetRawValueOfSize(Length)
            Try
                Dim message As New ExplicitMessage(ExplicitMessageType.Write)
                ' The code byte is 128 when Direction is 0 and 192 otherwise, OR'ed with the top
                ' six bits of the selector. The low eight bits go in data(0). For example,
                ' selector &H3A05 with Direction 0 gives code &HBA and data(0) = &H05.
                message.Code = CType(IIf(m_LnsNetworkVariable.Direction = 0, CType(128, Integer), CType(192, Integer)) Or ((m_LnsNetworkVariable.Selector >> 8) And &H3F), ExplicitMessageCode)
                ' A VB array bound is the upper index, so this holds rawValue.Length + 1 bytes:
                ' the selector byte followed by the whole value.
                Dim data As Byte() = New Byte(rawValue.Length) {}
                data(0) = CType(m_LnsNetworkVariable.Selector And &HFF, Byte)
                Array.Copy(rawValue, 0, data, 1, rawValue.Length)
                message.Data = data
                Device.SendMessage(message)
            Catch ex As COMException
                If Not CType(ObjectServer, LnsObjectServer).IsWarningMessage(ex) Then
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End If
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Sub

        Private Sub SetRawValueForTurbo()
            Dim rawValue As Byte() = RootFieldNode.GetRawValueOfSize(Length)
            Try
                Dim dp As Echelon.LNS.Interop.LcaDataPoint = CType(m_LnsNetworkVariable.GetDataPoint(0), Echelon.LNS.Interop.LcaDataPoint)
                ' The array has a lower bound of 1 and the same length as rawValue. Array.Copy
                ' fills it by element order, so the first value byte lands at index 1.
                Dim Byteconversion As Array = Array.CreateInstance(GetType(System.Byte), New Integer() {rawValue.Length}, New Integer() {1})
                Array.Copy(rawValue, Byteconversion, rawValue.Length)
                dp.RawValue = Byteconversion
            Catch ex As COMException
                If Not CType(ObjectServer, LnsObjectServer).IsWarningMessage(ex) Then
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw

                End If
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Gets the raw value from the LNS object server
        ''' </summary>
        ''' <returns>The raw value</returns>
        ''' <remarks></remarks>
        Protected Overrides Function GetRawValueFromServer() As Byte()
            ' Connection mode is checked before commissioning, so offline modes report that error
            ' first.
            If Not CType(Network, LnsNetwork).CanAccessDeviceData Then
                Throw New ConnectionModeException("The current connection mode doesn't allow network access.")
            End If
            If Not Device.IsEnabledForCommunication Then
                Throw New ConnectionModeException("The device must be commissioned to access the network.")
            End If
            If CType(Me.ObjectServer, LnsObjectServer).IsTurbo Then
                Return GetRawValueForTurbo()
            Else
                Return GetRawValue()
            End If
        End Function

        ''' <summary>
        ''' Redetermines the type of the network variable from the object server
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub RefreshType()
            Try
                Dim cp As LnsConfigurationProperty = CType(NvTypeConfigurationProperty, LnsConfigurationProperty)
                If (cp IsNot Nothing) Then
                    cp.Refresh()
                    ' The type CP's root field is read by position: node 0 is the program ID, node
                    ' 1 the scope, node 2 the type index. A CP with a different layout would yield
                    ' a wrong type or throw.
                    m_Type = New TypeFormatInfo(CInt(cp.RootFieldNode.Nodes(2).Value), CType(CInt(cp.RootFieldNode.Nodes(1).Value), FileScope), New ProgramIdInfo(CStr(cp.RootFieldNode.Nodes(0).Value)), TypeTreeSource.NetworkVariable)
                ElseIf (Me.TypeIndex > 0) Then
                    m_Type = New TypeFormatInfo(Me.TypeIndex, FileScope.Standard, ProgramIdInfo.Empty, TypeTreeSource.NetworkVariable)
                Else
                    m_Type = New TypeFormatInfo(m_LnsNetworkVariable.DsFormatType, Device.ProgramId)
                End If
                'We will let the length to be determined at first request
                m_Length = -1
                ResetFormat()
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                ' m_Type is cleared on failure so the Type getter retries instead of returning a
                ' half-built type.
                m_Type = Nothing
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Determines if the currently assigned type is a simple type (ex: SNVT_volt) and determine its length
        ''' </summary>
        ''' <param name="newFormat">Returns true if the NV is set to a simple type</param>
        ''' <remarks></remarks>
        Public Overrides Sub ChangeFormat(ByVal newFormat As TypeFormatInfo, ByVal permanent As Boolean)
            ' Do not change the format if the newTFI.TypeRootNode.NodeInfo.Size is not the same as the NV length
            ' since first entering the format editor in a frame of a FB, the only way to fix this problem is to
            ' recreate the FB due to common type NV assignment (inheritage to FB). The GS7 doesn't allow an array of
            ' SNVT_count_f to be edited in the format editor. In Active, it is allowed but will break the link if saved.
            If newFormat Is Nothing OrElse newFormat.TypeRootNode IsNot Nothing AndAlso newFormat.TypeRootNode.NodeInfo.Size = Me.Length Then

                If m_Format <> newFormat Then
                    m_Format = newFormat
                    Try
                        ' A NetworkException here only means the root field could not be rebuilt.
                        ' The new format is kept anyway.
                        ResetRootField()
                    Catch ex As NetworkException 'Device not commissionned or private networking mode
                    End Try

                End If
                If permanent Then
                    PermanentlyChangeFormat()
                End If
                'Reset the format of the configuration properties
                For Each prop As IConfigurationProperty In Me.ConfigurationProperties
                    If prop.TypeInherited Then
                        CType(prop, ILonDataObject).ChangeFormat(newFormat, permanent)
                    End If
                Next
                OnFormatChanged(EventArgs.Empty)
            End If
        End Sub

        Private Sub PermanentlyChangeFormat()
            ' The previous pause state is captured so Finally can restore it whether or not the
            ' save fails.
            Dim isPaused As Boolean = m_LnsNetworkVariable.DsPause
            Try
                m_LnsNetworkVariable.DsPause = True
                Dim fullFormatName As String
                If m_Format IsNot Nothing Then
                    fullFormatName = m_Format.FullFormatName
                Else
                    ' A Nothing format is stored as an empty format type.
                    fullFormatName = String.Empty
                End If
                'Save on Pseudo
                m_LnsNetworkVariable.DsFormatType = fullFormatName
                m_LnsNetworkVariable.DsSaveOptions()
            Catch ex As COMException
                ' COM warnings are swallowed. Only real COM errors are logged and rethrown.
                If Not CType(ObjectServer, LnsObjectServer).IsWarningMessage(ex) Then
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End If
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            Finally
                m_LnsNetworkVariable.DsPause = isPaused
            End Try
        End Sub

        ''' <summary>
        ''' Changes the NV type and sets the SNVT_sd_string value to be the same
        ''' </summary>
        ''' <param name="newType">The new NV type</param>
        ''' <param name="writeSIData">Determines if SNVT_sd_string should be updated</param>
        ''' <remarks></remarks>
        Public Overrides Sub ChangeType(ByVal newType As TypeFormatInfo, ByVal writeSIData As Boolean)
            If Not newType Is Nothing Then
                Try
                    Dim typeSpec As Echelon.LNS.Interop.LcaTypeSpec = m_LnsNetworkVariable.TypeSpec
                    typeSpec.ProgramId = newType.ProgramId.ToString()
                    typeSpec.Scope = CType(newType.Scope, Short)
                    typeSpec.TypeName = newType.TypeName
                    ' Lookup must run before IsComplete is read. An incomplete spec aborts with
                    ' ArgumentException before anything is assigned.
                    typeSpec.Lookup()
                    If typeSpec.IsComplete Then
                        Try
                            m_LnsNetworkVariable.TypeSpec = typeSpec
                        Catch ex As COMException
                            ' A warning lets the type change continue. Any other COM error aborts
                            ' before the cached type and length are cleared.
                            If CType(Me.ObjectServer, LnsObjectServer).IsWarningMessage(ex) Then
                                'A warning generally doesn't break the process. It generally means the resource 
                                '(program id, xfb, sd_string) doesn't exist in the database. 
                                'So we log the message and we continue processing.
                                ErrorManager.LogMessageBackgroundOnly(ex.Message, ex.Source, MessageSeverity.Warning)
                            Else
                                Throw
                            End If
                        Catch ex As Exception
                            Throw
                        End Try
                        ' Type and Length are cleared before ChangeFormat, because its size check
                        ' compares against Length. That comparison must see the new type's length.
                        m_Type = Nothing
                        m_Length = -1
                        'Save new Type into Pseudo file
                        ChangeFormat(newType, True)
                        Format.ChangeToDefaultSI()
                        ' SI data is written only when both the caller asks for it and
                        ' ChangeableTypeSupport is exactly 2.
                        If writeSIData AndAlso m_LnsNetworkVariable.ChangeableTypeSupport = 2 Then
                            WriteSISDData(CType(NvTypeConfigurationProperty, LnsConfigurationProperty), newType)
                        End If
                        OnTypeChanged(EventArgs.Empty)
                    Else
                        Throw New ArgumentException("The change type was aborted because not all parameters were correct.")
                    End If
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try

            End If
        End Sub

        Private Sub WriteSISDData(ByVal cp As LnsConfigurationProperty, ByVal newFormat As TypeFormatInfo)
            If cp IsNot Nothing Then
                cp.Refresh()

                ' Clear the raw value in the SNVT_sd_string
                Dim indicatorSavedRawValue As Byte() = cp.RootFieldNode.Nodes(3).RawValue
                ' Node 3 is first saved as Null. Then the bytes captured above are restored and
                ' saved again, so the device ends with its original content after two writes.
                ' Swapping or dropping either Save changes what reaches the device.
                cp.RootFieldNode.Nodes(3).Value = NodeType.Null ' it will not save the Raw Value but set an internal dirty bit
                cp.Save() ' so that I can force the save

                ' Write the new length value of the SNVT_di_string
                cp.RootFieldNode.Nodes(3).RawValue = indicatorSavedRawValue
                cp.Save()
            End If
        End Sub

        ''' <summary>
        ''' Resets the format of the NV to it's default value
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Public Overrides Sub ResetFormat()
            Try
                ' The format is cleared first so the Format getter rebuilds it from the device on
                ' next read.
                m_Format = Nothing
                If Not m_LnsNetworkVariable.DsIsDefaultFormat Then
                    m_LnsNetworkVariable.DsFormatType = String.Empty
                    ' A default format is built only for non-standard types (SnvtId 0) whose type
                    ' spec resolves completely.
                    If (m_LnsNetworkVariable.SnvtId = 0) Then
                        Dim typeSpec As Echelon.LNS.Interop.LcaTypeSpec = m_LnsNetworkVariable.TypeSpec
                        If (typeSpec IsNot Nothing) AndAlso (Not String.IsNullOrEmpty(typeSpec.TypeName)) Then
                            typeSpec.Lookup()
                            If (typeSpec.IsComplete) Then
                                ' The name has the form "#" + program ID + "[" + scope + "]." +
                                ' type name. For example, program ID P, scope 3 and type T give
                                ' "#P[3].T". It is then replaced by that type's default format
                                ' name.
                                Dim defaultFormat As New TypeFormatInfo("#" & typeSpec.ProgramId & "[" & CStr(typeSpec.Scope) & "]." & typeSpec.TypeName)
                                defaultFormat = New TypeFormatInfo(defaultFormat.FormatConverter.DefaultFormat.FormatName, defaultFormat.Scope, defaultFormat.ProgramId)
                                ChangeFormat(defaultFormat, True)
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Save the current value of the network variable
        ''' If force is True, we will always force the saving
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub Save(ByVal force As Boolean)
            ' The value is written only when a root field exists and either force is set or the
            ' value changed.
            If Me.RootFieldCreated Then
                If force OrElse RootFieldNode.RawValueHolder.HasChanged Then
                    If Not CType(Network, LnsNetwork).CanAccessDeviceData Then
                        Throw New ConnectionModeException("The current connection mode doesn't allow network access.")
                    End If
                    If Not Device.IsEnabledForCommunication Then
                        Throw New ConnectionModeException("The device must be commissioned to access the network.")
                    End If
                    If CType(Me.ObjectServer, LnsObjectServer).IsTurbo Then
                        SetRawValueForTurbo()
                    Else
                        SetRawValue()
                    End If
                    ' The holder is marked saved only after the write succeeds, so a failed write
                    ' stays pending.
                    RootFieldNode.RawValueHolder.Save()
                End If
            End If
            ' Configuration properties are saved every time, even when the NV value itself was not
            ' written.
            For Each prop As IConfigurationProperty In ConfigurationProperties
                CType(prop, ILonDataObject).Save()
            Next
        End Sub

        ''' <summary>
        ''' Start monitoring the network variable. A multicast address will need to be assigned to the PC to be receive the monitoring messages
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub StartMonitoring()
            CType(Me.Network, LnsNetwork).StartMonitoringVariable(Me, m_LnsNetworkVariable)
        End Sub

        ''' <summary>
        ''' Stop monitoring the network variable. The PC does not release the multicast address at closing.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub StopMonitoring()
            CType(Me.Network, LnsNetwork).StopMonitoringVariable(Me)
        End Sub

        ''' <summary>
        ''' Returns a collection of all devices to which the network variable is bound
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetHubList(ByVal allowDuplicateSubnetNodeId As Boolean) As NetworkVariableLinkCollection
            ' This returns the same combined hub-and-target list as GetTargetList.
            Return GetLinks(allowDuplicateSubnetNodeId)
        End Function

        ''' <summary>
        ''' Returns a collection of all devices that are bound to this network variable
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetTargetList(ByVal allowDuplicateSubnetNodeId As Boolean) As NetworkVariableLinkCollection
            Return GetLinks(allowDuplicateSubnetNodeId)
        End Function

        ''' <summary>
        ''' Generates the list of hubs or targets
        ''' </summary>
        ''' <param name="allowDuplicateSubnetNodeId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetLinks(ByVal allowDuplicateSubnetNodeId As Boolean) As NetworkVariableLinkCollection
            Dim links As New NetworkVariableLinkCollection
            ' Whether links with a repeated subnet and node ID are kept is decided by the
            ' collection.
            links.AllowDuplicateSubnetNodeId = allowDuplicateSubnetNodeId
            Dim cnt As Integer = m_LnsNetworkVariable.NVHubs.count
            ' The LNS collections are indexed from 1 to count.
            For i As Integer = 1 To cnt
                Dim nv As Echelon.LNS.Interop.LcaNetworkVariable = m_LnsNetworkVariable.NVHubs.item(i)
                ' The NV itself is left out of the list.
                If Not IsCurrentLnsVariableEqualsTo(nv) Then
                    Dim ad As Echelon.LNS.Interop.LcaAppDevice = nv.AppDevice
                    links.Add(New NetworkVariableLink(Me.Network, ad.SubnetId, ad.NodeId, nv.ProgrammaticName, nv.Index))
                End If
            Next
            cnt = m_LnsNetworkVariable.NVTargets.count
            For i As Integer = 1 To cnt
                Dim nv As Echelon.LNS.Interop.LcaNetworkVariable = m_LnsNetworkVariable.NVTargets.item(i)
                If Not IsCurrentLnsVariableEqualsTo(nv) Then
                    Dim ad As Echelon.LNS.Interop.LcaAppDevice = nv.AppDevice
                    links.Add(New NetworkVariableLink(Me.Network, ad.SubnetId, ad.NodeId, nv.ProgrammaticName, nv.Index))
                End If
            Next
            Return links
        End Function

        Private Function IsCurrentLnsVariableEqualsTo(ByVal testNV As Echelon.LNS.Interop.LcaNetworkVariable) As Boolean
            ' Nothing never matches. All three comparisons run because And does not short-circuit.
            If (testNV IsNot Nothing) AndAlso ((m_LnsNetworkVariable.AppDevice.SubnetId = testNV.AppDevice.SubnetId) And (m_LnsNetworkVariable.AppDevice.NodeId = testNV.AppDevice.NodeId) And (m_LnsNetworkVariable.ProgrammaticName = testNV.ProgrammaticName)) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Rename the NetworkVariable
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub Rename(ByVal name As String, ByVal force As Boolean)
            If force Then
                Me.InternalRename(name)
            Else
                ' The comparison reads Name from LNS. force skips it and renames even to the same
                ' name.
                If name <> Me.Name Then
                    Me.InternalRename(name)
                End If
            End If
        End Sub
    End Class
End Namespace
