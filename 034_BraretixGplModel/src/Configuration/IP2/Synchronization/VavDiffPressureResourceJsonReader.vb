' Reads IP2VavDiffPressureResource and IP2VavActuatorPositionResource from JSON that comes from
' two request sources, following the same pattern for each type. A gfx reader's ReadConfigration
' processes the "ReadHardwareIO" request and then "ReadBacnet", registering a type-specific
' sub-reader for the resource's runtime type each time. Each Bacnet reader reads what its base
' allows except ObjectName and ObjectUnit, and leaves the description unread. The HardwareIO
' readers skip the base filter and read a fixed set: ObjectName and ObjectUnit for differential
' pressure, only ObjectName for actuator position.
Imports System.Linq
Imports System.Reflection
Imports Braretix.Shared
Imports Braretix.Shared.Json
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
    ''' <summary>
    ''' The "Bacnet" key selects this reader's set of attributes from the differential pressure
    ''' provider.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2VavDiffPressureResourceJsonAttributeProvider), "Bacnet")>
    Public Class IP2VavDiffPressureResourceBacnetJsonReader
        Inherits IP2ObjectResourceBacnetJsonReader

        Public Sub New()
        End Sub

        Public Shadows Property ObjectToRead As IP2VavDiffPressureResource
            Get
                Return CType(MyBase.ObjectToRead, IP2VavDiffPressureResource)
            End Get
            Set(value As IP2VavDiffPressureResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2VavDiffPressureResource).IsAssignableFrom(objectType)
        End Function

#Region "Virtual properties reading"
        Protected Overrides Function ShouldReadProperty(prop As ObjectProperty) As Boolean
            If Not MyBase.ShouldReadProperty(prop) Then
                Return False
            End If

            ' The cases compare by reference identity, so only these exact property objects on the
            ' resource being read are excluded.
            Select Case True
                Case prop Is Me.ObjectToRead.ObjectName : Return False
                Case prop Is Me.ObjectToRead.ObjectUnit : Return False
                Case Else : Return True
            End Select
        End Function

        ''' <summary>
        ''' Left empty, so the description is not taken from the Bacnet data.
        ''' </summary>
        Protected Overrides Sub ReadDescriptionFromJObject(rootNode As JContainer)
        End Sub

