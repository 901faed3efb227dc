' Common base exception for nLight template loading and validation errors.
Imports System

Namespace Model.Configuration.IP.NLight
   Public Class NLightTemplateException
      Inherits Exception

      Public Sub New(message As String)
         MyBase.New(message)
      End Sub
   End Class
End Namespace
