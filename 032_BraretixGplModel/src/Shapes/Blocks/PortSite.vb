' Gives a port an ISite so component-model code can query it. The port is the site's component and
' supplies its name. The only service it offers is the owning project's component change service.
Imports System.ComponentModel
Imports System.ComponentModel.Design

Namespace Shapes.Blocks

    ''' <summary>
    ''' Provides a simple <code>ISite</code> implementation
    ''' for the purpose of port filtering.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class PortSite
        Implements ISite

#Region "Private Fields"

        Private m_Port As IPort

#End Region

#Region "Public Properties"

        Public ReadOnly Property Component() As System.ComponentModel.IComponent Implements System.ComponentModel.ISite.Component
            Get
                ' The port is returned as the component. This assumes the IPort instance also
                ' implements IComponent, or the cast fails.
                Return CType(m_Port, System.ComponentModel.IComponent)
            End Get
        End Property

        Public ReadOnly Property Container() As System.ComponentModel.IContainer Implements System.ComponentModel.ISite.Container
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property DesignMode() As Boolean Implements System.ComponentModel.ISite.DesignMode
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' The name always comes from the port. Assignments are ignored.
        ''' </summary>
        Public Property Name() As String Implements System.ComponentModel.ISite.Name
            Get
                Return Me.m_Port.Name
            End Get
            Set(ByVal value As String)
            End Set
        End Property

#End Region

#Region "Public Methods"

        Public Sub New(ByVal port As IPort)
            Me.m_Port = port
        End Sub

        Public Function GetService(ByVal serviceType As Type) As Object Implements System.IServiceProvider.GetService
            If serviceType Is GetType(IComponentChangeService) Then
                ' Returns Nothing for any other service type, and also when there is no port or
                ' the port's block has no project.
                If Not Me.m_Port Is Nothing AndAlso Not Me.m_Port.Block.Project Is Nothing Then
                    Return Me.m_Port.Block.Project.ChangeService
                End If
            End If
            Return Nothing
        End Function

#End Region

    End Class

End Namespace
