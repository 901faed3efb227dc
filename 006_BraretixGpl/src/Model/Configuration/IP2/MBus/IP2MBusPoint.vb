Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Configuration.IP.MBus
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Network.Data.Units
Namespace Model.Configuration.IP2.MBus
''' <summary>
''' M-Bus point (IP2).
''' </summary>
<Serializable>
<PlatformInheritedSurrogate()>
<DefaultName("M-Bus Point")>
<ObjectJsonWriter(GetType(Synchronization.MBus.IP2MBusPointJsonWriter))>
<ObjectJsonReader(GetType(Synchronization.MBus.IP2MBusPointJsonReader))>
Public Class IP2MBusPoint
    Inherits MBusPoint

    ''' <summary>
    ''' Gets or sets the index of the point.
    ''' </summary>
    <Operational(True)>
    Public Overrides ReadOnly Property Index As GenericProperty(Of Integer)
        Get
            Return MyBase.Index
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets an unit that is consistent with the eventual vife of the point.
    ''' </summary>
    <Operational(False)>
    Public Overrides ReadOnly Property Unit As GenericProperty(Of Integer)
        Get
            Return MyBase.Unit
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the additional VIFE code.
    ''' </summary>
    <Operational(True)>
    Public Overrides ReadOnly Property Vife As GenericProperty(Of String)
        Get
            Return MyBase.Vife
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the unit of the point.
    ''' </summary>
    <Operational(True)>
    Public Overrides ReadOnly Property VifeUnit As GenericProperty(Of EngineeringUnits)
        Get
            Return MyBase.VifeUnit
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the multiplier of the point.
    ''' </summary>
    <Operational(True)>
    Public Overrides ReadOnly Property Multiplier As GenericProperty(Of Single)
        Get
            Return MyBase.Multiplier
        End Get
    End Property

    ''' <summary>
    ''' Gets whether the VIF is supported by the point type.
    ''' </summary>
    ''' <returns>true if the VIF is supported; false otherwise</returns>
    Public Overrides ReadOnly Property IsStandardVifSupported As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Gets whether the VIFE is available.
    ''' </summary>
    Public Overrides ReadOnly Property IsVifeAvailable As Boolean
        Get
            ' Bit 7 (0x80) of the VIF is the M-Bus extension bit, which means a VIFE follows. For
            ' example, VIF 0x93 has it set and 0x13 does not.
            Return ((Me.Vif.Value() And &H80) <> 0)
        End Get
    End Property

    ''' <summary>
    ''' Instantiates a new <see cref="IP2MBusPoint"/>.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Instantiates a new <see cref="IP2MBusPoint"/> based on an existing M-Bus point.
    ''' </summary>
    ''' <param name="point">An <see cref="MBusPoint"/>.</param>
    Public Sub New(point As MBusPoint)
        MyBase.New(point)
    End Sub

#Region "Serialization"
    ''' <summary>
    ''' Support of serialization.
    ''' </summary>
    ''' <param name="info">The <see cref="System.Runtime.Serialization.SerializationInfo"/>.</param>
    ''' <param name="context">The <see cref="System.Runtime.Serialization.StreamingContext"/>.</param>
    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
#End Region

    ''' <summary>
    ''' Updates the attributes of the VIF.
    ''' </summary>
    Protected Overrides Sub UpdateVifAttributes()
        ' The VIF is held to one byte (0 to 255), so the 0x80 test in IsVifeAvailable covers its
        ' whole extension flag.
        Me.Vif.AddAttribute(New RangeAttribute(0, 255))
    End Sub

    ''' <summary>
    ''' Gets whether the <see cref="Index"/> is already in use.
    ''' </summary>
    ''' <returns>True if already in use; false otherwise.</returns>
    Public Function IsIndexAlreadyInUse() As Boolean
        Dim poitIndex = Me.Index.Value

        Return (Me.IsIndexAlreadyInUse(poitIndex))
    End Function

    Private Function IsIndexAlreadyInUse(index As Integer) As Boolean
        ' Index 0 is never reported as a clash, so any number of points may share it.
        If (index = 0) Then
            Return False
        End If

        ' A point without an owning device has no siblings to compare against, so its index counts
        ' as free.
        Dim parentResource = Me.NearestOwner(Of IP2MBusDeviceResource)()
        If (parentResource Is Nothing) Then
            Return False
        End If

        ' The point itself is excluded so that it does not clash with its own index. The CType
        ' throws if the matching sibling is an MBusPoint but not an IP2MBusPoint.
        Dim previousPoint = CType(parentResource.Points.Value.FirstOrDefault(Function(point) point IsNot Me AndAlso point.Index.Value = index), IP2MBusPoint)

        Return (previousPoint IsNot Nothing)
    End Function

    ''' <summary>
    ''' Validates the given VIFE value.
    ''' </summary>
    ''' <param name="value">The VIFE value to validate.</param>
    ''' <returns>The validated VIFE value.</returns>
    Protected Overrides Function OnValidateVife(prop As ObjectProperty, value As Object) As Object
        value = MyBase.OnValidateVife(prop, value)

        If (value IsNot Nothing) Then
            ' Each byte of the VIFE string is checked against the extension-bit rule.
            Dim vifeBytes = ArrayTools.ConvertStringToByteArray(value.ToString())

            ' Every byte but the last must have bit 7 set, and the last must have it clear. For
            ' example, 0x8A 0x10 passes, while 0x10 0x8A fails on its first byte. An empty byte
            ' array passes unchecked.
            For byteIndex = 0 To vifeBytes.Length - 1
                Dim vifeByte = vifeBytes(byteIndex)

                If (vifeByte < &H80) Then
                    If (byteIndex <> vifeBytes.Length - 1) Then
                        Throw New ArgumentException(String.Format("Invalid VIFE byte '{0:X2}' (a byte less than 80 must be the last byte of the VIFE)", vifeByte))
                    End If
                Else
                    If (byteIndex = vifeBytes.Length - 1) Then
                        Throw New ArgumentException(String.Format("Invalid VIFE byte '{0:X2}' (a byte greater or equal than 80 must not be the last byte of the VIFE)", vifeByte))
                    End If
                End If
            Next
        End If

        Return value
    End Function

    ''' <inheritdoc/>
    Public Overrides Sub ValidateProperty(prop As ObjectProperty)
        ' The duplicate check runs only while Index is operational. A missing attribute counts as
        ' operational.
        If (prop Is Me.Index) Then
            Dim operationalAttribute = prop.GetAttribute(Of OperationalAttribute)()
            If (operationalAttribute Is Nothing OrElse operationalAttribute.Operational) Then
                If (IsIndexAlreadyInUse()) Then
                    Throw New Configuration.InvalidConfigurationException("More than one M-Bus point share the same Index.")
                End If
            Else
                ' A non-operational Index returns here, which also skips the base validation.
                Return
            End If
        End If

        MyBase.ValidateProperty(prop)
    End Sub

    ''' <summary>
    ''' Gets whether the property of the given name is supported by this class.
    ''' </summary>
    ''' <param name="propertyName">The name of the property to test.</param>
    ''' <returns>true if the property is supported; false otherwise.</returns>
    Public Shared Function IsPropertySupported(propertyName As String) As Boolean
        ' Errors from reflection, such as an ambiguous or null name, are swallowed and reported as
        ' "not supported".
        Try
            Dim propertyInfo = GetType(IP2MBusPoint).GetProperty(propertyName)
            If (propertyInfo IsNot Nothing) Then
                Return True
            End If
        Catch ex As Exception
        End Try

        Return False
    End Function
End Class
End Namespace
