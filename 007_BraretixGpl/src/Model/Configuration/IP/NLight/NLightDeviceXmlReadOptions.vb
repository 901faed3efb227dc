' Reading options for nLight device XML; AllowModelChanges starts False.
Namespace Model.Configuration.IP.NLight
   Public Class NLightDeviceXmlReadOptions
      Public Property AllowModelChanges As Boolean
      Public Sub New()
         MyBase.New()
         AllowModelChanges = False
      End Sub
   End Class
End Namespace
