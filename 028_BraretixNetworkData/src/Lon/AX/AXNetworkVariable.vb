' Represents one network variable or NCI of an AX device, holding its type, display format,
' selector, length and child configuration properties. It is set up from a variable template, an
' NCI template or a device template XML node. For changeable-type variables, it fetches selector
' and type from the server the first time Type, Format or TypeIndex is read. Format is kept apart
' from Type: it defaults to a copy of Type in default SI form, and it is reset when a refresh
' shows the type index changed. Values, renames, type changes and link lists go through the AX
' object server's communication layer.
Imports System.ComponentModel
Imports Braretix.Shared.Xml
Imports Braretix.Network.Data.Lon.AX.Protocol
Imports Braretix.Network.Data.Lon.AX.Protocol.v2
Imports Braretix.Shared.Linq
Imports Braretix.Shared.Runtime
Imports System.Xml


Namespace Lon.AX

    Partial Public Class AXNetworkVariable
        Inherits NetworkVariable
        Implements IAXEntity

        ' Fields the members below read and write.
        Private m_BcsName As String
        Private m_ConfigurationProperties As GenericNetworkObjectCollection(Of ConfigurationProperty)
        Private m_ConfigurationPropertyName As String
        Private m_Direction As NetworkVariableDirection
        Private m_Format As TypeFormatInfo
        Private m_FormatName As String
        Private m_Index As Integer
        ''' <summary>
        ''' Set only by RefreshNetworkVariableInformation. Until then, the getters of Type, Format,
        ''' TypeIndex and Selector may call the server.
        ''' </summary>
        Private m_InformationRefreshed As Boolean
        Private m_IsChangeableType As Boolean
        Private m_IsNci As Boolean
        Private m_MaxLength As Integer
        Private m_Name As String
        Private m_ProgrammaticName As String
        Private m_Selector As Integer
        Private m_Type As TypeFormatInfo
        Private m_TypeFileProgramId As ProgramIdInfo = ProgramIdInfo.Empty
        Private m_TypeIndex As Integer
        Private m_TypeScope As Drf.FileScope


#Region "Fields"

#End Region


