Imports System.ComponentModel

Namespace Shapes

  ''' <summary>
  ''' The platforms on which a shape property is shown in the property grid.
  ''' </summary>
  Public Enum PlatformVisibility
    ShortStack
  End Enum

  ''' <summary>
  ''' Property grid categories shared by the shapes.
  ''' </summary>
  Public NotInheritable Class PropertiesCategories
    Public Const Platform As String = "Platform"
  End Class

  ''' <summary>
  ''' Shows a shape property only on the given platforms.
  ''' </summary>
  <AttributeUsage(AttributeTargets.Property)>
  Public Class BrowseAttribute
    Inherits Attribute
    Public Sub New(ByVal visibility As PlatformVisibility)
    End Sub
  End Class

  ''' <summary>
  ''' Marks a shape property whose value belongs to the device it is sent to.
  ''' </summary>
  <AttributeUsage(AttributeTargets.Property)>
  Public Class DeviceSpecificAttribute
    Inherits Attribute
    Public Sub New(ByVal deviceSpecific As Boolean)
    End Sub
  End Class

  ''' <summary>
  ''' Names the node of the document whose limited resources a property refers to.
  ''' </summary>
  <AttributeUsage(AttributeTargets.Property)>
  Public Class DocumentLimitedResourceReferenceAttribute
    Inherits Attribute
    Public Sub New(ByVal nodePath As String)
    End Sub
  End Class

  ''' <summary>
  ''' Converts a limited resource index to and from its text in the property grid.
  ''' </summary>
  Public Class ConverterEnumerationStringListConverter
    Inherits Int32Converter
  End Class

End Namespace
