' Represents a LonMark functional block on an AX device and holds its network variables,
' configuration properties and database files as sub-object collections. It is filled either from
' a template description through InitializeFromTemplate, or from a device template XML node, which
' gives the collections loaders instead of filling them. Object requests are written into the
' device's nviRequest variable, and a 500 ms timer spaces consecutive requests apart. GetStatus
' sends an update-status request and then reads the packed status from nvoStatus.
Imports Braretix.Shared.ComponentModel
Imports Braretix.Network.Data.Lon.AX.Protocol
Imports Braretix.Network.Data.Lon.AX.Protocol.v2
Imports Braretix.Shared.Xml
Imports Braretix.Network.Data.Lon.Drf
Imports System.Timers
Imports System.Xml

Namespace Lon.AX
    Partial Public Class AXLonMarkObject
        Inherits LonMarkObject
        Implements IAXEntity

        ' Fields the members below read and write.
        Private m_ConfigurationProperties As GenericNetworkObjectCollection(Of ConfigurationProperty)
        Private m_DatabaseFiles As GenericNetworkObjectCollection(Of DatabaseFile)
        Private m_Name As String
        Private m_NetworkVariables As GenericNetworkObjectCollection(Of NetworkVariable)
        Private m_ProgrammaticName As String
        Private m_TypeIndex As Integer


#Region "Fields"

        ''' <summary>
        ''' SendRequest enables this right after writing a request, and the Elapsed handler disables
        ''' it again. While it is enabled, the next SendRequest waits.
        ''' </summary>
        Private WithEvents m_Timer As New Timers.Timer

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

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return m_ProgrammaticName
            End Get
        End Property

        Public Overrides ReadOnly Property TypeIndex As Integer
            Get
                Return m_TypeIndex
            End Get
        End Property

        Public Overrides ReadOnly Property Index As Integer
            Get
                ' Position within the device's LonMarkObjects collection. SendRequest writes it as
                ' object_id, so it follows any reordering of that list.
                Return Me.Device.LonMarkObjects.IndexOf(Me)
            End Get
        End Property

        Public Overrides ReadOnly Property NetworkVariables As GenericNetworkObjectCollection(Of NetworkVariable)
            Get
                Return m_NetworkVariables
            End Get
        End Property

        Public Overrides ReadOnly Property ConfigurationProperties As GenericNetworkObjectCollection(Of ConfigurationProperty)
            Get
                Return m_ConfigurationProperties
            End Get
        End Property

        Public Overrides ReadOnly Property DatabaseFiles As GenericNetworkObjectCollection(Of DatabaseFile)
            Get
                Return m_DatabaseFiles
            End Get
        End Property

#End Region


#Region "Constructors"
        Public Sub New(owner As LonDevice)
            MyBase.New(owner)

            ' The variable and property collections start empty, and one of the two initializers
            ' fills them or hands them loaders.
            m_NetworkVariables = New GenericNetworkObjectCollection(Of NetworkVariable)(Me, "Network Variables")
            Me.SubObjects.Add(m_NetworkVariables)

            m_ConfigurationProperties = New GenericNetworkObjectCollection(Of ConfigurationProperty)(Me, "Configuration Properties")
            Me.SubObjects.Add(m_ConfigurationProperties)

            m_DatabaseFiles = New GenericNetworkObjectCollection(Of DatabaseFile)(Me, "Files", New AXDatabaseFilesCollectionLoader())
            AddSubObjectCollection(m_DatabaseFiles)

            m_Timer.Interval = 500
        End Sub
#End Region


