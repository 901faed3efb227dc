' Records which configuration value a dynamically created SmartSense port is bound to and in which
' role, and how two such bindings are compared. The abstract base holds the bound object untyped
' and sends comparison to a subclass override. The value subclass narrows it to a SmartSenseValue
' and adds a port role. The creation-info class pairs a value with the priority used to order port
' creation.
Namespace Shapes.Blocks.IP.SmartSense
    Public MustInherit Class SmartSenseModuleDynamicPortBindingInfo
        Private m_BoundObject As Object

        Public ReadOnly Property BoundObject() As Object
            Get
                Return m_BoundObject
            End Get
        End Property

        Public Sub New(boundObject As Object)
            m_BoundObject = boundObject
        End Sub

        ''' <summary>
        ''' Two references to the same instance, including two Nothing, are equal. Exactly one
        ''' Nothing gives False. Otherwise the override of instance1 decides, so the outcome depends
        ''' on the first argument's runtime type.
        ''' </summary>
        Public Shared Function AreBindingInfoEqual(instance1 As SmartSenseModuleDynamicPortBindingInfo, instance2 As SmartSenseModuleDynamicPortBindingInfo) As Boolean
            If instance1 Is instance2 Then Return True
            If instance1 Is Nothing OrElse instance2 Is Nothing Then Return False
            Return instance1.IsBindingInfoEqual(instance2)
        End Function

        Protected MustOverride Function IsBindingInfoEqual(otherInstancce As SmartSenseModuleDynamicPortBindingInfo) As Boolean
    End Class

    Public Class SmartSenseModuleDynamicValuePortBindingInfo
        Inherits SmartSenseModuleDynamicPortBindingInfo

        Private m_PortId As SmartSenseModuleValuePortIdentifier

        ''' <summary>
        ''' Shadows rather than overrides: a caller holding a base-typed reference gets the untyped
        ''' Object. The cast cannot fail here, because the only constructor accepts a
        ''' SmartSenseValue.
        ''' </summary>
        Public Shadows ReadOnly Property BoundObject() As Configuration.IP.SmartSense.SmartSenseValue
            Get
                Return DirectCast(MyBase.BoundObject, Configuration.IP.SmartSense.SmartSenseValue)
            End Get
        End Property

        Public ReadOnly Property PortId() As SmartSenseModuleValuePortIdentifier
            Get
                Return m_PortId
            End Get
        End Property

        Public Sub New(boundValue As Configuration.IP.SmartSense.SmartSenseValue, portId As SmartSenseModuleValuePortIdentifier)
            MyBase.New(boundValue)
            m_PortId = portId
        End Sub

        ''' <summary>
        ''' Bindings match when both are value bindings with the same role and the same value Index,
        ''' even if the value objects differ. For example, two Output bindings for values with Index
        ''' 3 are equal, while an Input and an Output binding for the same value are not.
        ''' </summary>
        Protected Overrides Function IsBindingInfoEqual(otherInstancce As SmartSenseModuleDynamicPortBindingInfo) As Boolean
            Dim other As SmartSenseModuleDynamicValuePortBindingInfo = TryCast(otherInstancce, SmartSenseModuleDynamicValuePortBindingInfo)
            If other Is Nothing Then
                Return False
            ElseIf other Is Me Then
                Return True
            ElseIf other.PortId <> Me.PortId Then
                Return False
            ElseIf other.BoundObject.Index <> Me.BoundObject.Index Then
                Return False
            Else
                Return True
            End If
        End Function
    End Class

    Public Class SmartSenseValuePortCreationInfo
        Private m_Value As Configuration.IP.SmartSense.SmartSenseValue
        Private m_CategoryPriority As Integer

        Public ReadOnly Property Value As Configuration.IP.SmartSense.SmartSenseValue
            Get
                Return m_Value
            End Get
        End Property

        ''' <summary>
        ''' Integer starts at 0; the port creator assigns the real priority right after
        ''' construction.
        ''' </summary>
        Public Property CategoryPriority As Integer
            Get
                Return m_CategoryPriority
            End Get
            Set(value As Integer)
                m_CategoryPriority = value
            End Set
        End Property

        Public Sub New(value As Configuration.IP.SmartSense.SmartSenseValue)
            m_Value = value
        End Sub
    End Class
End Namespace
