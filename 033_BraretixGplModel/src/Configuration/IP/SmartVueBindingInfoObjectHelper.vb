' Static helpers that maintain a module's list of register bindings: find or create the binding
' for a register, drop unbound entries, and convert the list to and from a Root/Bindings/Binding
' XML string. CleanAllModuleRegisterBindingsInfo chains these steps for each module that targets a
' scene configuration resource: it cleans the list, serializes it, then saves the result into the
' module's BindingsXml property.
Imports System.Xml
Imports System.IO
Imports Braretix.Gpl.Model.Configuration.Common

Namespace Configuration.IP
  Public Class SmartVueBindingInfoObjectHelper


    ''' <summary>
    ''' The private constructor keeps the class from being instantiated; only its shared members are
    ''' used.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function GetRegisterBindingInfo(ByVal bindingList As List(Of SmartVueBindingInfo), ByVal register As SmartVueRegister) As SmartVueBindingInfo
      For Each bindingInfo In bindingList
        If bindingInfo.Register.Value Is Nothing Then Continue For
        ' Registers match by section plus GetIndex(False), not by reference, so a different
        ' instance at the same place finds the existing binding; entries with no register are
        ' skipped.
        If bindingInfo.Register.Value.Section = register.Section AndAlso bindingInfo.Register.Value.GetIndex(False) = register.GetIndex(False) Then
          Return bindingInfo
        End If
      Next

      ' When no match is found a new binding is appended to the caller's list, so this lookup
      ' changes the list; the new binding's object identifier starts as NotLinked.
      Dim newRegBinding As New SmartVueBindingInfo
      newRegBinding.Register.Value = register
      bindingList.Add(newRegBinding)

      Return newRegBinding
    End Function


    Friend Shared Sub CleanRegisterBindingsInfo(ByVal bindingList As List(Of SmartVueBindingInfo), ByVal resourceManager As ResourceManager)
      Dim nonBoundRegisters As New List(Of SmartVueBindingInfo)
      ' A snapshot is iterated because removing from a List while a For Each runs over that same
      ' List throws InvalidOperationException.
      For Each bindingInfo In bindingList
        nonBoundRegisters.Add(bindingInfo)
      Next
      For Each bindingInfo In nonBoundRegisters
        If Not bindingInfo.IsBoundToBacnetObject Then
          bindingList.Remove(bindingInfo)
        End If
      Next
    End Sub

    Friend Shared Sub CleanAllModuleRegisterBindingsInfo(ByVal resource As IPSmartVueSceneConfigurationResource)
      For Each relation In resource.GetRelationsAsTarget
        ' Each relation's source must be an IPSmartVueModuleResource, or DirectCast throws.
        Dim [module] = DirectCast(relation.FromResource, IPSmartVueModuleResource)
        If [module].RegisterBindings IsNot Nothing Then
          CleanRegisterBindingsInfo([module].RegisterBindings, [module].ResourceManager)
          [module].BindingsXml.Value = SaveRegisterBindingsToXml([module].RegisterBindings)
          [module].BindingsXml.Save()
        End If
      Next

    End Sub

    Friend Shared Function SaveRegisterBindingsToXml(ByVal bindingList As List(Of SmartVueBindingInfo)) As String
      Using sw As New StringWriter()
        Using xw As New XmlTextWriter(sw)
          xw.Formatting = Formatting.Indented
          xw.WriteStartElement("Root")
          xw.WriteStartElement("Bindings")
          For Each bindingInfo In bindingList

            ' Only bound entries are written, so saving also drops unbound bindings from the
            ' stored XML.
            If bindingInfo.IsBoundToBacnetObject Then
              xw.WriteStartElement("Binding")

              xw.WriteAttributeString("registerSection", bindingInfo.Register.Value.Section)
              xw.WriteAttributeString("registerIndex", bindingInfo.Register.Value.GetIndex(False))
              xw.WriteAttributeString("numericObjectId", bindingInfo.NumericObjectIdentifier.Value)
              xw.WriteAttributeString("writePriority", bindingInfo.WritePriority.Value)

              xw.WriteEndElement()
            End If
          Next
          xw.WriteEndElement()
          xw.WriteEndElement()
        End Using
        ' The string is read after the inner Using has ended, so the XML writer has been closed
        ' and its output flushed into the StringWriter.
        Return sw.ToString()
      End Using
    End Function

    Friend Shared Function LoadRegisterBindingsFromXml(ByVal xml As String, ByVal manager As SmartVueSceneManager) As List(Of SmartVueBindingInfo)
      If String.IsNullOrEmpty(xml) Then
        Return New List(Of SmartVueBindingInfo)
      End If

      Dim node As New XmlDocument
      node.LoadXml(xml)

      Dim bindingList As New List(Of SmartVueBindingInfo)
      ' This path matches the element layout written by SaveRegisterBindingsToXml; each Binding
      ' element resolves its register through the given manager.
      Dim bindingsNode = node.SelectNodes("/Root/Bindings/Binding")

      For Each bindingNode As XmlNode In bindingsNode

        bindingList.Add(New SmartVueBindingInfo(bindingNode, manager))
      Next
      Return bindingList
    End Function

  End Class
End Namespace