#Region "Methods"
        ''' <summary>
        ''' Copies the name and type index, then builds configuration properties, NCI entries and
        ''' network variables in that order. A template entry whose name matches an existing
        ''' property does not create a second property. It becomes another element of that property,
        ''' with an index equal to the element count at that moment, so a property that already has
        ''' 2 elements receives index 2.
        ''' </summary>
        Friend Sub InitializeFromTemplate(templateInfo As TemplateLmoInfo)
            m_Name = templateInfo.Name
            m_ProgrammaticName = templateInfo.Name
            m_TypeIndex = templateInfo.TypeIndex

            For Each configurationPropertyTemplateInfo In templateInfo.ConfigurationProperties
                Dim axConfigurationProperty As AXConfigurationProperty = CType(Me.ConfigurationProperties(configurationPropertyTemplateInfo.Name), AXConfigurationProperty)
                If (axConfigurationProperty Is Nothing) Then
                    axConfigurationProperty = New AXConfigurationProperty(Me)
                    ' The property is added before its initialization, so later entries with the
                    ' same name find it through the name lookup.
                    m_ConfigurationProperties.FastAdd(axConfigurationProperty)
                    axConfigurationProperty.InitializeFromTemplate(configurationPropertyTemplateInfo)
                Else
                    'Add the value as an element.

                    Dim elementPrototype As AXConfigurationPropertyElement = New AXConfigurationPropertyElement(axConfigurationProperty, axConfigurationProperty.Elements.Count, configurationPropertyTemplateInfo.BcsName)
                    ' Elements in this loop carry the template's raw value. Elements added in the
                    ' NCI loop below get none.
                    elementPrototype.FastSetRawValue(configurationPropertyTemplateInfo.RawValue)
                    axConfigurationProperty.Elements.Add(elementPrototype)
                End If
            Next

            For Each configurationPropertyTemplateInfo In templateInfo.Ncis

                Dim axConfigurationProperty As AXConfigurationProperty = CType(Me.ConfigurationProperties(configurationPropertyTemplateInfo.Name), AXConfigurationProperty)
                If (axConfigurationProperty Is Nothing) Then
                    axConfigurationProperty = New AXConfigurationProperty(Me)
                    m_ConfigurationProperties.FastAdd(axConfigurationProperty)
                    axConfigurationProperty.InitializeFromTemplate(configurationPropertyTemplateInfo)
                Else
                    Dim elementPrototype As AXConfigurationPropertyElement = New AXConfigurationPropertyElement(axConfigurationProperty, axConfigurationProperty.Elements.Count, configurationPropertyTemplateInfo.BcsName)
                    axConfigurationProperty.Elements.Add(elementPrototype)
                End If

                ' Each NCI also produces a network variable owned by the device rather than by
                ' this object, and it goes into the device's own NetworkVariables collection.
                Dim axNetworkVariable As AXNetworkVariable = New AXNetworkVariable(Me.Device)
                Me.Device.NetworkVariables.Add(axNetworkVariable)
                axNetworkVariable.InitializeFromTemplate(configurationPropertyTemplateInfo)
            Next

            For Each networkVariableTemplateInfo In templateInfo.NetworkVariables
                Dim axNetworkVariable As AXNetworkVariable = New AXNetworkVariable(Me)
                m_NetworkVariables.FastAdd(axNetworkVariable)
                axNetworkVariable.InitializeFromTemplate(networkVariableTemplateInfo)

                CType(Me.Device, AXDevice).AddNetworkVariableReference(axNetworkVariable)
            Next
        End Sub

        ''' <summary>
        ''' Reads the name and typeIndex attributes, and the programmatic name equals the name. No
        ''' children are created here: the collections get loaders over the NVS/NV and CPS/CP paths
        ''' of the node.
        ''' </summary>
        Public Overrides Sub InitializeFromDeviceTemplate(lmoNode As XmlNode)
            m_Name = XmlTools.GetAttributeValue("name", lmoNode)
            m_ProgrammaticName = m_Name
            m_TypeIndex = CInt(XmlTools.GetAttributeValue("typeIndex", lmoNode))
            Me.NetworkVariables.CollectionLoader = New LonXmlEntityCollectionLoader(lmoNode, "NVS/NV", GetType(AXNetworkVariable))
            Me.ConfigurationProperties.CollectionLoader = New LonXmlEntityCollectionLoader(lmoNode, "CPS/CP", GetType(AXConfigurationProperty))
        End Sub
        ''' <summary>
        ''' Only adds to the local collection. RemoveDatabaseFile, by contrast, goes to the
        ''' communication layer without touching the collection.
        ''' </summary>
        Public Overrides Function AddDatabaseFile(filename As String) As DatabaseFile
            Dim myDatabaseFile As AXDatabaseFile = New AXDatabaseFile(Me, filename)
            Me.DatabaseFiles.Add(myDatabaseFile)
            Return myDatabaseFile
        End Function

        Public Overrides Sub RemoveDatabaseFile(filename As String)
            CType(ObjectServer, AXObjectServer).CommunicationLayer.RemoveDatabaseFile(Me, filename)
        End Sub

        ''' <summary>
        ''' Waits while the spacing timer runs. It then writes this object's Index and the request
        ''' into nviRequest on the same device's object with TypeIndex 0, saves that variable and
        ''' starts the timer. If that variable is not found, nothing is written and the timer stays
        ''' off.
        ''' </summary>
        Public Overrides Sub SendRequest(request As DRF.ObjectRequest)
            Do While m_Timer.Enabled
                'Wait
            Loop

            Dim networkVariable As AXNetworkVariable = CType(Me.GetEntityFromQuery("Device/LonMarkObjects:TypeIndex=0/NetworkVariables:ProgrammaticName=nviRequest"), AXNetworkVariable)
            If (networkVariable IsNot Nothing) Then
                networkVariable.RootFieldNode.GetNodeFromPath("object_id").Value = Me.Index
                networkVariable.RootFieldNode.GetNodeFromPath("object_request").Value = request
                networkVariable.Save()
                m_Timer.Enabled = True
            End If

        End Sub

        ''' <summary>
        ''' Sends UpdateStatus first, so it may wait on the request timer. It then refreshes
        ''' nvoStatus and packs four of its bytes into an integer. It returns Nothing when nvoStatus
        ''' is not found.
        ''' </summary>
        Protected Overrides Function GetStatus() As LonMarkObjectStatus
            SendRequest(ObjectRequest.UpdateStatus)

            Dim status As LonMarkObjectStatus

            Dim networkVariable As NetworkVariable = CType(Me.GetEntityFromQuery("Device/LonMarkObjects:TypeIndex=0/NetworkVariables:ProgrammaticName=nvoStatus"), NetworkVariable)
            If (networkVariable Is Nothing) Then
                Return Nothing
            End If

            networkVariable.Refresh()

            Dim objectStatusBytes As Byte() = New Byte(3) {}
            objectStatusBytes = networkVariable.RootFieldNode.RawValueHolder.GetBytes(2, 4)

            Dim value As Integer = 0
            ' Bytes combine least significant first, with byte i shifted by 8*i. For example,
            ' bytes 01 02 00 00 give 1 + 2*256 = 513.
            For i As Integer = 0 To objectStatusBytes.Length - 1
                value = value + (CInt(CByte(objectStatusBytes(i))) << (8 * i))
            Next

            status = New LonMarkObjectStatus(value)

            Return status
        End Function
        ''' <summary>
        ''' Runs on a timer thread once the interval passes. Disabling here ends the wait in
        ''' SendRequest and keeps the timer from firing again.
        ''' </summary>
        Private Sub m_Timer_Elapsed(sender As Object, e As ElapsedEventArgs) Handles m_Timer.Elapsed
            m_Timer.Enabled = False
        End Sub

#End Region

    End Class
End Namespace
