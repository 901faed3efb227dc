Imports System


Namespace Model.Configuration.IP.NLight
   ''' <summary>
   ''' This exception is raised when a template contains a feature that is not recognized by the model
   ''' </summary>
   Public Class NLightTemplateInvalidFeatureException
      Inherits NLightTemplateException

      ''' <summary>
      ''' Default constructor; NLightFeatureInfo.ReadFromXmlNode uses the message overload instead.
      ''' </summary>
      Public Sub New()
         MyBase.New("A nLight device must has at least 1 feature.")
      End Sub

      ''' <summary>
      ''' NLightFeatureInfo.ReadFromXmlNode passes a message that includes the id text it could not
      ''' parse.
      ''' </summary>
      Public Sub New(message As String)
         MyBase.New(message)
      End Sub

   End Class

   ''' <summary>
   ''' This exception is raised when a template has not been assigned a name or an empty name
   ''' </summary>
   Public Class NLightTemplateNoModelNameException
      Inherits NLightTemplateException

      ''' <summary>
      ''' Thrown on read when the name attribute is missing or empty, and again by Validate.
      ''' </summary>
      Public Sub New()
         MyBase.New("A nLight device template model name must not be empty.")
      End Sub

      Public Sub New(message As String)
         MyBase.New(message)
      End Sub

   End Class

   ''' <summary>
   ''' This exception is raised when a template does not define any feature
   ''' </summary>
   Public Class NLightTemplateNoFeatureException
      Inherits NLightTemplateException

      ''' <summary>
      ''' Validate raises this only when the template has neither features nor poles. A template
      ''' with poles alone passes.
      ''' </summary>
      Public Sub New()
         MyBase.New("A nLight device must has at least 1 feature.")
      End Sub

      Public Sub New(message As String)
         MyBase.New(message)
      End Sub

   End Class

   ''' <summary>
   ''' This exception is raised when a template defines a pole with no feature
   ''' </summary>
   Public Class NLightTemplatePoleNoFeatureException
      Inherits NLightTemplateException

      ''' <summary>
      ''' A Pole element without a Features child reads as an empty list, so it fails here.
      ''' </summary>
      Public Sub New()
         MyBase.New("A nLight device pole must have at least 1 feature.")
      End Sub

      Public Sub New(message As String)
         MyBase.New(message)
      End Sub

   End Class

End Namespace
