' Enumerates the application and company identity items and the application data location.
Namespace Logging

    Public Enum SpecificInformation

		ApplicationName
		CompanyName
		ShortCompanyName
		ApplicationDataLocation

	End Enum
End Namespace
