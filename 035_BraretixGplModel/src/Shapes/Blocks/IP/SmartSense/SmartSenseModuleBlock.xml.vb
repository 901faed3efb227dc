' Holds the data used to create dynamic ports for a module block. A container keeps one list of
' creation entries for input ports and another for output ports. Each entry pairs a Port with
' optional binding info. Both lists are created with the container and exposed read-only, so
' callers add entries to them but cannot replace them.
Option Strict On
Imports System.Collections.Generic

Namespace Shapes.Blocks.IP.SmartSense

#Region "SmartSenseModuleDymanicPortsCreationInfo class "
    Public Class SmartSenseModuleDymanicPortsCreationInfo
#Region "Constructors"
        Public Sub New()
        End Sub

#End Region

#Region "Methods"
#End Region

#Region "Properties"


        ''' <summary>
        ''' The list instance is fixed when the object is built and is never Nothing, so callers can
        ''' add to it without checking.
        ''' </summary>
        Public ReadOnly Property InputPorts() As SmartSenseModuleDymanicPortCreationInfoCollection
            Get
                Return m_InputPorts
            End Get
        End Property
        Private m_InputPorts As New SmartSenseModuleDymanicPortCreationInfoCollection()


        Public ReadOnly Property OutputPorts() As SmartSenseModuleDymanicPortCreationInfoCollection
            Get
                Return m_OutputPorts
            End Get
        End Property
        Private m_OutputPorts As New SmartSenseModuleDymanicPortCreationInfoCollection()

#End Region
    End Class
#End Region

#Region "DymanicPortCreationInfo class "
    Public Class SmartSenseModuleDymanicPortCreationInfo
#Region "Constructors"
        Public Sub New()
            ' Chains to the two-argument constructor, so Port and BindingInfo both start as
            ' Nothing until they are set through the properties.
            Me.New(Nothing, Nothing)
        End Sub

        Public Sub New(ByVal port As Port)
            Me.New(port, Nothing)
        End Sub

        ''' <summary>
        ''' Neither argument is checked, so Nothing is accepted for either one.
        ''' </summary>
        Public Sub New(ByVal port As Port, ByVal bindingInfo As SmartSenseModuleDynamicPortBindingInfo)
            Me.m_Port = port
            Me.m_BindingInfo = bindingInfo
        End Sub
#End Region

#Region "Methods"
#End Region

#Region "Properties"
        Public Property Port() As Port
            Get
                Return Me.m_Port
            End Get
            Set
                Me.m_Port = Value
            End Set
        End Property
        Private m_Port As Port

        Public Property BindingInfo() As SmartSenseModuleDynamicPortBindingInfo
            Get
                Return Me.m_BindingInfo
            End Get
            Set
                Me.m_BindingInfo = Value
            End Set
        End Property
        Private m_BindingInfo As SmartSenseModuleDynamicPortBindingInfo
#End Region
    End Class
#End Region

#Region "DymanicPortCreationInfoCollection class "
    ''' <summary>
    ''' A plain List subclass that adds no members, so order, duplicates and Nothing entries follow
    ''' the usual List rules.
    ''' </summary>
    Public Class SmartSenseModuleDymanicPortCreationInfoCollection
        Inherits List(Of SmartSenseModuleDymanicPortCreationInfo)

#Region "Constructors"
        Public Sub New()
        End Sub
#End Region

#Region "Methods"
#End Region

#Region "Properties"
#End Region
    End Class
#End Region

End Namespace
