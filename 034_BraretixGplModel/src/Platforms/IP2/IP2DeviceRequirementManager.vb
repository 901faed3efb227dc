' Checks that the packages a configurable resource declares through
' IP2DevicePackageRequirementAttribute are installed on the device at their minimum versions, and
' throws one exception that lists every unmet package. Installed packages come from the device's
' REST information service and are cached per instance until ResetRequirements. Display data comes
' from an embedded XML resource that is loaded once and shared by all instances. Version strings
' from attributes and from the device both pass through ParseDevicePackageVersion, so they compare
' as System.Version values.
Option Strict On
Option Explicit On

Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Network.Data.Rest.Services.V2.IP
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Network.Data.Rest
Imports System.Xml
Imports Braretix.Shared.Runtime

Namespace Platforms.IP2
	Public Class IP2DeviceRequirementManager
		Inherits DeviceRequirementManager

		''' <summary>
		''' Serves both as the result for unparsable versions and as the attribute's marker for "no
		''' minimum version".
		''' </summary>
		Private Shared _DefaultPackageVersion As New Version(0, 0, 0, 0)
		''' <summary>
		''' A version used when there is no version specified.
		''' </summary>
		Public Shared ReadOnly Property DefaultPackageVersion() As Version
			Get
				Return _DefaultPackageVersion
			End Get
		End Property

		Private Shared _DevicePackagesInfos As List(Of IP2DevicePackageInfo) = Nothing
		Public Shared ReadOnly Property DevicePackagesInfos() As List(Of IP2DevicePackageInfo)
			Get
				' Loaded once on first access and shared. A failed load caches an empty list, so
				' the load is not retried. Two threads racing here may both load the list, and the
				' last write wins.
				Dim cachedInfos = _DevicePackagesInfos
				If cachedInfos Is Nothing Then
					cachedInfos = GetDevicePackagesInfos()
					_DevicePackagesInfos = cachedInfos
				End If
				Return cachedInfos
			End Get
		End Property

		Private m_ObjectTypeAttributesCache As New TypeAttributesCache()

		Private m_InstalledPackages As Dictionary(Of PackageInfo, Version) = Nothing
		Public ReadOnly Property InstalledPackages() As Dictionary(Of PackageInfo, Version)
			Get
				' Queried from the device on first access and cached per instance.
				' ResetRequirements clears it, so the next access queries again. Reading into a local
				' keeps a concurrent reset from making this return Nothing.
				Dim cachedPackages = m_InstalledPackages
				If cachedPackages Is Nothing Then
					cachedPackages = GetInstalledPackages()
					m_InstalledPackages = cachedPackages
				End If
				Return cachedPackages
			End Get
		End Property

		Public Sub New(platform As Platform)
			MyBase.New(platform)
		End Sub

		''' <summary>
		''' Parses each /Packages/Package element; on an error the error is logged and the packages
		''' read so far are returned.
		''' </summary>
		Private Shared Function GetDevicePackagesInfos() As List(Of IP2DevicePackageInfo)
			Dim packages As New List(Of IP2DevicePackageInfo)()
			Try
				Dim xmlDoc As New XmlDocument()
				xmlDoc.LoadXml(GetDevicePackagesInfosXml())
				For Each node As XmlNode In xmlDoc.SelectNodes("/Packages/Package")
					packages.Add(New IP2DevicePackageInfo(node))
				Next
			Catch ex As Exception
				ErrorManager.LogError(ex, "Unable to load device packages definition file from resources. The error was: ")
			End Try
			Return packages
		End Function

		Private Shared Function GetDevicePackagesInfosXml() As String
			Using stream As System.IO.Stream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("Braretix.Gpl.Model.IP2DevicePackages.xml")
				Dim buffer As Byte() = New Byte(CInt(stream.Length - 1)) {}
				stream.Read(buffer, 0, buffer.Length)
				Return System.Text.Encoding.ASCII.GetString(buffer)
			End Using
		End Function

		''' <summary>
		''' Only the installed-package cache is cleared; the shared package descriptions stay
		''' loaded.
		''' </summary>
		Public Overrides Sub ResetRequirements()
			ResetInstalledPackages()
		End Sub

		Public Overrides Sub ValidateRequirements(resource As Configuration.AdvancedConfigurableResource)
			ValidatePackageRequirements(resource)
		End Sub

		Private Sub ResetInstalledPackages()
			m_InstalledPackages = Nothing
		End Sub

		Private Function GetInstalledPackages() As Dictionary(Of PackageInfo, Version)
			Dim result As New Dictionary(Of PackageInfo, Version)()
			Dim deviceInfoService As RestDeviceInformationService = Platform.Device.GetService(Of RestDeviceInformationService)()
			' Without the REST service the map is empty, so every required package is reported as
			' missing, and that empty map stays cached until the next reset.
			If deviceInfoService Is Nothing Then
				Return result
			End If
			deviceInfoService.RefreshPackageInformation()
			For Each package In deviceInfoService.InstalledPackages
				' Indexer assignment means a package reported twice keeps its last version instead
				' of throwing.
				result(package) = ParseDevicePackageVersion(package.Version)
			Next
			Return result
		End Function

		Private Function GetRequiredPackages(obj As Object) As List(Of IP2DevicePackageRequirementAttribute)
			Dim requirements As New List(Of IP2DevicePackageRequirementAttribute)()
			If obj Is Nothing Then Return requirements
			Dim objectType As Type = obj.GetType()
			Dim requirementType As Type = GetType(IP2DevicePackageRequirementAttribute)
			' Inherited attributes count too, and because the attribute allows multiple uses, a
			' type can contribute several requirements.
			If m_ObjectTypeAttributesCache.IsDefined(objectType, GetType(IP2DevicePackageRequirementAttribute), True) Then
				requirements.AddRange(CType(m_ObjectTypeAttributesCache.GetCustomAttributes(objectType, requirementType, True), IP2DevicePackageRequirementAttribute()).ToList())
			End If
			Return requirements
		End Function

		Private Function HasPackageRequirement(obj As Object) As Boolean
			Return GetRequiredPackages(obj).Count > 0
		End Function

		Private Function DeviceIsOnline() As Boolean
			Return Platform.DeviceIsOnline
		End Function

		''' <summary>
		''' Validation is skipped when it is suspended, when the resource declares no package, or
		''' when the device is offline; the device is asked for its packages only after all three
		''' checks pass.
		''' </summary>
		Private Function ShouldValidatePackageRequirements(resource As AdvancedConfigurableResource) As Boolean
			If (IsDeviceRequirementValidationSuspended) Then Return False
			If (Not HasPackageRequirement(resource)) Then Return False
			If (Not DeviceIsOnline()) Then Return False
			Return True
		End Function

		Private Sub ValidatePackageRequirements(resource As AdvancedConfigurableResource)
			If ShouldValidatePackageRequirements(resource) Then
				Dim notMetRequirements As New List(Of IP2DevicePackageRequirementAttribute)()
				' Reading the property once means every requirement is checked against the same
				' snapshot, even if a reset happens during the loop.
				Dim currentPackages = InstalledPackages
				For Each requiredPackage In GetRequiredPackages(resource)
					Dim requirementMet As Boolean = False
					Dim installedPackageVersion As Version = Nothing
					If TryGetInstalledPackageVersion(currentPackages, requiredPackage.Name, installedPackageVersion) Then
						If requiredPackage.MinimumVersionSpecified Then
							requirementMet = requiredPackage.MinimumVersion <= installedPackageVersion
						Else
							requirementMet = True
						End If
					End If
					If Not requirementMet Then notMetRequirements.Add(requiredPackage)
				Next
				If (notMetRequirements.Count > 0) Then
					' Each unmet package is listed by vendor and display name when the
					' descriptions know it and by raw name otherwise, with its minimum version
					' string in parentheses, e.g. ": V - D (2.1), B".
					Dim msg As String = String.Format("The object {0} requires the following package(s) to be installed on the device:", resource.Name)
					For i = 0 To notMetRequirements.Count - 1
						Dim requiredPackage = notMetRequirements(i)
						' This name match is case-sensitive, unlike the lookup of installed
						' packages.
						Dim requiredPackageInfo = DevicePackagesInfos.FirstOrDefault(Function(p) String.Equals(p.Name, requiredPackage.Name))
						If (requiredPackageInfo Is Nothing) Then
							msg = String.Format("{0} {1}", msg, requiredPackage.Name)
						Else
							msg = String.Format("{0} {1} - {2}", msg, requiredPackageInfo.VendorName, requiredPackageInfo.DisplayName)
						End If
						If requiredPackage.MinimumVersionSpecified Then
							msg = String.Format("{0} ({1})", msg, requiredPackage.MinimumVersionAsString)
						End If
						If i < notMetRequirements.Count - 1 Then
							msg &= ","
						End If
					Next
					' All unmet requirements are gathered first, so one exception reports them
					' together.
					Throw New DeviceRequirementException(msg, Nothing)
				End If
			End If
		End Sub

		''' <summary>
		''' Never returns Nothing. Strings in System.Version format are used as they are, and a
		''' restricted semantic-version form is mapped to four numbers. Anything else, including
		''' Nothing, empty text or numbers too large for Int32, falls back to DefaultPackageVersion.
		''' </summary>
		Public Shared Function ParseDevicePackageVersion(packageVersion As String) As System.Version
			Dim parsedVersion As Version = Nothing

			Try
				If Not Version.TryParse(packageVersion, parsedVersion) Then
					' The version does not respect the System.Version formatting rules. In this case, we want to validate it against the Semantic Version Specifications 2.0 rules.
					' https://semver.org/
					' Major.Minor.Build[-Prerelease][+Metadata]
					' Major: Numeric (Required)
					' Minor: Numeric (Optional)
					' Build: Numeric (Optional)
					' Prerelease:
					'  Follows same format as metadata
					'  1. Identifiers can contain only [0-9A-Za-z-.]
					'  2. Identifiers cannot be empty
					'  3. Cannot start with 0 unless it's a single 0
					'  4. Identifiers that are only numerical will be interpreted as a number
					' +Metadata: 
					'  Format [<major id>.][<minor id>.][<sub id>]
					'  1. Identifiers can contain only [0-9A-Za-z-.]
					'  2. If all identifiers are numeric it will be parsed as numbers in <major id>.<minor id>.<sub id>
					' MOD: The Metadata content will be treated as above, but will not respect the normal Semantic Versioning standards as far as Prerelease.
					' NOTE: The Prerelease will be ignored for versioning and is only used as informative for developers.
					Dim versionMatch As Text.RegularExpressions.Match
					Dim major As Int32 = 0
					Dim minor As Int32 = 0
					Dim patch As Int32 = 0
					Dim subPatch As Int32 = 0
					versionMatch = Text.RegularExpressions.Regex.Match(packageVersion, "^(?<Major>0|(?:[1-9]\d*))(?:\.(?<Minor>0|(?:[1-9]\d*))(?:\.(?<Patch>0|(?:[1-9]\d*)))?(?:\-([0-9a-zA-Z\.-]+))?(?:\+(?<Meta>[0-9a-zA-Z\.\--]+))?)?$")
					If versionMatch.Success Then
						If Not String.IsNullOrEmpty(versionMatch.Groups("Major").Value) Then major = CInt(versionMatch.Groups("Major").Value)
						If Not String.IsNullOrEmpty(versionMatch.Groups("Minor").Value) Then minor = CInt(versionMatch.Groups("Minor").Value)
						If Not String.IsNullOrEmpty(versionMatch.Groups("Meta").Value) Then
							' This pattern is anchored only at the end, so in "build.7.9" the
							' trailing "7.9" supplies 7 and 9.
							versionMatch = Text.RegularExpressions.Regex.Match(versionMatch.Groups("Meta").Value, "(?<Build>0|(?:[1-9]\d*))\.(?<Revision>0|(?:[1-9]\d*))$")
							If versionMatch.Success Then
								If Not String.IsNullOrEmpty(versionMatch.Groups("Build").Value) Then patch = CInt(versionMatch.Groups("Build").Value)
								If Not String.IsNullOrEmpty(versionMatch.Groups("Revision").Value) Then subPatch = CInt(versionMatch.Groups("Revision").Value)
							End If
						ElseIf Not String.IsNullOrEmpty(versionMatch.Groups("Patch").Value) Then
							' Without metadata the patch fills the third part, e.g. "1.2.3-rc"
							' gives 1.2.3.0.
							patch = CInt(versionMatch.Groups("Patch").Value)
						End If
						parsedVersion = New Version(major, minor, patch, subPatch)
					End If
				End If
			Catch ex As Exception

			End Try

			' A failed match or an exception leaves parsedVersion as Nothing, e.g. for "abc", so
			' the default is returned.
			Return If(parsedVersion, DefaultPackageVersion)
		End Function

		Public Function TryGetInstalledPackageVersion(name As String, ByRef version As Version) As Boolean
			Return TryGetInstalledPackageVersion(InstalledPackages, name, version)
		End Function

		''' <summary>
		''' Takes the first entry whose name matches while ignoring case under the current culture;
		''' if that entry is marked not installed, the search ends with False.
		''' </summary>
		Private Function TryGetInstalledPackageVersion(packages As Dictionary(Of PackageInfo, Version), name As String, ByRef version As Version) As Boolean
			version = Nothing
			For Each package In packages
				If String.Equals(package.Key.Name, name, StringComparison.CurrentCultureIgnoreCase) Then
					If Not package.Key.Installed Then Return False
					' The caller gets a clone, not the cached instance.
					version = CType(package.Value.Clone(), Version)
					Return True
				End If
			Next
			Return False
		End Function

		''' <summary>
		''' A package that is missing or not installed gives False, so its absence never counts as a
		''' lower version.
		''' </summary>
		Public Function IsPackageVersionLowerThan(name As String, version As Version) As Boolean
			Dim packageVersion As Version = Nothing
			If Not TryGetInstalledPackageVersion(name, packageVersion) Then Return False
			Return packageVersion < version
		End Function

	End Class
End Namespace