#Region "Properties"
        Public Overrides Property Name As String
            Get
                Return m_Name
            End Get

            Set(value As String)
                m_Name = value
            End Set
        End Property

        Public Overrides ReadOnly Property Index As Integer
            Get
                Return m_Index
            End Get
        End Property

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return m_ProgrammaticName
            End Get
        End Property

        Public Overrides ReadOnly Property Format As TypeFormatInfo
            Get
                ' Format, Type and TypeIndex refresh only for changeable types, whose type the
                ' server may alter. Selector refreshes for any variable.
                If (Not m_InformationRefreshed And m_IsChangeableType) Then
                    RefreshNetworkVariableInformation()
                End If

                ' Whenever m_Format is Nothing, the next read rebuilds the display format as a
                ' copy of Type converted to default SI units.
                If (m_Format Is Nothing) Then
                    m_Format = Me.Type.Clone()
                    m_Format.ChangeToDefaultSI()
                End If
                Return m_Format
            End Get
        End Property

        Public Overrides ReadOnly Property Direction As NetworkVariableDirection
            Get
                Return m_Direction
            End Get
        End Property

        Public Overrides ReadOnly Property TypeIndex As Integer
            Get
                If (Not m_InformationRefreshed And m_IsChangeableType) Then
                    RefreshNetworkVariableInformation()
                End If

                Return m_TypeIndex
            End Get
        End Property

        Public ReadOnly Property TypeScope As Integer
            Get
                Return m_TypeScope
            End Get
        End Property

        Public Overrides ReadOnly Property Selector As Integer
            Get
                ' Reading Selector can contact the server even for fixed-type variables. With no
                ' object server, the refresh returns at once and the template value is kept.
                If (Not m_InformationRefreshed) Then
                    RefreshNetworkVariableInformation()
                End If

                Return m_Selector
            End Get
        End Property

        Public Overrides ReadOnly Property MaxLength As Integer
            Get
                ' Only changeable-type variables have a separate maximum. For the others it equals
                ' the current type size, so a fixed 2-byte type reports 2.
                If (m_IsChangeableType) Then
                    Return m_MaxLength
                Else
                    Return Me.Length
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property Length As Integer
            Get
                ' Size of the current type's root node, so it follows ChangeType and server
                ' refreshes. ChangeFormat rejects formats whose size differs from it.
                Return Me.Type.TypeRootNode.NodeInfo.Size
            End Get
        End Property

        Public Overrides ReadOnly Property IsChangeableType As Boolean
            Get
                Return m_IsChangeableType
            End Get
        End Property

        Public Overrides ReadOnly Property Type As TypeFormatInfo
            Get
                If (Not m_InformationRefreshed And m_IsChangeableType) Then
                    RefreshNetworkVariableInformation()
                End If

                ' Built on first use from TypeIndex, scope and program id, choosing the
                ' configuration-property or network-variable type tree by IsNci. A failure is
                ' logged in the background and then rethrown to the caller.
                If (m_Type Is Nothing) Then
                    Try
                        m_Type = New TypeFormatInfo(Me.TypeIndex, m_TypeScope, m_TypeFileProgramId, CInt(IIf(m_IsNci, DRF.TypeTreeSource.ConfigurationProperty, DRF.TypeTreeSource.NetworkVariable)))
                    Catch ex As Exception
                        ErrorManager.LogErrorBackgroundOnly(ex)
                        Throw
                    End Try
                End If

                Return m_Type
            End Get
        End Property

        Public Overrides ReadOnly Property IsNci As Boolean
            Get
                Return m_IsNci
            End Get
        End Property

        Public ReadOnly Property BcsName As String
            Get
                Return m_BcsName
            End Get
        End Property

        Public Overrides ReadOnly Property ConfigurationPropertyName As String
            Get
                Return m_ConfigurationPropertyName
            End Get
        End Property

        Public Overrides ReadOnly Property ConfigurationProperties As GenericNetworkObjectCollection(Of ConfigurationProperty)
            Get
                Return m_ConfigurationProperties
            End Get
        End Property


#End Region