#End Region
    End Class

    ''' <summary>
    ''' Uses the actuator position provider, not the differential pressure provider, because this
    ''' reader handles a different resource type.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2VavActuatorPositionResourceJsonAttributeProvider), "Bacnet")>
    Public Class IP2VavActuatorPositionResourceBacnetJsonReader
        Inherits IP2ObjectResourceBacnetJsonReader

        Public Sub New()
        End Sub

        Public Shadows Property ObjectToRead As IP2VavActuatorPositionResource
            Get
                Return CType(MyBase.ObjectToRead, IP2VavActuatorPositionResource)
            End Get
            Set(value As IP2VavActuatorPositionResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2VavActuatorPositionResource).IsAssignableFrom(objectType)
        End Function

#Region "Virtual properties reading"
        Protected Overrides Function ShouldReadProperty(prop As ObjectProperty) As Boolean
            If Not MyBase.ShouldReadProperty(prop) Then
                Return False
            End If

            ' Excludes the same two properties as the differential pressure Bacnet reader.
            Select Case True
                Case prop Is Me.ObjectToRead.ObjectName : Return False
                Case prop Is Me.ObjectToRead.ObjectUnit : Return False
                Case Else : Return True
            End Select
        End Function

        Protected Overrides Sub ReadDescriptionFromJObject(rootNode As JContainer)
        End Sub

#End Region
    End Class

    Public Class IP2VavDiffPressureResourceGfxJsonReader
        Inherits IP2GfxConfigurableResourceJsonReader

        Public Sub New()
        End Sub

        Public Shadows Property ObjectToRead As IP2VavDiffPressureResource
            Get
                Return CType(MyBase.ObjectToRead, IP2VavDiffPressureResource)
            End Get
            Set(value As IP2VavDiffPressureResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2VavDiffPressureResource).IsAssignableFrom(objectType)
        End Function

#Region "Resource configration reading"
        ''' <summary>
        ''' HardwareIO is read before Bacnet, so a value present in both sources is left as the
        ''' Bacnet one.
        ''' </summary>
        Protected Overrides Sub ReadConfigration(node As JToken)
            Me.ReadHardwareIOConfiguration(node)
            Me.ReadBacnetConfiguration(node)
        End Sub

        Private Sub ReadHardwareIOConfiguration(node As JToken)
            ' Registering for the runtime type means derived resource types are read with the same
            ' sub-reader for this request.
            Me.ReadRequestConfiguration(node, "ReadHardwareIO", Sub(readerResolver) readerResolver.RegisterObjectReader(Me.ObjectToRead.GetType(), GetType(IP2VavDiffPressureResourceHardwareIOJsonReader)), True, New JsonAttributeResolver())
        End Sub

        Private Sub ReadBacnetConfiguration(node As JToken)
            Me.ReadRequestConfiguration(node, "ReadBacnet", Sub(readerResolver) readerResolver.RegisterObjectReader(Me.ObjectToRead.GetType(), GetType(IP2VavDiffPressureResourceBacnetJsonReader)), True, New JsonAttributeResolver())
        End Sub
#End Region
    End Class

    Public Class IP2VavActuatorPositionResourceGfxJsonReader
        Inherits IP2GfxConfigurableResourceJsonReader

        Public Sub New()
        End Sub

        Public Shadows Property ObjectToRead As IP2VavActuatorPositionResource
            Get
                Return CType(MyBase.ObjectToRead, IP2VavActuatorPositionResource)
            End Get
            Set(value As IP2VavActuatorPositionResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2VavActuatorPositionResource).IsAssignableFrom(objectType)
        End Function

#Region "Resource configration reading"
        Protected Overrides Sub ReadConfigration(node As JToken)
            Me.ReadHardwareIOConfiguration(node)
            ' Same order as the other gfx readers: HardwareIO first, Bacnet second.
            Me.ReadBacnetConfiguration(node)
        End Sub

        Private Sub ReadHardwareIOConfiguration(node As JToken)
            Me.ReadRequestConfiguration(node, "ReadHardwareIO", Sub(readerResolver) readerResolver.RegisterObjectReader(Me.ObjectToRead.GetType(), GetType(IP2VavActuatorPositionResourceHardwareIOJsonReader)), True, New JsonAttributeResolver())
        End Sub

        Private Sub ReadBacnetConfiguration(node As JToken)
            ' Swaps in the Bacnet sub-reader for the "ReadBacnet" request in the same way that
            ' HardwareIO is handled above.
            Me.ReadRequestConfiguration(node, "ReadBacnet", Sub(readerResolver) readerResolver.RegisterObjectReader(Me.ObjectToRead.GetType(), GetType(IP2VavActuatorPositionResourceBacnetJsonReader)), True, New JsonAttributeResolver())
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' The "HardwareIO" key selects the differential pressure provider's second attribute set.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2VavDiffPressureResourceJsonAttributeProvider), "HardwareIO")>
    Public Class IP2VavDiffPressureResourceHardwareIOJsonReader
        Inherits IP2ObjectResourceBacnetJsonReader

        Public Sub New()
        End Sub

        Public Shadows Property ObjectToRead As IP2VavDiffPressureResource
            Get
                Return CType(MyBase.ObjectToRead, IP2VavDiffPressureResource)
            End Get
            Set(value As IP2VavDiffPressureResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2VavDiffPressureResource).IsAssignableFrom(objectType)
        End Function

#Region "Virtual properties reading"
        Protected Overrides Function ShouldReadProperty(prop As ObjectProperty) As Boolean
            ' The base ShouldReadProperty is skipped; only ObjectName and ObjectUnit are read, and
            ' those are exactly what the Bacnet reader excludes.
            Return {Me.ObjectToRead.ObjectName, Me.ObjectToRead.ObjectUnit}.Contains(prop)
        End Function
#End Region
    End Class

    ''' <summary>
    ''' The "HardwareIO" key selects the actuator position provider's second attribute set.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2VavActuatorPositionResourceJsonAttributeProvider), "HardwareIO")>
    Public Class IP2VavActuatorPositionResourceHardwareIOJsonReader
        Inherits IP2ObjectResourceBacnetJsonReader

        Public Sub New()
        End Sub

        Public Shadows Property ObjectToRead As IP2VavActuatorPositionResource
            Get
                Return CType(MyBase.ObjectToRead, IP2VavActuatorPositionResource)
            End Get
            Set(value As IP2VavActuatorPositionResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2VavActuatorPositionResource).IsAssignableFrom(objectType)
        End Function

#Region "Virtual properties reading"
        Protected Overrides Function ShouldReadProperty(prop As ObjectProperty) As Boolean
            ' Only ObjectName is read from this source; ObjectUnit is excluded by the actuator
            ' position Bacnet reader as well.
            Return Me.ObjectToRead.ObjectName Is prop
        End Function
#End Region
    End Class
End Namespace
