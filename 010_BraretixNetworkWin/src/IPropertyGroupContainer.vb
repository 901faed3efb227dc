Option Explicit On
Option Strict Off

Imports System.Collections.Generic
Imports System.Windows.Forms
Imports Braretix.Shared.Properties


''' <summary>
''' Interface which defines a collection of properties
''' grouped under a specific <see cref="PropertyGroup"/>.
''' </summary>
''' <remarks></remarks>
Public Interface IPropertyGroupContainer

  ''' <summary>
  ''' Gets the <see cref="PropertyGroup"/> that defines the grouping all <see cref="ObjectProperty"/> below this collection.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  ReadOnly Property PropertyGroup As PropertyGroup

  ''' <summary>
  ''' Exposes the underlying <see cref="ObjectProperty"/> collection.
  ''' </summary>
  ReadOnly Property Properties As IEnumerable(Of ObjectProperty)

  ''' <summary>
  ''' Collection of tool <see cref="Control"/> items.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  ReadOnly Property Tools As Control.ControlCollection

  ''' <summary>
  ''' Gets or sets a <see cref="IServiceProvider"/> that is supplied by the container to this instance.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Property ServiceProvider As IServiceProvider

End Interface
