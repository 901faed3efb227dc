Imports System.ComponentModel
Imports System.Runtime.Serialization

Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Encryption
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools

Namespace Configuration.IP.SmartSense
    ''' <summary>
    ''' Represents a <see cref="SmartSenseEnumeration"/>.
    ''' </summary>
    <Serializable, XmlElementName("Enumeration"), ObjectXmlWriter(GetType(SmartSenseEnumerationXmlWriter))>
    Public Class SmartSenseEnumeration
        Inherits Braretix.Shared.Properties.Component
        Implements ISmartSenseConfigurationCrcDataProvider

#Region "Constructors"

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        Public Sub New(index As Integer, fullKey As String)
            MyBase.New
            m_Index = index
            m_FullKey = fullKey
            ' The monitor is not serialized, so both constructors must create it.
            ' GetConfigurationCrcData and IsComputingConfigurationCrcData would hit a null
            ' reference without it.
            m_ConfigurationDataXmlWrittingMonitor = New ConcurrentExecutionScopeMonitor
        End Sub

        ''' <summary>
        ''' Constructor for serialization.
        ''' </summary>
        Public Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
            ' Only the non-serialized monitor is rebuilt here. The manager stays Nothing until an
            ' owning manager sets it again.
            m_ConfigurationDataXmlWrittingMonitor = New ConcurrentExecutionScopeMonitor
        End Sub

#End Region

#Region "Fields"

        ''' <summary>
        ''' The <see cref="SmartSenseEnumerationManager"/>.
        ''' </summary>
        <NonSerialized()>
        Private m_EnumerationManager As SmartSenseEnumerationManager

        ''' <summary>
        ''' The index.
        ''' </summary>
        <Braretix.Shared.Serialization.XmlElementName("IDX")>
        Private m_Index As Integer

        ''' <summary>
        ''' The full key.
        ''' </summary>
        <Braretix.Shared.Serialization.XmlElementName("KEY")>
        Private m_FullKey As String

        ''' <summary>
        ''' The internal monitor when writing the configuration data xml.
        ''' </summary>
        <NonSerialized()>
        Private m_ConfigurationDataXmlWrittingMonitor As ConcurrentExecutionScopeMonitor

#End Region

#Region "Properties"

        ''' <summary>
        ''' Gets the name.
        ''' </summary>
        <Browsable(False), SerializableProperty(False), Operational(False, PropertyOperationState.All), XmlVisible(False)>
        Public Overrides ReadOnly Property Name() As Braretix.Shared.Properties.GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        ''' <summary>
        ''' Gets the <see cref="SmartSenseEnumerationManager"/>.
        ''' </summary>
        Public ReadOnly Property EnumerationManager() As SmartSenseEnumerationManager
            Get
                Return m_EnumerationManager
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating whether the configuration CRC data is currently being computed.
        ''' </summary>
        Public ReadOnly Property IsComputingConfigurationCrcData() As Boolean Implements ISmartSenseConfigurationCrcDataProvider.IsComputingConfigurationCrcData
            Get
                ' This is true only while GetConfigurationCrcData is writing this object to XML,
                ' so code reached during that write can tell a checksum pass from any other write.
                Return ConfigurationDataXmlWrittingMonitor.CurrentlyWithinScope
            End Get
        End Property

        ''' <summary>
        ''' Gets the index.
        ''' </summary>
        Public ReadOnly Property Index() As Integer
            Get
                Return m_Index
            End Get
        End Property

        ''' <summary>
        ''' Gets the full key.
        ''' </summary>
        Public ReadOnly Property FullKey() As String
            Get
                Return m_FullKey
            End Get
        End Property

        ''' <summary>
        ''' Gets the internal monitor when writing the configuration data xml.
        ''' </summary>
        Private ReadOnly Property ConfigurationDataXmlWrittingMonitor() As ConcurrentExecutionScopeMonitor
            Get
                Return m_ConfigurationDataXmlWrittingMonitor
            End Get
        End Property

#End Region

