' Wraps an LNS network variable object as a NetworkVariable, reading its name, type, format,
' lengths and links from the interop object and caching some of them in fields where Nothing or -1
' means not yet read. Values are fetched and written either through the turbo data point or
' through explicit fetch and write messages sent to the device, chosen by the object server's
' IsTurbo flag. Type and format changes go through ChangeType, ChangeFormat and ResetFormat, which
' clear the cached type and length, push the format to the server when permanent, and cascade to
' configuration properties that inherit the type. Instances come either from an existing interop
' object or from a device template XML node that is then resolved by programmatic name.
Option Explicit On 

Imports System.Runtime.InteropServices
Imports Echelon.LNS.Interop
Imports Braretix.Shared.Runtime
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared.Xml

Namespace Lon.Lns
	Public Class LnsNetworkVariable
		Inherits NetworkVariable
		Implements ILnsEntity, ILnsMonitorable

		' Fields the members below read and write.
		Private m_Type As TypeFormatInfo

		''' <summary>
		''' The interop object almost every member reads from; the constructor taking only an owner
		''' leaves it unset until InitializeFromDeviceTemplate resolves it.
		''' </summary>
		Private m_LnsNetworkVariable As LcaNetworkVariable
		Private m_Format As TypeFormatInfo
		Private m_ProgrammaticName As String
		Private m_ConfigurationPropertyName As String
		Private m_ConfigurationProperties As GenericNetworkObjectCollection(Of ConfigurationProperty)
		''' <summary>
		''' Length and MaxLength use -1 as the not-yet-read marker; RefreshTypeFromServer and
		''' ChangeType set m_Length back to -1 so the next read goes to the server again.
		''' </summary>
		Private m_Length As Integer = -1
		Private m_MaxLength As Integer = -1

		Public Overrides Property Name() As String
			Get
				Try
					' Not cached: each read goes to the interop object, so a rename made elsewhere
					' is seen at once.
					Return m_LnsNetworkVariable.Name
				Catch ex As Exception
					ErrorManager.LogErrorBackgroundOnly(ex)
					Throw
				End Try
			End Get
			Set(ByVal value As String)
				' Non-forced rename, so assigning the current name again does nothing.
				Rename(value, False)
			End Set
		End Property

		Public Overrides ReadOnly Property ProgrammaticName() As String
			Get
				Try
					' Filled once from the interop object; InitializeFromDeviceTemplate may
					' already have set it from the XML name attribute, in which case the server is
					' not asked.
					If (String.IsNullOrEmpty(m_ProgrammaticName)) Then
						m_ProgrammaticName = m_LnsNetworkVariable.ProgrammaticName
					End If
					Return m_ProgrammaticName
				Catch ex As Exception
					ErrorManager.LogErrorBackgroundOnly(ex)
					Throw
				End Try
			End Get
		End Property

		Public Overrides ReadOnly Property IsChangeableType() As Boolean
			Get
				Try
					Select Case m_LnsNetworkVariable.ChangeableTypeSupport
						' Support levels 1 and 2 both count as changeable; level 2 is also the one
						' for which ChangeType writes SI data.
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

		Public Overrides ReadOnly Property Type() As TypeFormatInfo
			Get
				' The first read resolves the type from the server; if that fails,
				' RefreshTypeFromServer leaves m_Type as Nothing so a later read tries again.
				If m_Type Is Nothing Then
					RefreshTypeFromServer()
				End If
				Return m_Type
			End Get
		End Property

		Public Overrides ReadOnly Property Index() As Integer
			Get
				Return m_LnsNetworkVariable.Index
			End Get
		End Property

		Public Overrides ReadOnly Property MaxLength() As Integer
			Get
				' Computed once. A template-supplied maxLength attribute other than -1 skips this
				' whole lookup.
				If m_MaxLength = -1 Then
					Try
						' We must look in the device template if an NV with the same name 
						' or a CP with the same name exists. If so, the max length of this NV
						' must be set to the length of the other one.
						Dim nvMatch As LnsNetworkVariable
						' The device template is found by the device's program ID, so every device
						' of the same program shares the lookup result.
						Dim dt As LnsDeviceTemplate = DirectCast(Network.GetEntityFromQuery("DeviceTemplates:ProgramId=" + Device.ProgramId.ToString()), LnsDeviceTemplate)
						' A LonMark object number of zero or more means the variable belongs to a
						' LonMark object, so the template is searched under its LonMark objects
						' instead of its top-level variables.
						If m_LnsNetworkVariable.LonMarkObjectNumber >= 0 Then
							nvMatch = DirectCast(dt.GetEntityFromQuery("LonMarkObjects/NetworkVariables:ProgrammaticName=" + m_LnsNetworkVariable.ProgrammaticName), LnsNetworkVariable)
						Else
							nvMatch = DirectCast(dt.GetEntityFromQuery("NetworkVariables:ProgrammaticName=" + m_LnsNetworkVariable.ProgrammaticName), LnsNetworkVariable)
						End If
						If nvMatch IsNot Nothing Then
							' A matching template entry wins: its Length becomes this variable's
							' maximum length.
							m_MaxLength = nvMatch.Length
						Else
							Try
								' Without a template match, the server's MaxLength is used; if
								' reading it throws, the current Length stands in.
								m_MaxLength = m_LnsNetworkVariable.MaxLength
							Catch ex As Exception
								m_MaxLength = m_LnsNetworkVariable.Length
							End Try
						End If
					Catch ex As Exception
						ErrorManager.LogErrorBackgroundOnly(ex)
						Throw
					End Try
				End If
				Return m_MaxLength
			End Get
		End Property

		Public Overrides ReadOnly Property Length() As Integer
			Get
				If m_Length = -1 Then
					Try
						' Cached after the first read; a type change resets it so the size follows
						' the new type.
						m_Length = m_LnsNetworkVariable.Length
					Catch ex As Exception
						ErrorManager.LogErrorBackgroundOnly(ex)
						Throw
					End Try
				End If
				Return m_Length
			End Get
		End Property

		Public Overrides ReadOnly Property Format() As TypeFormatInfo
			Get
				If m_Format Is Nothing Then
					Try
						' With a device the format is bound to its program ID, which non-standard
						' types need; without one only the format type name is used.
						If (Device Is Nothing) Then
							m_Format = New TypeFormatInfo(m_LnsNetworkVariable.DsFormatType)
						Else
							m_Format = New TypeFormatInfo(m_LnsNetworkVariable.DsFormatType, Device.ProgramId)
						End If
					Catch ex As Exception
						ErrorManager.LogErrorBackgroundOnly(ex, "The NV " + Path + " caused an exception when creating the format. The error was: ")
						Throw
					End Try
				End If
				Return m_Format
			End Get
		End Property

		Public Overrides ReadOnly Property Direction() As Braretix.Network.Data.NetworkVariableDirection
			Get
				Try
					' The interop direction value is cast straight to the enum, so both must use
					' the same numbering.
					Return CType(m_LnsNetworkVariable.Direction, NetworkVariableDirection)
				Catch ex As Exception
					ErrorManager.LogErrorBackgroundOnly(ex)
					Throw
				End Try
			End Get
		End Property

		Public ReadOnly Property IsUnderLonMarkObject() As Boolean
			Get
				' Returns False instead of throwing when no interop object has been resolved yet.
				If m_LnsNetworkVariable Is Nothing Then
					Return False
				End If
				Try
					' A LonMark member index of -1 marks a variable that is not a member of any
					' LonMark object.
					Return Not (m_LnsNetworkVariable.LonMarkMemberIndex = -1)
				Catch ex As Exception
					ErrorManager.LogErrorBackgroundOnly(ex)
					Throw
				End Try
			End Get
		End Property

		Public Overrides ReadOnly Property TypeIndex() As Integer
			Get
				Try
					' SnvtId is used as the type index; RefreshTypeFromServer treats a value above
					' 0 as a standard type.
					Return m_LnsNetworkVariable.SnvtId
				Catch ex As Exception
					ErrorManager.LogErrorBackgroundOnly(ex)
					Throw
				End Try
			End Get
		End Property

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
		''' Only InitializeFromDeviceTemplate sets this, from the isNci attribute; variables built
		''' from an interop object always report False.
		''' </summary>
		Private m_IsNci As Boolean
		Public Overrides ReadOnly Property IsNci() As Boolean
			Get
				Return m_IsNci
			End Get
		End Property

		Private m_MonitoringKey As String
		''' <summary>
		''' Stored here for the LNS network's monitoring code, which reads and writes it through
		''' ILnsMonitorable.
		''' </summary>
		Friend Overloads Property MonitoringKey() As String Implements ILnsMonitorable.MonitoringKey
			Get
				Return Me.m_MonitoringKey
			End Get
			Set(ByVal Value As String)
				Me.m_MonitoringKey = Value
			End Set
		End Property

		Friend ReadOnly Property LnsInteropNetworkVariable() As LcaNetworkVariable
			Get
				Return m_LnsNetworkVariable
			End Get
		End Property

		Public Overrides ReadOnly Property ConfigurationPropertyName() As String
			Get
				Return m_ConfigurationPropertyName
			End Get
		End Property

		Public Overrides ReadOnly Property ConfigurationProperties() As GenericNetworkObjectCollection(Of ConfigurationProperty)
			Get
				Return m_ConfigurationProperties
			End Get
		End Property

		''' <summary>
		''' Configuration properties are loaded lazily from the interop object's ConfigProperties
		''' collection by the loader, not read here.
		''' </summary>
		Public Sub New(ByVal owner As RootEntity, ByVal lnsNetworkVariable As LcaNetworkVariable)
			MyBase.New(owner)
			m_LnsNetworkVariable = lnsNetworkVariable

			Dim lecl As New LnsEntityCollectionLoader(m_LnsNetworkVariable, "ConfigProperties", GetType(LnsConfigurationProperty))
			m_ConfigurationProperties = New GenericNetworkObjectCollection(Of ConfigurationProperty)(Me, "Configuration Properties", lecl)
			SubObjects.Add(m_ConfigurationProperties)
		End Sub

		''' <summary>
		''' Leaves the interop object unset; InitializeFromDeviceTemplate must run before most
		''' members can be used.
		''' </summary>
		Public Sub New(ByVal owner As RootEntity)
			MyBase.New(owner)
		End Sub

		Public Overrides Sub InitializeFromDeviceTemplate(ByVal nvNode As System.Xml.XmlNode)
			m_ProgrammaticName = XmlTools.GetAttributeValue("name", nvNode)
			m_ConfigurationPropertyName = XmlTools.GetAttributeValue("cpName", nvNode, String.Empty)
			' A missing maxLength attribute yields -1, which leaves MaxLength to compute its value
			' on first read.
			m_MaxLength = CInt(XmlTools.GetAttributeValue("maxLength", nvNode, -1))
			m_IsNci = CBool(XmlTools.GetAttributeValue("isNci", nvNode, False))

			Dim ft As String = XmlTools.GetAttributeValue("fullTypeName", nvNode)
			' For a configuration-network-input variable that has no fullTypeName of its own, the
			' type name is taken from cpFullTypeName.
			If String.IsNullOrEmpty(ft) AndAlso m_IsNci Then
				ft = XmlTools.GetAttributeValue("cpFullTypeName", nvNode)
			End If

			If (Device IsNot Nothing) Then
				m_Format = New TypeFormatInfo(ft, Device.ProgramId)
			Else
				m_Format = New TypeFormatInfo(ft)
			End If

			' The owner must be either an LnsDevice or an LnsLonMarkObject; any other owner fails
			' the DirectCast in the else branch.
			If TypeOf (Owner) Is LnsDevice Then
				' The interop variable is looked up by the programmatic name read from the XML, so
				' that name has to exist on the device's interface.
				m_LnsNetworkVariable = DirectCast(DirectCast(DirectCast(DirectCast(Owner, LnsDevice).LnsInteropDevice.Interface, Echelon.LNS.Interop.LcaInterface).NetworkVariables, LcaNetworkVariables).ItemByProgrammaticName(m_ProgrammaticName), LcaNetworkVariable)
			Else
				m_LnsNetworkVariable = DirectCast(DirectCast(DirectCast(Owner, LnsLonMarkObject).LnsInteropLonMarkObject.NetworkVariables, LcaNetworkVariables).ItemByProgrammaticName(m_ProgrammaticName), LcaNetworkVariable)
			End If

			' Created with no loader first and assigned the XML loader afterwards, so the
			' configuration properties come from the template's CPS/CP nodes.
			m_ConfigurationProperties = New GenericNetworkObjectCollection(Of ConfigurationProperty)(Me, "Configuration Properties", Nothing)
			SubObjects.Add(m_ConfigurationProperties)
			ConfigurationProperties.CollectionLoader = New LonXmlEntityCollectionLoader(nvNode, "CPS/CP", GetType(LnsConfigurationProperty))
		End Sub

		Private Function GetRawValue() As Byte()
			' Build the explicit message
			Dim msg As New ExplicitMessage(ExplicitMessageType.Read, ExplicitMessageCode.NetworkVariableFetchRequest)
			' Host-based devices take a three-byte index form; others take one byte. Example:
			' index 300 on a host-based device gives data {255, 1, 44}.
			Dim isHostBased As Boolean = DirectCast(Device, LnsDevice).IsHostBased
			If isHostBased Then
				' The data is the index of the nv returned in 2 S16 bit values
				' The first value is always 0xff (if the index is more than 16 bit)
				' The second value is the index in big endian format
				msg.Data = New Byte() {CByte(255), CByte((m_LnsNetworkVariable.Index >> 8) And 255), CByte((m_LnsNetworkVariable.Index) And 255)}
			Else
				' The data is the index of the nv returned in 1 S8 bit values
				msg.Data = New Byte() {CByte((m_LnsNetworkVariable.Index) And 255)}
			End If

			' Send the message
			Dim msgResult As ExplicitMessage = Device.SendMessage(msg)

			' A host-based reply holds two bytes before the value. The value is returned from
			' byte 2 on, at its full length.
			If isHostBased Then
				' In the network variable value response
				' The value follows the first two bytes
				Dim newValue(msgResult.Data.Length - 3) As Byte
				' Example: a six-byte host-based reply sizes newValue to 6 - 3 + 1 = 4 bytes and
				' copies bytes 2 to 5.
				Array.Copy(msgResult.Data, 2, newValue, 0, newValue.Length)
				Return newValue
			Else
				' For devices that are not host-based the reply data is returned as it stands.
				Return msgResult.Data
			End If
		End Function

		Private Function GetRawValueForTurbo() As Byte()
			Try
				' Reads through data point 0 of the interop variable rather than sending a
				' message.
				Dim dp As LcaDataPoint = DirectCast(m_LnsNetworkVariable.GetDataPoint(0), LcaDataPoint)
				Dim rawValue As Array = DirectCast(dp.RawValue, Array)
				' Copies into a new zero-based Byte array, whatever the bounds of the array the
				' data point returns.
				Dim result(rawValue.Length - 1) As Byte
				Array.Copy(rawValue, result, rawValue.Length)
				Return result
			Catch ex As COMException
				ErrorManager.LogErrorBackgroundOnly(ex)
				' COM failures are rethrown as NetworkException with the original as inner
				' exception; other failures are rethrown unchanged.
				Throw New NetworkException(ex.Message, ex)
			Catch ex As Exception
				ErrorManager.LogErrorBackgroundOnly(ex)
				Throw
			End Try
        End Function

        Private Sub SetRawValue()
            ' The root field's bytes are sized to Length, so the written value always matches the
            ' variable's current length.
            Dim valueToWrite() As Byte = RootFieldNode.GetRawValueOfSize(Length)
            Try
                Dim message As New ExplicitMessage(ExplicitMessageType.Write)

                ' Code = ReportInput OR (ReportOutput << 6) OR selector
                message.Code = CType(IIf(m_LnsNetworkVariable.Direction = 0, 128 Or 0, 128 Or 64) Or ((CShort(m_LnsNetworkVariable.Selector >> 8) And 63)), ExplicitMessageCode)
                ' The selector on 8 bits is included in the data
                Dim data() As Byte = New Byte(valueToWrite.Length) {}
                ' data is one byte longer than the value. Byte 0 carries the low 8 bits of the
                ' selector, and the top 6 bits go into the message code. Example: selector 0x3A05
                ' on an input gives code 128 Or 58 = 186 and data byte 0 = 0x05, then the value.
                data(0) = CByte(CInt(m_LnsNetworkVariable.Selector) And 255)
                Array.Copy(valueToWrite, 0, data, 1, valueToWrite.Length)
                message.Data = data
                Device.SendMessage(message)
            Catch ex As COMException
                ' A COM error the object server classes as a warning is swallowed and the write
                ' counts as done.
                If DirectCast(ObjectServer, LnsObjectServer).IsWarningMessage(ex) Then
                    ' We found a warning message, so we do not generate an exception
                Else
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End If
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Sub

        Private Sub SetRawValueForTurbo()
            ' Same sizing as SetRawValue: the bytes written always number Length.
            Dim valueToWrite As Byte() = RootFieldNode.GetRawValueOfSize(Length)
            Try
                Dim dp As LcaDataPoint = DirectCast(m_LnsNetworkVariable.GetDataPoint(0), LcaDataPoint)
                ' Builds a Byte array with lower bound 1 and the same element count, then copies
                ' the value into it before assigning it to the data point.
                Dim arArray As System.Array = Array.CreateInstance(GetType(Byte), New Integer() {valueToWrite.Length}, New Integer() {1})
                Array.Copy(valueToWrite, arArray, valueToWrite.Length)
                dp.RawValue = arArray
            Catch sourceComException As COMException
                ' Warnings from the object server end the write without an exception; any other
                ' COM error is logged and rethrown.
                If DirectCast(ObjectServer, LnsObjectServer).IsWarningMessage(sourceComException) Then
                    ' We found a warning message, so we do not generate an exception
                Else
                    ErrorManager.LogErrorBackgroundOnly(sourceComException)
                    Throw
                End If
            Catch sourceEx As Exception
                ErrorManager.LogErrorBackgroundOnly(sourceEx)
                Throw
            End Try
        End Sub

		Protected Overrides Function GetRawValueFromServer() As Byte()
			' Checks run in order: the connection mode must allow device data, then the device
			' must be enabled for communication, and only then is a transport chosen.
			If Not DirectCast(Network, LnsNetwork).CanAccessDeviceData Then
				Throw New ConnectionModeException("The current connection mode doesn't allow network access.")
			End If

			If Not Device.IsEnabledForCommunication Then
				Throw New ConnectionModeException("The device must be commissioned to access the network.")
			End If

			' Turbo mode reads through the data point; otherwise an explicit fetch message is sent
			' to the device.
			If DirectCast(ObjectServer, LnsObjectServer).IsTurbo Then
				Return GetRawValueForTurbo()
			Else
				Return GetRawValue()
			End If
		End Function

		Public Overrides Sub RefreshTypeFromServer()
			Try
				' A variable whose type is set through a configuration property reads it from that
				' property's fields: node 0 holds the program ID, node 1 the scope and node 2 the
				' type index.
				Dim cp As LnsConfigurationProperty = DirectCast(NvTypeConfigurationProperty, LnsConfigurationProperty)
				If cp IsNot Nothing Then ' It is a NV type changeable via CP
					cp.Refresh()
					' The property is refreshed first so the type is built from values on the
					' server, not from a stale copy.
					m_Type = New TypeFormatInfo(CInt(cp.RootFieldNode.Nodes(2).Value), CType(CInt(cp.RootFieldNode.Nodes(1).Value), FileScope), New ProgramIdInfo(CStr(cp.RootFieldNode.Nodes(0).Value)), TypeTreeSource.NetworkVariable)
				ElseIf (TypeIndex > 0) Then
					' If TypeIndex is defined in an SNVT, the TypeFormatInfo can be built with the TypeIndex value
					m_Type = New TypeFormatInfo(TypeIndex, FileScope.Standard, ProgramIdInfo.Empty, TypeTreeSource.NetworkVariable)
				Else
					' The type is defined in the DS file, and can be passed as a full type name to the TypeFormatInfo Constructor.
					m_Type = New TypeFormatInfo(m_LnsNetworkVariable.DsFormatType, Device.ProgramId)
				End If
				' The length cache and the format are cleared so both are re-derived for the new
				' type.
				m_Length = -1
				ResetFormat()
			Catch ex As Exception
				ErrorManager.LogErrorBackgroundOnly(ex)
				' Clearing the cached type on failure makes the next Type read try the server
				' again instead of returning a half-built value.
				m_Type = Nothing
				Throw
			End Try
		End Sub

		Public Overrides Sub ChangeFormat(ByVal newFormat As Braretix.Network.Data.Lon.TypeFormatInfo, ByVal permanent As Boolean)
			' A format whose root node is missing or whose size differs from Length is ignored and
			' no event is raised. Example: Length 2 and a format of size 4 returns here. Nothing
			' passes this check and clears the format.
			If newFormat IsNot Nothing AndAlso (newFormat.TypeRootNode Is Nothing OrElse newFormat.TypeRootNode.NodeInfo.Size <> Length) Then
				Exit Sub
			End If

			' The root field is rebuilt only when the format actually differs; its own errors are
			' reported there, so NetworkExceptions are absorbed here.
			If Me.Format <> newFormat Then
				m_Format = newFormat
				Try
					ResetRootField()
				Catch ex As NetworkException
					' No need to do anything here, an error has been raised in the ResetRootField function
				End Try
			End If

			If permanent Then
				' Permanent changes are also written to the server's stored format options.
				PermanentlyChangeFormat()
			End If

			' Configuration properties whose type is inherited from this variable get the same
			' format and permanence.
			For Each cp As ConfigurationProperty In ConfigurationProperties
				If cp.TypeInherited Then
					cp.ChangeFormat(newFormat, permanent)
				End If
			Next cp

			' FormatChanged is raised whenever the size check passes, even if the format was
			' already equal.
			OnFormatChanged(System.EventArgs.Empty)
		End Sub

		Private Sub PermanentlyChangeFormat()
			' The previous pause state is restored in the Finally block, so it is put back on
			' success, on a swallowed warning and on a rethrown error.
			Dim oldPause As Boolean = m_LnsNetworkVariable.DsPause
			Try
				m_LnsNetworkVariable.DsPause = True

				If m_Format Is Nothing Then
					' A Nothing format stores an empty format type on the server.
					m_LnsNetworkVariable.DsFormatType = String.Empty
				Else
					m_LnsNetworkVariable.DsFormatType = m_Format.FullFormatName
				End If
				' The new format type is only kept on the server once DsSaveOptions is called.
				m_LnsNetworkVariable.DsSaveOptions()
			Catch ex As COMException
				If DirectCast(ObjectServer, LnsObjectServer).IsWarningMessage(ex) Then
					' We found a warning message, so we do not generate an exception
				Else
					ErrorManager.LogErrorBackgroundOnly(ex)
					Throw
				End If
			Catch ex As Exception
				ErrorManager.LogErrorBackgroundOnly(ex)
				Throw
			Finally
				m_LnsNetworkVariable.DsPause = oldPause
			End Try
		End Sub

		Public Overrides Sub ChangeType(ByVal newType As Braretix.Network.Data.Lon.TypeFormatInfo, ByVal writeSIData As Boolean)
			' A Nothing type is ignored without an error or event.
			If (newType Is Nothing) Then
				Exit Sub
			End If

			Try
				Dim ts As LcaTypeSpec = DirectCast(m_LnsNetworkVariable.TypeSpec, LcaTypeSpec)
				ts.ProgramId = newType.ProgramId.ToString()
				ts.Scope = CShort(CInt(newType.Scope))
				ts.TypeName = newType.TypeName
				' Lookup resolves the program ID, scope and type name; only a spec that comes back
				' complete is applied, otherwise an ArgumentException is raised.
				ts.Lookup()
				If ts.IsComplete Then
					Try
						m_LnsNetworkVariable.TypeSpec = ts
					Catch ex As COMException
						' A warning when assigning the type spec is logged as an important message
						' and the change goes on; any other COM error aborts it.
						If DirectCast(ObjectServer, LnsObjectServer).IsWarningMessage(ex) Then
							ErrorManager.LogMessageBackgroundOnly(ex.Message, ex.Source, MessageSeverity.Important)
						Else
							' Throw exception
							Throw
						End If
					Catch ex As Exception
						Throw
					End Try
					' Cached type and length are cleared before the format change so Length, which
					' ChangeFormat checks against, is read again for the new type.
					m_Type = Nothing
					m_Length = -1
					' A clone of the new type becomes the permanent format, so the caller's object
					' is not shared with this variable.
					ChangeFormat(newType.Clone(), True)
					Format.ChangeToDefaultSI()
					' SI data is written only when asked and when the variable's changeable type
					' support is level 2.
					If writeSIData AndAlso m_LnsNetworkVariable.ChangeableTypeSupport = 2 Then
						WriteSISDData(DirectCast(NvTypeConfigurationProperty, LnsConfigurationProperty), newType)
					End If
					OnTypeChanged(System.EventArgs.Empty)
				Else
					Throw New System.ArgumentException("The change type was aborted because not all parameters were correct.")
				End If
			Catch ex As Exception
				ErrorManager.LogErrorBackgroundOnly(ex)
				Throw
			End Try
		End Sub

		Private Sub WriteSISDData(ByVal cp As LnsConfigurationProperty, ByVal newFormat As TypeFormatInfo)
			If cp Is Nothing Then
				Exit Sub
			End If

			' Refreshed first so the raw bytes captured next are the server's current field 3
			' value.
			cp.Refresh()

			Dim rv() As Byte = cp.RootFieldNode.Nodes(3).RawValue
			' Field 3 is set to null and saved, then its captured bytes are restored and saved
			' again, so the property is written twice and ends with its earlier value.
			cp.RootFieldNode.Nodes(3).Value = NodeType.Null
			cp.Save()
			cp.RootFieldNode.Nodes(3).RawValue = rv
			cp.Save()
		End Sub

		Public Overrides Sub ResetFormat()
			Try
				' The cached format is always cleared, so the next Format read rebuilds it from
				' the server even when nothing else changes.
				m_Format = Nothing
				'We verify if the NV Format is not already the default.
				If Not m_LnsNetworkVariable.DsIsDefaultFormat Then
					m_LnsNetworkVariable.DsFormatType = String.Empty

					' Only non-standard types, those with SnvtId 0, get an explicit default format
					' set from their type spec.
					If m_LnsNetworkVariable.SnvtId = 0 Then
						Dim ts As LcaTypeSpec = DirectCast(m_LnsNetworkVariable.TypeSpec, LcaTypeSpec)

						If ts IsNot Nothing AndAlso Not String.IsNullOrEmpty(ts.TypeName) Then
							ts.Lookup()
							If ts.IsComplete Then
								' The full type name has the form "#" + program ID + "[" + scope +
								' "]." + type name. Example: program ID P, scope 3 and type name T
								' give #P[3].T.
								Dim ft As New TypeFormatInfo("#" + ts.ProgramId + "[" + CStr(CInt(ts.Scope)) + "]." + ts.TypeName)
								' Rebuilt with the converter's default format name, keeping scope
								' and program ID, then applied permanently through ChangeFormat.
								ft = New TypeFormatInfo(ft.FormatConverter.DefaultFormat.FormatName, ft.Scope, ft.ProgramId)
								ChangeFormat(ft, True)
							End If
						End If
					End If
				End If
			Catch ex As Exception
				ErrorManager.LogErrorBackgroundOnly(ex)
				Throw
			End Try
		End Sub

		Public Overrides Sub Save(ByVal force As Boolean)
			' The value is written only when a root field exists and either force is set or the
			' held raw value has changed.
			If RootFieldCreated Then
				If force OrElse RootFieldNode.RawValueHolder.HasChanged() Then
					' Same connection-mode and commissioning checks as reading, done before any
					' write.
					If Not DirectCast(Network, LnsNetwork).CanAccessDeviceData Then
						Throw New ConnectionModeException("The current connection mode doesn't allow network access.")
					End If

					If Not Device.IsEnabledForCommunication Then
						Throw New ConnectionModeException("The device must be commissioned to access the network.")
					End If

					If DirectCast(ObjectServer, LnsObjectServer).IsTurbo Then
						SetRawValueForTurbo()
					Else
						SetRawValue()
					End If
					' The holder is marked saved only after the write returns or a warning is
					' swallowed; a rethrown error leaves it marked as changed.
					RootFieldNode.RawValueHolder.Save()
				End If
			End If

			' Each configuration property is saved whether or not this variable's own value was
			' written.
			For Each cp As ConfigurationProperty In ConfigurationProperties
				cp.Save()
			Next cp
		End Sub

		Public Overrides Sub StartMonitoring()
			' Both this wrapper and its interop object are handed to the network, which starts
			' monitoring the variable.
			DirectCast(Network, LnsNetwork).StartMonitoringVariable(Me, m_LnsNetworkVariable)
		End Sub

		Public Overrides Sub StopMonitoring()
			DirectCast(Network, LnsNetwork).StopMonitoringVariable(Me)
		End Sub

		Public Overrides Function GetHubList(ByVal allowDuplicateSubnetNodeId As Boolean) As NetworkVariableLinkCollection
			Return GetLinks(allowDuplicateSubnetNodeId)
		End Function

		Public Overrides Function GetTargetList(ByVal allowDuplicateSubnetNodeId As Boolean) As NetworkVariableLinkCollection
			Return GetLinks(allowDuplicateSubnetNodeId)
		End Function

		Private Function GetLinks(ByVal allowDuplicateSubnetNodeId As Boolean) As NetworkVariableLinkCollection
			Dim v As LcaNetworkVariable
			Dim appDevice As LcaAppDevice
			Dim nvl As New NetworkVariableLinkCollection()
			' The flag is set before any link is added, so it applies to every entry.
			nvl.AllowDuplicateSubnetNodeId = allowDuplicateSubnetNodeId
			Dim i As Integer
			' The interop collections are one-based, so the loops run from 1 to count.
			For i = 1 To CInt(m_LnsNetworkVariable.NVHubs.count)
				v = DirectCast(m_LnsNetworkVariable.NVHubs.item(i), LcaNetworkVariable)
				' Entries on the same subnet and node with the same programmatic name as this
				' variable are skipped, so the variable never lists itself.
				If Not IsCurrentLnsVariableEqualsTo(v) Then
					appDevice = DirectCast(v.AppDevice, LcaAppDevice)
					nvl.Add(New NetworkVariableLink(CType(Network, LonNetwork), CInt(appDevice.SubnetId), CInt(appDevice.NodeId), v.ProgrammaticName, CInt(v.Index)))
				End If
			Next i
			' Targets are added after hubs into the same collection.
			For i = 1 To CInt(m_LnsNetworkVariable.NVTargets.count)
				v = DirectCast(m_LnsNetworkVariable.NVTargets.item(i), LcaNetworkVariable)
				If Not IsCurrentLnsVariableEqualsTo(v) Then
					appDevice = DirectCast(v.AppDevice, LcaAppDevice)
					nvl.Add(New NetworkVariableLink(CType(Network, LonNetwork), CInt(appDevice.SubnetId), CInt(appDevice.NodeId), v.ProgrammaticName, CInt(v.Index)))
				End If
			Next i

			Return nvl
		End Function

		Private Function IsCurrentLnsVariableEqualsTo(ByVal testNV As LcaNetworkVariable) As Boolean
			' Nothing never matches; otherwise subnet, node and programmatic name must all be
			' equal.
			Return (testNV IsNot Nothing) AndAlso _
				(m_LnsNetworkVariable.AppDevice.SubnetId = testNV.AppDevice.SubnetId And _
				m_LnsNetworkVariable.AppDevice.NodeId = testNV.AppDevice.NodeId And _
				m_LnsNetworkVariable.ProgrammaticName = testNV.ProgrammaticName)
		End Function

		Public Overrides Sub Rename(ByVal name As String, ByVal force As Boolean)
			' Force renames even when the name is unchanged; otherwise an equal name does nothing.
			If force Then
				InternalRename(name)
			Else
				If name <> Me.Name Then
					InternalRename(name)
				End If
			End If
		End Sub

		Private Sub InternalRename(ByVal name As String)
			' Invalid characters are checked before trimming, so any such character anywhere in
			' the input rejects it.
			If name.IndexOfAny(DataObjectServer.GetInvalidNameChars()) >= 0 Then
				Throw New ArgumentException("The network variable name contains invalid characters.")
			End If
			Try
				name = name.Trim()
				If String.IsNullOrEmpty(name) Then
					' A name that is empty after trimming falls back to the programmatic name.
					name = ProgrammaticName
				End If
				' Names are cut to at most 85 characters. Example: a 100-character name keeps its
				' first 85.
				m_LnsNetworkVariable.Name = name.Substring(0, Math.Min(85, name.Length))
			Catch ex As Exception
				ErrorManager.LogErrorBackgroundOnly(ex)
				Throw
			End Try
		End Sub
	End Class
End Namespace
