' Reads IP2VavActuatorCommandResource from JSON that comes from two request sources.
' ReadConfigration in the gfx reader handles the "ReadHardwareIO" request first and "ReadBacnet"
' second, each time registering the matching sub-reader for the resource's runtime type. The
' sub-readers divide the properties between them: the HardwareIO reader takes only ObjectName and
' DefaultValue, and the Bacnet reader takes whatever its base allows except ObjectName, ObjectUnit
' and DefaultValue.
Imports System.ComponentModel
Imports System.Reflection
Imports Braretix.Shared
Imports Braretix.Shared.Json
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
    ''' <summary>
    ''' The "Bacnet" argument selects which of the provider's attribute sets this reader receives;
    ''' the HardwareIO reader below names "HardwareIO".
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2VavActuatorCommandResourceJsonAttributeProvider), "Bacnet")>
    Public Class IP2VavActuatorCommandResourceBacnetJsonReader
        Inherits IP2ObjectResourceBacnetJsonReader

        Public Sub New()
        End Sub

        Public Shadows Property ObjectToRead As IP2VavActuatorCommandResource
            Get
                Return CType(MyBase.ObjectToRead, IP2VavActuatorCommandResource)
            End Get
            Set(value As IP2VavActuatorCommandResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2VavActuatorCommandResource).IsAssignableFrom(objectType)
        End Function

#Region "Virtual properties reading"
        Protected Overrides Function ShouldReadProperty(prop As ObjectProperty) As Boolean
            If Not MyBase.ShouldReadProperty(prop) Then
                Return False
            End If

            ' Select Case True picks the first case that evaluates to True, and each case compares
            ' by reference identity with one of the resource's property objects.
            Select Case True
                Case prop Is Me.ObjectToRead.ObjectName : Return False
                Case prop Is Me.ObjectToRead.ObjectUnit : Return False
                Case prop Is Me.ObjectToRead.DefaultValue : Return False
                Case Else : Return True
            End Select
        End Function

        ''' <summary>
        ''' Left empty, so the description is not read from this source.
        ''' </summary>
        Protected Overrides Sub ReadDescriptionFromJObject(rootNode As JContainer)
        End Sub

#End Region
    End Class

    Public Class IP2VavActuatorCommandResourceGfxJsonReader
        Inherits IP2GfxConfigurableResourceJsonReader

        Public Sub New()
        End Sub

        Public Shadows Property ObjectToRead As IP2VavActuatorCommandResource
            Get
                Return CType(MyBase.ObjectToRead, IP2VavActuatorCommandResource)
            End Get
            Set(value As IP2VavActuatorCommandResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2VavActuatorCommandResource).IsAssignableFrom(objectType)
        End Function

#Region "Resource configration reading"
        Protected Overrides Sub ReadConfigration(node As JToken)
            ' HardwareIO comes before Bacnet, so anything both requests set ends up with the
            ' Bacnet value.
            Me.ReadHardwareIOConfiguration(node)
            Me.ReadBacnetConfiguration(node)
        End Sub

        Private Sub ReadHardwareIOConfiguration(node As JToken)
            ' The reader is registered for the runtime type of the resource, so a derived resource
            ' type is also read with the HardwareIO reader for this request.
            Me.ReadRequestConfiguration(node, "ReadHardwareIO", Sub(readerResolver) readerResolver.RegisterObjectReader(Me.ObjectToRead.GetType(), GetType(IP2VavActuatorCommandResourceHardwareIOJsonReader)), True, New JsonAttributeResolver())
        End Sub

        Private Sub ReadBacnetConfiguration(node As JToken)
            Me.ReadRequestConfiguration(node, "ReadBacnet", Sub(readerResolver) readerResolver.RegisterObjectReader(Me.ObjectToRead.GetType(), GetType(IP2VavActuatorCommandResourceBacnetJsonReader)), True, New JsonAttributeResolver())
        End Sub
#End Region
    End Class

    <ObjectAttributeProvider(GetType(IP2VavActuatorCommandResourceJsonAttributeProvider), "HardwareIO")>
    Public Class IP2VavActuatorCommandResourceHardwareIOJsonReader
        Inherits IP2ObjectResourceBacnetJsonReader

        Public Sub New()
        End Sub

        Public Shadows Property ObjectToRead As IP2VavActuatorCommandResource
            Get
                Return CType(MyBase.ObjectToRead, IP2VavActuatorCommandResource)
            End Get
            Set(value As IP2VavActuatorCommandResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2VavActuatorCommandResource).IsAssignableFrom(objectType)
        End Function

#Region "Virtual properties reading"
        Protected Overrides Function ShouldReadProperty(prop As ObjectProperty) As Boolean
            ' The base filter is not consulted here; a property is read only if it is one of these
            ' two objects.
            Return {Me.ObjectToRead.ObjectName, Me.ObjectToRead.DefaultValue}.Contains(prop)
        End Function
#End Region
    End Class
End Namespace
