Namespace Configuration

''' <summary>
''' The configuration's view of the general settings: every setting of the application's
''' <see cref="Global.Braretix.Gpl.Model.GeneralSettings"/>, which the configuration classes read
''' under this name.
''' </summary>
Partial Public Class GeneralSettings
    Inherits Global.Braretix.Gpl.Model.GeneralSettings

End Class
End Namespace
