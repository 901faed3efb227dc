' Defines an email server account resource whose settings live as typed property objects in the
' inherited Properties collection. Each public accessor fetches its object by key and casts it.
' InitializeProperties registers those objects after the base ones, so each accessor's key must
' equal the name registered there, and the registered object must have the type the accessor casts
' to. Change notifications from the base flow into OnResourcePropertyChanged, which toggles the
' credential fields between editable and read-only. Attributes on each accessor supply display
' names, categories, defaults and validation.
Imports System.ComponentModel

Imports Braretix.Shared.Properties
Imports Braretix.Network.Data
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml

Namespace Configuration.IP
	''' <summary>
	''' Mail server account resource: host, port, credentials, encryption and timeout.
	''' </summary>
	<Serializable, Description("Email Account"), DefaultResourceMode(ResourceMode.Edition), ResourceConfigurationInfo("EmailAccount"), ObjectXmlReader(GetType(IPResourceXmlReader)), ObjectXmlWriter(GetType(IPResourceXmlWriter))> _
	Public Class IPEmailAccountResource
		Inherits IPResource
#Region " Properties "

		''' <summary>
		''' Reads and writes the resource's Name member through reflection. It is written as the XML
		''' element "Name" but excluded from serialization.
		''' </summary>
		<Category("General")> _
		<DisplayName("Object name")> _
		<XmlElementName("Name")> _
		<SerializableProperty(False)> _
		Public ReadOnly Property ObjectName() As ReflectionMemberProperty(Of String)
			Get
				' The key matches the first name given to the ReflectionMemberProperty created in
				' InitializeProperties, not the XML element name "Name".
				Return DirectCast(Me.Properties("ObjectName"), ReflectionMemberProperty(Of String))
			End Get
		End Property

		''' <summary>
		''' The pattern is unanchored, so a value such as "  mail " contains a non-whitespace run
		''' and matches, while an empty or all-space value does not.
		''' </summary>
		<DisplayName("Hostname")> _
		<Category("Server Settings")> _
		<DefaultValue("hostname")> _
		<RegexValidator("[^\s]+", "Hostname cannot be empty")> _
		Public ReadOnly Property Hostname() As GenericProperty(Of String)
			Get
				Return DirectCast(Me.Properties("Hostname"), GenericProperty(Of String))
			End Get
		End Property

		''' <summary>
		''' The default of 25 sits inside the allowed range 1 to 65535, which excludes 0.
		''' </summary>
		<DisplayName("Port")> _
		<Category("Server Settings")> _
		<DefaultValue(25I)> _
		<Range(1, 65535)> _
		Public ReadOnly Property Port() As GenericProperty(Of Int32)
			Get
				Return DirectCast(Me.Properties("Port"), GenericProperty(Of Int32))
			End Get
		End Property

		<DisplayName("Account")> _
		<Category("Server Settings")> _
		<DefaultValue("")> _
		Public ReadOnly Property Account() As GenericProperty(Of String)
			Get
				Return DirectCast(Me.Properties("Account"), GenericProperty(Of String))
			End Get
		End Property

		<DisplayName("Use authentication")> _
		<Category("Server Settings")> _
		<DefaultValue(True)> _
		Public ReadOnly Property UseAuthentication() As GenericProperty(Of Boolean)
			Get
				Return DirectCast(Me.Properties("UseAuthentication"), GenericProperty(Of Boolean))
			End Get
		End Property

		<DisplayName("Username")> _
		<Category("Server Settings")> _
		<DefaultValue("")> _
		Public ReadOnly Property Username() As GenericProperty(Of String)
			Get
				Return DirectCast(Me.Properties("Username"), GenericProperty(Of String))
			End Get
		End Property

		<DisplayName("Password")> _
		<Category("Server Settings")> _
		<DefaultValue("")> _
		<Password(True)> _
		Public ReadOnly Property Password() As GenericProperty(Of String)
			Get
				Return DirectCast(Me.Properties("Password"), GenericProperty(Of String))
			End Get
		End Property

		<DisplayName("Encryption")> _
		<Category("Server Settings")> _
		<DefaultValue(IPEmailEncryptionType.None)> _
		<ValueRepresentation(ValueRepresentation.DisplayName)> _
		Public ReadOnly Property Encryption() As GenericProperty(Of IPEmailEncryptionType)
			Get
				Return DirectCast(Me.Properties("Encryption"), GenericProperty(Of IPEmailEncryptionType))
			End Get
		End Property

		''' <summary>
		''' Measured in seconds with a default of 10; the units are frozen in InitializeProperties.
		''' </summary>
		<DisplayName("Connection timeout")> _
		<Category("Server Settings")> _
		<DefaultValue(10I)> _
		Public ReadOnly Property ConnectionTimeout() As PropertyWithUnits(Of Int32)
			Get
				Return DirectCast(Me.Properties("ConnectionTimeout"), PropertyWithUnits(Of Int32))
			End Get
		End Property

#End Region
#Region " Construction "
		''' <summary>
		''' The index is passed straight to the base constructor; this class adds no state of its
		''' own beyond the registered properties.
		''' </summary>
		Public Sub New(ByVal index As Int32)
			MyBase.New(index)
		End Sub
		''' <summary>
		''' This is the protected constructor used by binary deserialization of a Serializable type,
		''' and it defers all restoring to the base.
		''' </summary>
		Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub
#End Region
#Region " Base class override - Construction "
		Protected Overrides Sub InitializeProperties()
			' The base call must come first so that ObjectDescription is already in the collection
			' when IndexOf looks it up on the next line.
			MyBase.InitializeProperties()
			' Inserted before ObjectDescription so the name appears ahead of the description.
			Me.Properties.Insert(Me.Properties.IndexOf(Me.ObjectDescription), New ReflectionMemberProperty(Of String)(Me, "ObjectName", "Name"))
			' Each string here is the key the matching accessor looks up, so renaming one side
			' without the other breaks that accessor. The order of these Add calls sets the order
			' of the properties in the collection.
			Me.Properties.Add(New GenericProperty(Of String)(Me, "Hostname"))
			Me.Properties.Add(New GenericProperty(Of Int32)(Me, "Port"))
			Me.Properties.Add(New GenericProperty(Of String)(Me, "Account"))
			Me.Properties.Add(New GenericProperty(Of Boolean)(Me, "UseAuthentication"))
			Me.Properties.Add(New GenericProperty(Of String)(Me, "Username"))
			Me.Properties.Add(New GenericProperty(Of String)(Me, "Password"))
			Me.Properties.Add(New GenericProperty(Of IPEmailEncryptionType)(Me, "Encryption"))
			' The timeout is registered with seconds as its engineering unit, which matches the
			' default of 10 meaning ten seconds.
			Me.Properties.Add(New PropertyWithUnits(Of Int32)(Me, "ConnectionTimeout", Network.Data.Units.EngineeringUnits.Seconds))
			' A reset puts the name back to an empty string.
			Me.ObjectName.PropertyResetValue = String.Empty
			Me.ConnectionTimeout.FreezeUnits = True
		End Sub
#End Region
#Region " Base class override - On resource property changed "
		Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)
			' The base handler runs before the credential fields are updated.
			MyBase.OnResourcePropertyChanged(e)
			' Each Case tests reference identity against a property object, so only the exact
			' UseAuthentication instance matches. Changes to any other property reach no branch
			' and only the base handler acts on them.
			Select Case True
				Case e.Property Is Me.UseAuthentication
					' When UseAuthentication is false, the username and password become read-only.
					' These attributes are refreshed only when UseAuthentication changes.
					Me.Username.AddAttribute(New OperationalAttribute(Me.UseAuthentication.Value, PropertyOperationState.ReadOnly))
					' Both fields get the same attribute built from the same current value, so
					' they stay editable or read-only together.
					Me.Password.AddAttribute(New OperationalAttribute(Me.UseAuthentication.Value, PropertyOperationState.ReadOnly))

			End Select
		End Sub
#End Region
#Region " Base class override - Specific methods "
		Public Overrides Function GetImage() As System.Drawing.Image
			' The image comes from the project's embedded resources, so every email account
			' resource returns the same picture.
			Return My.Resources.BlockImages.Email
		End Function
#End Region
	End Class
End Namespace
