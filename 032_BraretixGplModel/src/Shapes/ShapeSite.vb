Imports System.ComponentModel

Namespace Shapes
  ''' <summary>
  ''' The site a shape provides from within itself, since a shape is not added to a container the
  ''' way a control is added to a form. It names the shape, is never in design mode and gives the
  ''' project's change service.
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

    ''' <summary>
    ''' Supplies the shape's project change service (as a port's site does), so a property set
    ''' through its descriptor reaches the project's ComponentChanging/ComponentChanged listeners.
    ''' </summary>
    Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
      If serviceType Is GetType(System.ComponentModel.Design.IComponentChangeService) AndAlso m_Shape.Project IsNot Nothing Then
        Return m_Shape.Project.ChangeService
      End If
      Return Nothing
    End Function

  End Class
End Namespace
