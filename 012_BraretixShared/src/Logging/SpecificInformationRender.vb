' Acts as an NLog layout renderer, registered as "DcSpecificInfo", that writes one
' application-wide value into a log line. Append reads the Info property on each render to choose
' that value from ApplicationInformation: a shared data folder path, the company name, the short
' company name, or the application name.
Imports System.IO
Imports System.Text
Imports NLog
Imports NLog.LayoutRenderers
Imports Braretix.Shared.Runtime

Namespace Logging

	''' <summary>
	''' Renders application specific information
	''' </summary>
	<LayoutRenderer("DcSpecificInfo")>
	Public Class SpecificInformationRender
		Inherits LayoutRenderer

		''' <summary>
		''' Read on every render, so a new value changes all later log lines.
		''' </summary>
		Public Property Info As SpecificInformation

		''' <summary>
		''' Any Info value not listed below renders the application name.
		''' </summary>
		Protected Overrides Sub Append(ByVal builder As StringBuilder, ByVal logEvent As LogEventInfo)
			Select Case Info
				Case SpecificInformation.ApplicationDataLocation
					' Builds CommonApplicationData\CompanyName\ApplicationName.
					Dim location As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), ApplicationInformation.CompanyName)
					' This only builds the path string; the folder is not checked or created here.
					location = Path.Combine(location, ApplicationInformation.ApplicationName)
					builder.Append(location)
				Case SpecificInformation.CompanyName
					builder.Append(ApplicationInformation.CompanyName)
				Case SpecificInformation.ShortCompanyName
					builder.Append(ApplicationInformation.ShortCompanyName)
				Case Else
					builder.Append(ApplicationInformation.ApplicationName)
			End Select
		End Sub

	End Class

End Namespace