#Region "Construction"

        Public Sub New(owner As RootEntity)
            MyBase.New(owner)

            ' The device's program id, assigned just below, is what Type later uses to locate the
            ' type.
            m_TypeFileProgramId = ProgramIdInfo.Empty

            m_ConfigurationProperties = New GenericNetworkObjectCollection(Of ConfigurationProperty)(Me, "Configuration Properties")
            SubObjects.Add(m_ConfigurationProperties)

            ' WARNING : Make sure the device is initialized before changing the file scope.
            m_TypeFileProgramId = Me.Device.ProgramId
        End Sub

        ''' <summary>
        ''' Name, programmatic name and BCS name all take the template name. An SnvtScope value that
        ''' is not a defined FileScope falls back to Standard. Configuration properties whose name
        ''' is already present become extra elements of that property.
        ''' </summary>
        Friend Sub InitializeFromTemplate(templateInfo As TemplateNvInfo)
            m_Name = templateInfo.Name
            m_ProgrammaticName = templateInfo.Name
            m_BcsName = templateInfo.Name
            m_Index = templateInfo.Index
            m_TypeIndex = templateInfo.TypeIndex
            m_IsChangeableType = templateInfo.IsChangeableType
            m_MaxLength = CInt(templateInfo.MaxLength)

            If ([Enum].IsDefined(GetType(DRF.FileScope), templateInfo.SnvtScope)) Then
                m_TypeScope = CType(templateInfo.SnvtScope, DRF.FileScope)
            Else
                m_TypeScope = DRF.FileScope.Standard
            End If
            m_Selector = templateInfo.Selector

            For Each configurationPropertyInfo In templateInfo.ConfigurationProperties
                Dim axConfigurationProperty As AXConfigurationProperty = CType(Me.ConfigurationProperties(configurationPropertyInfo.Name), AXConfigurationProperty)
                If (axConfigurationProperty Is Nothing) Then
                    axConfigurationProperty = New AXConfigurationProperty(Me)
                    m_ConfigurationProperties.FastAdd(axConfigurationProperty)
                    axConfigurationProperty.InitializeFromTemplate(configurationPropertyInfo)
                Else
                    Dim elementPrototype As AXConfigurationPropertyElement = New AXConfigurationPropertyElement(axConfigurationProperty, axConfigurationProperty.Elements.Count, configurationPropertyInfo.BcsName)
                    ' Unlike the object-level template loader, elements here receive both Value
                    ' and RawValue through the ordinary setters instead of FastSetRawValue.
                    elementPrototype.Value = configurationPropertyInfo.Value
                    elementPrototype.RawValue = configurationPropertyInfo.RawValue
                    axConfigurationProperty.Elements.Add(elementPrototype)
                End If
            Next
        End Sub

        ''' <summary>
        ''' NCI variant. It marks the variable as an NCI, so Type is built from the
        ''' configuration-property type tree, and keeps a BCS name separate from the name.
        ''' Changeable type stays False, so MaxLength falls back to Length.
        ''' </summary>
        Friend Sub InitializeFromTemplate(templateInfo As TemplateNciInfo)
            m_Name = templateInfo.Name
            m_BcsName = templateInfo.BcsName
            m_ProgrammaticName = templateInfo.Name
            m_Index = templateInfo.Index
            m_TypeIndex = templateInfo.TypeIndex
            m_IsNci = True

            If ([Enum].IsDefined(GetType(DRF.FileScope), templateInfo.TypeScope)) Then
                m_TypeScope = templateInfo.TypeScope
            Else
                m_TypeScope = DRF.FileScope.Standard
            End If
            m_Selector = templateInfo.Selector
        End Sub

        ''' <summary>
        ''' Direction is parsed case-insensitively and defaults to Input, and maxLength defaults to
        ''' the length attribute. The type comes from the format name via TypeFormatInfo rather than
        ''' from an index attribute. m_InformationRefreshed stays False, so a changeable-type
        ''' variable still asks the server on first access.
        ''' </summary>
        Public Overrides Sub InitializeFromDeviceTemplate(nvNode As XmlNode)
            m_Name = XmlTools.GetAttributeValue("name", nvNode)
            m_ProgrammaticName = m_Name

            m_ConfigurationPropertyName = XmlTools.GetAttributeValue("cpName", nvNode, String.Empty)
            m_BcsName = XmlTools.GetAttributeValue("axName", nvNode)
            m_Index = CInt(XmlTools.GetAttributeValue("index", nvNode))
            m_IsChangeableType = CBool(XmlTools.GetAttributeValue("changeableType", nvNode, False))
            m_Direction = CInt([Enum].Parse(GetType(NetworkVariableDirection), XmlTools.GetAttributeValue("direction", nvNode, "Input"), True))
            m_IsNci = CBool(XmlTools.GetAttributeValue("isNci", nvNode, False))

            Dim length As Integer = CInt(XmlTools.GetAttributeValue("length", nvNode))
            m_MaxLength = CInt(XmlTools.GetAttributeValue("maxLength", nvNode, length))

            m_FormatName = XmlTools.GetAttributeValue("fullTypeName", nvNode)
            ' An NCI without fullTypeName takes its type from cpFullTypeName instead.
            If (String.IsNullOrEmpty(m_FormatName) AndAlso m_IsNci) Then
                m_FormatName = XmlTools.GetAttributeValue("cpFullTypeName", nvNode)
            End If
            m_Format = New TypeFormatInfo(m_FormatName, Me.Device.ProgramId)
            ' When the format name yields no type root node, the type index is recorded as 0.
            If (m_Format.TypeRootNode IsNot Nothing) Then
                m_TypeIndex = m_Format.TypeRootNode.NodeInfo.TypeIndex
            Else
                m_TypeIndex = 0
            End If
            m_TypeScope = m_Format.Scope
            ' Type, scope and program id all come from the same format object, so Format and Type
            ' start out consistent.
            m_Type = m_Format.Type
            m_TypeFileProgramId = m_Format.ProgramId

            ' Configuration properties are not created here. The collection gets a loader over the
            ' CPS/CP children of this node.
            Me.ConfigurationProperties.CollectionLoader = New LonXmlEntityCollectionLoader(nvNode, "CPS/CP", GetType(AXConfigurationProperty))
        End Sub
