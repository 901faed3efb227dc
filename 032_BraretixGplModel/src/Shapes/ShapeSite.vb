Imports System.ComponentModel

Namespace Shapes
  ''' <summary>
  ''' The site a shape provides from within itself, since a shape is not added to a container the
  ''' way a control is added to a form. It names the shape and is never in design mode.
  ''' </summary>
  Public Class ShapeSite
    Implements ISite

    Private m_Shape As Shape

    Public Sub New(ByVal shape As Shape)
      m_Shape = shape
    End Sub

    Public ReadOnly Property Component As IComponent Implements ISite.Component
      Get
        Return m_Shape
      End Get
    End Property

    Public ReadOnly Property Container As IContainer Implements ISite.Container
      Get
        Return Nothing
      End Get
    End Property

    Public ReadOnly Property DesignMode As Boolean Implements ISite.DesignMode
      Get
        Return False
      End Get
    End Property

    Public Property Name As String Implements ISite.Name
      Get
        Return m_Shape.Name
      End Get
      Set(ByVal value As String)
        m_Shape.Name = value
      End Set
    End Property

    Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
      Return Nothing
    End Function

  End Class
End Namespace
