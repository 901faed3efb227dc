' Reads the IO module settings of a device template component from its XML node: whether the
' module is internal only, and its internal module id. Both values are parsed once in the
' constructor and can only be reached through the IIOModuleComponent interface, because the
' implementing properties are private.
Namespace Platforms.IP
  Public Class IPIOModuleComponent
    Inherits Platforms.Common.DeviceTemplates.DeviceTemplateComponent
    Implements Platforms.Common.DeviceTemplates.IIOModuleComponent

#Region "Private Members"
    Private _InternalOnly As Boolean
    Private _InternalModuleId As Integer
#End Region 'Private Members

#Region "Public Properties"
    Private ReadOnly Property InternalOnly As Boolean Implements Platforms.Common.DeviceTemplates.IIOModuleComponent.InternalOnly
      Get
        Return _InternalOnly
      End Get
    End Property
    Private ReadOnly Property InternalModuleId As Integer Implements Platforms.Common.DeviceTemplates.IIOModuleComponent.InternalModuleId
      Get
        Return _InternalModuleId
      End Get
    End Property
    Private ReadOnly Property HasInternalModule As Boolean Implements Platforms.Common.DeviceTemplates.IIOModuleComponent.HasInternalModule
      Get
        ' A missing attribute defaults to -1, which counts as having no internal module. An id of
        ' 0 also counts as none.
        Return InternalModuleId > 0
      End Get
    End Property
#End Region 'Public Properties

#Region "Constructor"
    Public Sub New(node As Xml.XmlNode, template As Platforms.Common.DeviceTemplates.DeviceTemplate)
      MyBase.New(node, template)

      ' Only the exact lowercase text "true" sets the flag; values such as "True" or "1" leave it
      ' False.
      _InternalOnly = (template.TemplateManager.GetAttributeValue("internalOnly", node, "false") = "true")
      ' CInt throws if the attribute holds text that is not a number.
      _InternalModuleId = CInt(template.TemplateManager.GetAttributeValue("internalModuleId", node, -1))
    End Sub
#End Region 'Constructor

  End Class
End Namespace
