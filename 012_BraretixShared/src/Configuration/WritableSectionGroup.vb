Namespace Configuration

  ''' <summary>
  ''' Defines Objects that can store configuration settings  in a number of sections that are related by feature area or application task.
  ''' </summary>
  ''' <remarks>Objects in this class can be divided into a <seealso cref="ConfigurationSection Class"/> provides properties that allow you to
  ''' access configuration information in the configuration file. An object of this class stores configuration settings formatted in Extensible Markup Language (XML)..
  ''' </remarks>
  Public Class WritableSectionGroup
    Inherits System.Configuration.ConfigurationSectionGroup

#Region "Public Methods"

    ''' <summary>
    '''Defines values intended to be defaults in a <see cref="WritableSectionGroup"/> 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
      ' The Type is set as "FullName, AssemblyName" so that a group added at runtime is declared
      ' with a resolvable type when the configuration is saved.
      Me.Type = String.Format("{0}, {1}", Me.GetType().FullName, Me.GetType().Assembly.GetName().Name)
    End Sub

#End Region

  End Class


End Namespace
