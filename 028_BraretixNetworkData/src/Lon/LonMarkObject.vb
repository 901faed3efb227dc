' Defines the abstract base for a device's functional blocks, plus a small read-only decoder for
' their status word. Subclasses supply the index values, the configuration property and network
' variable collections, database file add and remove, request sending, and status fetching. The
' base class builds the shared behaviour by looping over those two collections, always
' configuration properties first and network variables second. Status is fetched lazily through
' GetStatus and cached in a field until RefreshStatus replaces it. Each fetch yields a
' LonMarkObjectStatus, which wraps one integer and exposes its bits as Boolean flags.
Namespace Lon
''' <summary>
''' Functional block owned by a device, holding its own configuration properties and network
''' variables.
''' </summary>
Public MustInherit Class LonMarkObject
    Inherits Entity
    Implements IDatabaseFileContainer
    Implements IXmlTemplateLoadable
    Implements ILonMarkObject

#Region "Private Members"
    ''' <summary>
    ''' Nothing means not fetched yet; it is filled by the Status getter on a cache miss and by
    ''' RefreshStatus. If GetStatus returns Nothing, every Status read calls GetStatus again.
    ''' </summary>
    Private m_Status As LonMarkObjectStatus
#End Region

#Region "Public Methods and Properties"
    ''' <summary>
    ''' Nothing when the owner is not a LonDevice.
    ''' </summary>
    Public ReadOnly Property Device() As LonDevice
        Get
            ' TryCast yields Nothing rather than throwing when the owner is some other RootEntity
            ' type.
            Return TryCast(Me.Owner, LonDevice)
        End Get
    End Property

    Public MustOverride ReadOnly Property TypeIndex As Integer
    Public MustOverride ReadOnly Property Index As Integer Implements ILonMarkObject.Index
    ''' <summary>
    ''' ValueChanged, Save, Cancel, ChangeMeasurementSystem and
    ''' ResetConfigurationPropertiesToDefaultValue all enumerate this collection and
    ''' ConfigurationProperties. An implementation must return a collection, even an empty one,
    ''' because For Each over Nothing throws.
    ''' </summary>
    Public MustOverride ReadOnly Property NetworkVariables() As GenericNetworkObjectCollection(Of NetworkVariable)
    Public MustOverride ReadOnly Property ConfigurationProperties() As GenericNetworkObjectCollection(Of ConfigurationProperty)

    ''' <summary>
    ''' Configuration properties are checked before network variables, and the first pending change
    ''' returns True.
    ''' </summary>
    Public ReadOnly Property ValueChanged() As Boolean
        Get
            For Each prop As ConfigurationProperty In Me.ConfigurationProperties
                If prop.IsValueChanged Then
                    Return True
                End If
            Next

            For Each nv As NetworkVariable In NetworkVariables
                If nv.IsValueChanged Then
                    Return True
                End If
            Next

            Return False
        End Get
    End Property

    Public MustOverride Function AddDatabaseFile(ByVal filename As String) As DatabaseFile Implements IDatabaseFileContainer.AddDatabaseFile

    ''' <summary>
    ''' The DatabaseFile overload further down routes through this name-based member, so a subclass
    ''' only has to implement removal by name.
    ''' </summary>
    Public MustOverride Sub RemoveDatabaseFile(ByVal filename As String) Implements IDatabaseFileContainer.RemoveDatabaseFile

    Public MustOverride Sub SendRequest(ByVal request As Drf.ObjectRequest) Implements ILonMarkObject.SendRequest

    Public MustOverride ReadOnly Property DatabaseFiles As GenericNetworkObjectCollection(Of DatabaseFile) Implements IDatabaseFileContainer.DatabaseFiles

    ''' <summary>
    ''' Status is fetched once and cached; later reads return the same object until RefreshStatus is
    ''' called.
    ''' </summary>
    Public Overridable ReadOnly Property Status As LonMarkObjectStatus Implements ILonMarkObject.Status
        Get
            ' The getter calls GetStatus only on the first read or after the field is cleared;
            ' later reads do no further work.
            If (m_Status Is Nothing) Then
                m_Status = Me.GetStatus
            End If

            Return m_Status
        End Get
    End Property


    ''' <summary>
    ''' Same path rule as devices: empty without an owner, with the leading separator trimmed.
    ''' </summary>
    Public Overrides ReadOnly Property QueryPath() As String
        Get
            If Me.Owner Is Nothing Then
                Return String.Empty
            End If

            ' For example, an owner path "Net/Dev" and ProgrammaticName "Lamp" give
            ' Net/Dev/LonMarkObjects:ProgrammaticName="Lamp". If the owner path is empty, the
            ' result starts with "/", and TrimStart removes it along with any further leading
            ' slashes.
            Return String.Concat(Me.Owner.QueryPath, "/LonMarkObjects:ProgrammaticName=""", Me.ProgrammaticName, """").TrimStart("/"c)
        End Get
    End Property
#End Region


    ''' <summary>
    ''' Protected, so only subclasses construct instances; the owner is handed straight to Entity.
    ''' </summary>
    Protected Sub New(ByVal owner As RootEntity)
        MyBase.New(owner)
    End Sub

#Region "Virtual Methods (XML Loadable)"
    ''' <summary>
    ''' The base implementation ignores lmoNode, so passing Nothing is harmless here; subclasses
    ''' that read template XML override it.
    ''' </summary>
    Public Overridable Sub InitializeFromDeviceTemplate(ByVal lmoNode As Xml.XmlNode) Implements IXmlTemplateLoadable.InitializeFromDeviceTemplate
        ' Nothing to do here
    End Sub
#End Region

    ''' <summary>
    ''' Called by the Status getter on a cache miss and unconditionally by RefreshStatus.
    ''' </summary>
    Protected MustOverride Function GetStatus() As LonMarkObjectStatus

    ''' <summary>
    ''' Private explicit implementation that maps the ILonObject member onto the inherited
    ''' ProgrammaticName.
    ''' </summary>
    Private ReadOnly Property LonObject_ProgrammaticName As String Implements ILonObject.ProgrammaticName
        Get
            Return ProgrammaticName
        End Get
    End Property

    Private Function LonObject_GetObjectFromQuery(query As String, caseSensitive As Boolean) As INetworkObject Implements ILonObject.GetObjectFromQuery
        ' TryCast turns a found object that is not an INetworkObject into Nothing instead of an
        ' exception.
        Return TryCast(GetObjectFromQuery(query, caseSensitive), INetworkObject)
    End Function

    Public Overrides Function Display() As String
        Return Me.ProgrammaticName
    End Function

    ''' <summary>
    ''' Each item saves itself, configuration properties first. An exception from one item stops the
    ''' loop, leaving later items unsaved.
    ''' </summary>
    Public Sub Save()
        For Each prop As ConfigurationProperty In ConfigurationProperties
            prop.Save()
        Next

        For Each nv As NetworkVariable In NetworkVariables
            nv.Save()
        Next
    End Sub

    ''' <summary>
    ''' Mirrors Save, discarding each item's pending change in the same order.
    ''' </summary>
    Public Sub Cancel()
        For Each prop As ConfigurationProperty In ConfigurationProperties
            prop.Cancel()
        Next

        For Each nv As NetworkVariable In NetworkVariables
            nv.Cancel()
        Next
    End Sub

    ''' <summary>
    ''' Forwards the new system to every configuration property and network variable; the block
    ''' itself stores no measurement system.
    ''' </summary>
    Public Sub ChangeMeasurementSystem(ByVal newSystem As MeasurementSystem)
        For Each prop As ConfigurationProperty In ConfigurationProperties
            prop.ChangeMeasurementSystem(newSystem)
        Next

        For Each nv As NetworkVariable In NetworkVariables
            nv.ChangeMeasurementSystem(newSystem)
        Next
    End Sub

    ''' <summary>
    ''' Delegates to the name-based overload.
    ''' </summary>
    Public Sub RemoveDatabaseFile(ByVal [file] As DatabaseFile) Implements IDatabaseFileContainer.RemoveDatabaseFile
        ' Invoke remove
        Me.RemoveDatabaseFile([file].Name)
    End Sub

    Public Sub WriteDatabaseFile(ByVal baseName As String, ByVal data As Byte()) Implements IDatabaseFileContainer.WriteDatabaseFile
        ' Me is passed as the container, so the helper works against this block's own database
        ' files.
        DatabaseFileHelper.WriteDatabaseFile(Me, baseName, data)
    End Sub

    Public Function ReadDatabaseFile(ByVal baseName As String) As Byte() Implements IDatabaseFileContainer.ReadDatabaseFile
        Return DatabaseFileHelper.ReadDatabaseFile(Me, baseName)
    End Function

    ''' <summary>
    ''' Clearing first means that if GetStatus throws, the cache stays empty and the next Status
    ''' read fetches again instead of returning the old value.
    ''' </summary>
    Public Sub RefreshStatus() Implements ILonMarkObject.RefreshStatus
        ' Force refresh of the status
        m_Status = Nothing
        m_Status = Me.GetStatus
    End Sub

    ''' <summary>
    ''' Configuration properties reset their values directly, while each network variable receives
    ''' the same-named call instead. Being Overridable, a subclass may change this order or scope.
    ''' </summary>
    Public Overridable Sub ResetConfigurationPropertiesToDefaultValue()
        For Each prop As ConfigurationProperty In ConfigurationProperties
            prop.ResetToDefaultValue()
        Next

        For Each nv As NetworkVariable In NetworkVariables
            nv.ResetConfigurationPropertiesToDefaultValue()
        Next
    End Sub
End Class

''' <summary>
''' Decodes a status word in which each flag property tests one bit. For example, 2080 = 2048 + 32,
''' so CommFailure and Disabled are True and every other flag is False. Bit 20 (1048576) and bits
''' above 23 have no property and can only be read through Summary.
''' </summary>
Public Class LonMarkObjectStatus
#Region "Private Members"
    ''' <summary>
    ''' Set only by the constructor, so an instance is a fixed snapshot. A newer status needs a new
    ''' instance, which RefreshStatus obtains.
    ''' </summary>
    Private m_NumericValue As Integer
#End Region

#Region "Public Methods and Properties"
    Public ReadOnly Property AlarmNotifyDisabled As Boolean
        Get
            ' Each flag is an And mask test against one power of two; this one is bit 17.
            Return (m_NumericValue And 131072) <> 0
        End Get
    End Property 'AlarmNotifyDisabled

    Public ReadOnly Property CommFailure As Boolean
        Get
            Return (m_NumericValue And 2048) <> 0
        End Get
    End Property 'CommFailure

    Public ReadOnly Property Disabled As Boolean
        Get
            Return (m_NumericValue And 32) <> 0
        End Get
    End Property 'Disabled

    Public ReadOnly Property ElectricalFault As Boolean
        Get
            Return (m_NumericValue And 8192) <> 0
        End Get
    End Property 'ElectricalFault

    Public ReadOnly Property FailSelfTest As Boolean
        Get
            Return (m_NumericValue And 1024) <> 0
        End Get
    End Property 'FailSelfTest

    Public ReadOnly Property FeedbackFailure As Boolean
        Get
            ' Bit 0, the lowest bit, so any odd status value reports FeedbackFailure.
            Return (m_NumericValue And 1) <> 0
        End Get
    End Property 'FeedbackFailure

    Public ReadOnly Property InAlarm As Boolean
        Get
            ' Bit 22. For example, 4194305 = 4194304 + 1 reports InAlarm and FeedbackFailure, and
            ' every other flag is False.
            Return (m_NumericValue And 4194304) <> 0
        End Get
    End Property 'InAlarm

    Public ReadOnly Property InOverride As Boolean
        Get
            Return (m_NumericValue And 2097152) <> 0
        End Get
    End Property 'InOverride

    Public ReadOnly Property InvalidId As Boolean
        Get
            Return (m_NumericValue And 128) <> 0
        End Get
    End Property 'InvalidId

    Public ReadOnly Property InvalidRequest As Boolean
        Get
            Return (m_NumericValue And 64) <> 0
        End Get
    End Property 'InvalidRequest

    Public ReadOnly Property LockedOut As Boolean
        Get
            Return (m_NumericValue And 256) <> 0
        End Get
    End Property 'LockedOut

    Public ReadOnly Property ManualControl As Boolean
        Get
            ' Bit 23, the highest bit any flag property decodes.
            Return (m_NumericValue And 8388608) <> 0
        End Get
    End Property 'ManualControl

    Public ReadOnly Property MechanicalFault As Boolean
        Get
            Return (m_NumericValue And 2) <> 0
        End Get
    End Property 'MechanicalFault

    Public ReadOnly Property OpenCircuit As Boolean
        Get
            Return (m_NumericValue And 8) <> 0
        End Get
    End Property 'OpenCircuit

    Public ReadOnly Property OutOfLimits As Boolean
        Get
            Return (m_NumericValue And 16) <> 0
        End Get
    End Property 'OutOfLimits

    Public ReadOnly Property OutOfService As Boolean
        Get
            Return (m_NumericValue And 4) <> 0
        End Get
    End Property 'OutOfService

    Public ReadOnly Property OverRange As Boolean
        Get
            Return (m_NumericValue And 32768) <> 0
        End Get
    End Property 'OverRange

    Public ReadOnly Property ProgrammingFail As Boolean
        Get
            Return (m_NumericValue And 262144) <> 0
        End Get
    End Property 'ProgrammingFail

    Public ReadOnly Property ProgrammingMode As Boolean
        Get
            Return (m_NumericValue And 524288) <> 0
        End Get
    End Property 'ProgrammingMode

    Public ReadOnly Property ResetComplete As Boolean
        Get
            Return (m_NumericValue And 65536) <> 0
        End Get
    End Property 'ResetComplete

    Public ReadOnly Property SelfTestInProgress As Boolean
        Get
            Return (m_NumericValue And 512) <> 0
        End Get
    End Property 'SelfTestInProgress

    ''' <summary>
    ''' Raw value, including bits that no flag property decodes.
    ''' </summary>
    Public ReadOnly Property Summary As Integer
        Get
            Return m_NumericValue
        End Get
    End Property 'Summary

    Public ReadOnly Property UnableToMeasure As Boolean
        Get
            Return (m_NumericValue And 4096) <> 0
        End Get
    End Property 'UnableToMeasure

    Public ReadOnly Property UnderRange As Boolean
        Get
            Return (m_NumericValue And 16384) <> 0
        End Get
    End Property 'UnderRange

#End Region


    ''' <summary>
    ''' Any Integer is accepted. Zero makes every flag False. A negative value only adds bit 31,
    ''' which no flag reads, so the lower bits still decode normally; -1, for instance, makes every
    ''' flag True.
    ''' </summary>
    Sub New(ByVal numericValue As Integer)
        m_NumericValue = numericValue
    End Sub
End Class
End Namespace