#End Region


#Region "Methods"

#Region "Protected"

        ''' <summary>
        ''' Send the new slot display name to the server.
        ''' </summary>
        Private Sub ChangeSlotDisplayName()
            ' If the server lacks the rename feature, only the local name changes and no error is
            ' raised.
            If (CType(Me.ObjectServer, AXObjectServer).IsFeatureSupported(ServerFeature.NetworkVariableChangeName)) Then
                CType(Me.ObjectServer, AXObjectServer).CommunicationLayer.RenameNetworkVariableSlot(Me, Me.Name)
            End If
        End Sub

        Private Sub SendRawValueToServer()
            ' Sends exactly Length bytes of the root field's raw value, the size of the current
            ' type.
            Dim rawValue As Byte() = Me.RootFieldNode.GetRawValueOfSize(Me.Length)
            CType(Me.ObjectServer, AXObjectServer).CommunicationLayer.SetNetworkVariableValue(Me, rawValue)
        End Sub


        Protected Overrides Function GetRawValueFromServer() As Byte()
            Return CType(Me.ObjectServer, AXObjectServer).CommunicationLayer.GetNetworkVariableValue(Me)
        End Function
#End Region


#Region "Public"
        ''' <summary>
        ''' A non-null format is accepted only if it has a root node whose size equals Length;
        ''' otherwise the call returns silently, without raising FormatChanged. Nothing always
        ''' passes the check. On a real change, the format name is updated and the root field reset.
        ''' The new format is then passed to every configuration property that inherits its type,
        ''' and FormatChanged is raised even when the format was unchanged.
        ''' </summary>
        Public Overrides Sub ChangeFormat(newFormat As TypeFormatInfo, permanent As Boolean)
            If (newFormat IsNot Nothing) Then
                If (newFormat.TypeRootNode Is Nothing) Then
                    Return
                ElseIf (newFormat.TypeRootNode.NodeInfo.Size <> Me.Length) Then
                    Return
                End If
            End If

            ' Refreshing before the comparison makes Me.Format reflect the server's current type
            ' rather than a default built from template data.
            If (Not m_InformationRefreshed And m_IsChangeableType) Then
                RefreshNetworkVariableInformation()
            End If

            If (Me.Format <> newFormat) Then
                m_Format = newFormat
                If (m_Format IsNot Nothing) Then
                    m_FormatName = m_Format.FormatName
                Else
                    m_FormatName = String.Empty
                End If

                ResetRootField()
            End If

            For Each configurationProperty As ConfigurationProperty In Me.ConfigurationProperties
                If (configurationProperty.TypeInherited) Then
                    configurationProperty.ChangeFormat(newFormat, permanent)
                End If
            Next

            OnFormatChanged(EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Force the information to be refreshed.
        ''' </summary>
        Public Overrides Sub RefreshTypeFromServer()
            RefreshNetworkVariableInformation()
        End Sub

        ''' <summary>
        ''' Fetches selector and type from the server and marks the information refreshed, and does
        ''' nothing without an object server. The old type index is read from m_Format, because
        ''' reading Format here would call back into this method before the flag is set. If a format
        ''' existed and its type index differs from the new one, the format is reset: for example, a
        ''' format built for type 5 is reset when the server reports type 8.
        ''' </summary>
        Public Sub RefreshNetworkVariableInformation()
            If (Me.ObjectServer Is Nothing) Then
                Return
            End If

            Dim networkVariableInfo As NetworkVariableInfo = CType(Me.ObjectServer, AXObjectServer).CommunicationLayer.GetNetworkVariableInfo(Me)
            Dim oldTypeIndex As Integer = -1
            If ((m_Format IsNot Nothing) AndAlso (m_Format.TypeRootNode IsNot Nothing)) Then
                oldTypeIndex = m_Format.TypeRootNode.NodeInfo.TypeIndex
            End If

            m_Selector = networkVariableInfo.Selector
            m_Type = networkVariableInfo.Type
            m_TypeIndex = m_Type.TypeRootNode.NodeInfo.TypeIndex
            m_TypeScope = m_Type.Scope
            m_TypeFileProgramId = m_Type.ProgramId
            m_InformationRefreshed = True

            If ((oldTypeIndex <> -1) AndAlso (oldTypeIndex <> m_TypeIndex)) Then
                ResetFormat()
            End If

        End Sub

        ''' <summary>
        ''' Tells the server first when there is one, then updates the local type, scope and format
        ''' name. m_Type is replaced before ChangeFormat runs, so ChangeFormat's size check compares
        ''' against the new type's Length. newType must have a root node, otherwise reading its type
        ''' index fails.
        ''' </summary>
        Public Overrides Sub ChangeType(newType As TypeFormatInfo, writeSIData As Boolean)
            If (Me.ObjectServer IsNot Nothing) Then
                CType(Me.ObjectServer, AXObjectServer).CommunicationLayer.ChangeNetworkVariableType(Me, newType)
            End If

            m_TypeIndex = newType.TypeRootNode.NodeInfo.TypeIndex
            m_TypeScope = newType.Scope
            m_Type = newType.Clone()
            m_FormatName = newType.FullFormatName
            ChangeFormat(newType.Clone(), False)
            Me.Format.ChangeToDefaultSI()
            OnTypeChanged(EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' The value is sent only when the root field exists and either force is set or the raw
        ''' value has changed. The holder is saved after the send, so an exception from the server
        ''' skips that save. Configuration properties are saved every time, regardless of force.
        ''' </summary>
        Public Overrides Sub Save(force As Boolean)
            If (Me.RootFieldCreated) Then
                If (force OrElse Me.RootFieldNode.RawValueHolder.HasChanged()) Then
                    SendRawValueToServer()
                    Me.RootFieldNode.RawValueHolder.Save()
                End If
            End If

            For Each configurationProperty As ConfigurationProperty In Me.ConfigurationProperties
                configurationProperty.Save()
            Next
        End Sub

        Public Overrides Function GetHubList(allowDuplicateSubnetNodeId As Boolean) As NetworkVariableLinkCollection
            Return CType(Me.ObjectServer, AXObjectServer).CommunicationLayer.GetNetworkVariableHubList(Me, allowDuplicateSubnetNodeId)
        End Function

        Public Overrides Function GetTargetList(allowDuplicateSubnetNodeId As Boolean) As NetworkVariableLinkCollection
            Return CType(Me.ObjectServer, AXObjectServer).CommunicationLayer.GetNetworkVariableTargetList(Me, allowDuplicateSubnetNodeId)
        End Function

        Public Overrides Sub StartMonitoring()
            CType(Me.ObjectServer, AXObjectServer).StartMonitoringVariable(Me)
        End Sub

        Public Overrides Sub StopMonitoring()
            CType(Me.ObjectServer, AXObjectServer).StopMonitoringVariable(Me)
        End Sub

        Public Overrides Sub ResetFormat()
            ChangeFormat(Nothing)
        End Sub

        ''' <summary>
        ''' Without force, renaming to the current name does nothing. With force, validation and the
        ''' server rename run again even for the same name.
        ''' </summary>
        Public Overrides Sub Rename(name As String, force As Boolean)
            If (force) Then
                InternalRename(name)
            ElseIf (name <> Me.Name) Then
                InternalRename(name)
            End If
        End Sub

        Private Sub InternalRename(name As String)
            ' A name containing any character from DataObjectServer.GetInvalidNameChars is
            ' rejected before anything is changed.
            If (name.IndexOfAny(DataObjectServer.GetInvalidNameChars()) >= 0) Then
                Throw New ArgumentException("The network variable name contains invalid characters.")
            End If

            m_Name = name
            ChangeSlotDisplayName()
        End Sub
#End Region

#End Region

    End Class
End Namespace
