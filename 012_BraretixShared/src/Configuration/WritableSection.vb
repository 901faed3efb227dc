Namespace Configuration

  ''' <summary>
  ''' Allows to define a writable section. Means that this application can store settings.
  ''' </summary>
  ''' <remarks></remarks>
  Public MustInherit Class WritableSection
    Inherits System.Configuration.ConfigurationSection

    ''' <summary>
    ''' Default constuctor.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
      ' Set the section allowed in the local user configuration.
      Me.SectionInformation.AllowExeDefinition = System.Configuration.ConfigurationAllowExeDefinition.MachineToLocalUser
      ' The Type is written as "FullName, AssemblyName", for example "Ns.MySection, MyAssembly".
      ' This lets the section declaration saved in the file be resolved on the next load. The
      ' constructor also allows the section to be defined down to the user file opened with
      ' PerUserRoaming.
      Me.SectionInformation.Type = String.Format("{0}, {1}", Me.GetType().FullName, Me.GetType().Assembly.GetName().Name)
    End Sub

#Region "ConfigurationSection Class Function Overrides"

    ''' <summary>
    ''' Allow to deserialize an unknown attribute.
    ''' </summary>
    ''' <param name="name"></param>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function OnDeserializeUnrecognizedAttribute(ByVal name As String, ByVal value As String) As Boolean
      ' Avoid a ConfigurationException ("Unrecognized attribute") when this section contains
      ' attributes not contained in the serialized model because it was modified in a newer version.
      Return True
    End Function

    ''' <summary>
    ''' Allow to deserialize an unknown element.
    ''' </summary>
    ''' <param name="elementName"></param>
    ''' <param name="reader"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function OnDeserializeUnrecognizedElement(ByVal elementName As String, ByVal reader As System.Xml.XmlReader) As Boolean
      ' Avoid a ConfigurationException ("Unrecognized element") when this section contains
      ' elements not contained in the serialized model because it was modified in a newer version.
      Return True
    End Function

#End Region
  End Class


End Namespace
