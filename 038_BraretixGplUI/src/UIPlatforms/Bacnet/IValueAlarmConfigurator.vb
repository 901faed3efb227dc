' An alarm configurator bound to a BACnet object resource and the application.
Imports Braretix.Gpl.Model.Configuration.Bacnet

Namespace UIPlatforms.Bacnet
Public Interface IValueAlarmConfigurator
    Property Resource As BacnetObjectResource
    Property Application As GplApplication
End Interface
End Namespace