#Region "Index Management"

        ''' <summary>
        ''' Changes the index.
        ''' </summary>
        Public Sub ChangeIndex(newIndex As Integer)
            ' The hook runs only on a real change, so setting the same index does nothing.
            If m_Index <> newIndex Then
                Dim oldIndex As Integer = m_Index
                m_Index = newIndex
                OnIndexChanged(oldIndex, newIndex)
            End If
        End Sub

        ''' <summary>
        ''' Called when the index has changed.
        ''' </summary>
        Protected Overridable Sub OnIndexChanged(ByVal oldIndex As Integer, ByVal newIndex As Integer)
        End Sub

#End Region

#Region "Full Key Management"

        ''' <summary>
        ''' Changes the full key.
        ''' </summary>
        Public Sub ChangeFullKey(newFullKey As String)
            ' VB string comparison treats Nothing and an empty string as equal, so switching
            ' between them raises no change.
            If m_FullKey <> newFullKey Then
                Dim oldFullKey As String = m_FullKey
                m_FullKey = newFullKey
                OnFullKeyChanged(oldFullKey, newFullKey)
            End If
        End Sub

        ''' <summary>
        ''' Called when the full key has changed.
        ''' </summary>
        Protected Overridable Sub OnFullKeyChanged(oldFullKey As String, newFullKey As String)
        End Sub

#End Region

#Region "EnumerationManager Management"

        ''' <summary>
        ''' Sets the <see cref="EnumerationManager"/>.
        ''' </summary>
        Public Sub SetEnumerationManager(ByVal manager As SmartSenseEnumerationManager)
            Dim oldManager As SmartSenseEnumerationManager = m_EnumerationManager
            ' Reassigning the same manager does nothing. Otherwise the entry is first pulled out
            ' of the old manager's collection, so an enumeration belongs to at most one manager at
            ' a time.
            If oldManager IsNot manager Then
                If Not oldManager Is Nothing Then
                    If oldManager.Enumerations.Contains(Me) Then
                        oldManager.Enumerations.Remove(Me)
                    End If
                End If

                m_EnumerationManager = manager
                OnEnumerationManagerChanged(oldManager, manager)
            End If
        End Sub

        ''' <summary>
        ''' Called when the <see cref="EnumerationManager"/> has changed.
        ''' </summary>
        Protected Overridable Sub OnEnumerationManagerChanged(oldManager As SmartSenseEnumerationManager, newManager As SmartSenseEnumerationManager)
        End Sub

#End Region

#Region "Related Enumeration"

        ''' <summary>
        ''' Gets the related <see cref="Enumeration"/>.
        ''' </summary>
        Public Function GetEnumeration() As Enumeration
            ' A detached enumeration, or one whose manager has no project, has no related
            ' enumeration and yields Nothing.
            If EnumerationManager Is Nothing Then Return Nothing
            If EnumerationManager.Project Is Nothing Then Return Nothing

            Return EnumerationHelper.GetEnumeration(EnumerationManager.Project, Me.FullKey)
        End Function

#End Region

#Region "CRC Computing"

        ''' <summary>
        ''' Gets the configuration data used to compute the CRC.
        ''' </summary>
        Public Function GetConfigurationCrcData() As String Implements ISmartSenseConfigurationCrcDataProvider.GetConfigurationCrcData
            ' The scope covers the whole XML write, so IsComputingConfigurationCrcData stays true
            ' until the string is returned.
            Using New ConcurrentExecutionScope(ConfigurationDataXmlWrittingMonitor)

                Dim xml As New System.Xml.XmlDocument
                Braretix.Shared.Properties.ObjectXmlHelper.WriteToXmlNode(Me, xml)

                Return xml.InnerXml
            End Using
        End Function

        ''' <summary>
        ''' Computes the configuration CRC.
        ''' </summary>
        Public Function ComputeConfigurationCrc() As UInt32
            ' The checksum covers the UTF-8 bytes of the XML from GetConfigurationCrcData, so any
            ' change to what that XML contains changes the CRC.
            Dim dataToCompute As Byte() = System.Text.Encoding.UTF8.GetBytes(GetConfigurationCrcData)

            Dim crc As New CRC32
            Dim hash As Byte() = crc.ComputeHash(dataToCompute)

            Return BinaryConverter.ToUInt32(hash)
        End Function

#End Region

    End Class
End Namespace
