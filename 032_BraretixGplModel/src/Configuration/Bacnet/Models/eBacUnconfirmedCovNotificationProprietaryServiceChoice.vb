Namespace Configuration.Bacnet.Models
''' <summary>
''' Service numbers of the unconfirmed private transfers a BACnet device sends; service 3 carries
''' the EnOcean learn telegrams.
''' </summary>
Public Enum eBacUnconfirmedCovNotificationProprietaryServiceChoice
    cov_proprietary_service_choice_3 = 3
End Enum
End Namespace
