' Holds a project's descriptive data (author, name, description, identifier, version, controller
' type, measurement system, custom properties, creation and last-modification details) and moves
' it through two separate formats. Serialization goes through the SerializableObject base plus
' GetObjectData and SetObjectData, which write and read by hand each field marked NonSerialized
' under short keys such as LastModifBy. FromXml and ToXml use a ProjectInfo XML layout with longer
' element names. Both saving paths write the current user, machine, time and running application
' version, and the loading paths supply fallbacks for several missing elements.
Imports System.Text
Imports System.IO
Imports System.Xml
Imports System.Runtime.Serialization
Imports System.Reflection
Imports System.ComponentModel

Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Xml
Imports Braretix.Network.Data
Imports System.Globalization

''' =======================================================================
''' <summary>
'''   Defines a set of properties associated with a project.
''' </summary>
''' =======================================================================
<Serializable()> _
<TypeConverter(GetType(ExpandableObjectConverter))> _
Public Class ProjectProperties
   Inherits SerializableObject

#Region "Attributes"
   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' The author who creates the project
   ''' </summary>
   ''' ----------------------------------------------------------------------
     <XmlElementName("Author")> _
   Private m_Author As String

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' The date when the project has been created.
   ''' </summary>
   ''' ----------------------------------------------------------------------
   <XmlElementName("CreationDate")> _
   Private m_CreationDate As Date

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' The date of the last modification
   ''' </summary>
   ''' ----------------------------------------------------------------------
   <XmlElementName("LastModifDate")> _
   Private m_LastModificationDate As Date

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' The name of the user who made the last project modification
   ''' </summary>
   ''' ----------------------------------------------------------------------
   <NonSerialized()> _
   Private m_LastModificationBy As String

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' The name of recognized as the computer name which was used to
   ''' modify project
   ''' </summary>
   ''' ----------------------------------------------------------------------
   <NonSerialized()> _
   Private m_LastModificationComputerName As String

     ''' ----------------------------------------------------------------------
     ''' <summary>
     ''' The project name
     ''' </summary>
     ''' ----------------------------------------------------------------------
     <XmlElementName("Name")> _
     Private m_Name As String

     ''' ----------------------------------------------------------------------
     ''' <summary>
     ''' The project description
     ''' </summary>
     ''' ----------------------------------------------------------------------
     <XmlElementName("Description")> _
     Private m_Description As String

     ''' ----------------------------------------------------------------------
     ''' <summary>
     ''' The project identifier
     ''' </summary>
     ''' ----------------------------------------------------------------------
     <NonSerialized()> _
     Private m_Identifier As String

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' The project version
   ''' </summary>
   ''' ----------------------------------------------------------------------
   <XmlElementName("Version")> _
   Private m_Version As String

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' The  controller type name
   ''' </summary>
   ''' ----------------------------------------------------------------------
   <XmlElementName("ControllerType")> _
   Private m_ControllerType As String

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' The measurement system 
   ''' </summary>
   ''' ----------------------------------------------------------------------
   <NonSerialized()> _
   Private m_MeasurementSystem As MeasurementSystem

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Properties collection
   ''' </summary>
   ''' ----------------------------------------------------------------------
   <NonSerialized()> _
   Private m_CustomProperties As CustomPropertyList

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Crate from version number
   ''' </summary>
   ''' ----------------------------------------------------------------------
   <NonSerialized()> _
   Private m_ApplicationVersion As Version
#End Region

#Region "Properties"
   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Gets or sets the project author
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Public Property Author() As String
         Get
             ' Plain accessor; the parameterless constructor seeds the field with
             ' Environment.UserName and FromXml overwrites it from the Author element.
             Return m_Author
         End Get
         Set(ByVal value As String)
             m_Author = value
         End Set
     End Property

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Gets the date when the project was created
   ''' </summary>
   ''' ----------------------------------------------------------------------
   <[ReadOnly](True)> _
   Public ReadOnly Property CreationDate() As Date
      Get
         ' Within this class only the parameterless constructor and FromXml assign m_CreationDate;
         ' neither serialization override touches it.
         Return Me.m_CreationDate
      End Get
   End Property

   ''' ----------------------------------------------------------------------
     ''' <summary>
     ''' Gets the date of the last project modification
     ''' </summary>
     ''' ----------------------------------------------------------------------
     <[ReadOnly](True)> _
     Public Property LastModificationDate() As Date
         Get
             ' The ReadOnly attribute only affects designers such as a property grid; code can
             ' still set this, and GetObjectData and FromXml overwrite it.
             Return Me.m_LastModificationDate
         End Get
         Set(ByVal value As Date)
             Me.m_LastModificationDate = value
         End Set
     End Property

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Gets the name of the last user who made project modification
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Public ReadOnly Property LastModificationBy() As String
      Get
         ' Nothing until GetObjectData, SetObjectData or FromXml fills it; a newly constructed
         ' instance never sets it.
         Return Me.m_LastModificationBy
      End Get
   End Property

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Gets the name the computer name which was at the origin of the last
   ''' modification
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Public ReadOnly Property LastModificationComputerName() As String
      Get
         Return Me.m_LastModificationComputerName
      End Get
   End Property


     ''' ----------------------------------------------------------------------
     ''' <summary>
     ''' Gets or sets the project name
     ''' </summary>
     ''' ----------------------------------------------------------------------
     Public Property Name() As String
         Get
             ' FromXml never reads a Name element, so an instance it builds leaves this Nothing
             ' even though ToXml writes one, taken from the project argument.
             Return m_Name
         End Get
         Set(ByVal value As String)
             m_Name = value
         End Set
     End Property

     ''' ----------------------------------------------------------------------
     ''' <summary>
     ''' Gets or sets the project description
     ''' </summary>
     ''' ----------------------------------------------------------------------
     Public Property Description() As String
         Get
             ' Like Name, FromXml does not read this back, although ToXml writes the project's
             ' description.
             Return m_Description
         End Get
         Set(ByVal value As String)
             m_Description = value
         End Set
     End Property

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Gets or sets the project identifier
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Public Property Identifier() As String
      Get
         ' The parameterless constructor fills this with Project.GenerateIdentifier, so a new
         ' instance starts with a value rather than Nothing.
         Return Me.m_Identifier
      End Get

      Set(ByVal value As String)
         Me.m_Identifier = value
      End Set
   End Property

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Gets or sets the project version
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Public Property Version() As String
         Get
             Return m_Version
         End Get
         Set(ByVal value As String)
             m_Version = value
         End Set
     End Property

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Gets or sets the controller type
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Public Property ControllerType() As String
         Get
             ' Read by FromXml from the ControllerType element with no default; not among the
             ' values GetObjectData writes by hand.
             Return m_ControllerType
         End Get
         Set(ByVal value As String)
             m_ControllerType = value
         End Set
     End Property

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Gets or sets the measurement system
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Public Property MeasurementSystem() As MeasurementSystem
         Get
             ' Defaults to Metric from the constructor; serialization stores it as its integer
             ' value, while ToXml stores its name.
             Return m_MeasurementSystem
         End Get
         Set(ByVal value As MeasurementSystem)
             m_MeasurementSystem = value
         End Set
     End Property

   ''' ---------------------------------------------------------------------------
   ''' <summary>
   ''' Access to the list of custom properties
   ''' </summary>
   ''' ---------------------------------------------------------------------------
   Public ReadOnly Property CustomProperties() As CustomPropertyList
      Get
         ' Created on first read, so callers never get Nothing here; until then the field itself
         ' can still be Nothing, which GetObjectData writes as is.
         If m_CustomProperties Is Nothing Then
            m_CustomProperties = New CustomPropertyList
         End If
         Return m_CustomProperties
      End Get
   End Property

   ''' ---------------------------------------------------------------------------
   ''' <summary>
   ''' Gets the version number of the applcation which has
   ''' edited project
   ''' </summary>
   ''' ---------------------------------------------------------------------------
   Public ReadOnly Property ApplicationVersion() As Version
      Get
         ' Set to the running application's version on construction and on every GetObjectData
         ' call; loading replaces it with the stored version when that parses.
         Return Me.m_ApplicationVersion
      End Get
   End Property
#End Region

#Region "Constructors"
   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Creates a new instance of the ProjectProperties class.
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Public Sub New()
      ' A fresh instance describes a new project: creation time now, metric units, the running
      ' application's version, the current OS user as author and a newly generated identifier.
      Me.m_CreationDate = Date.Now
      Me.m_MeasurementSystem = MeasurementSystem.Metric

      ' Clone returns Object, hence the CType; the copy keeps this field separate from the Version
      ' instance that GetName returned.
      Me.m_ApplicationVersion = _
         CType(GetEntryAssembly.GetName.Version.Clone, Version)

      Me.Author = Environment.UserName
      Me.Identifier = Project.GenerateIdentifier()
   End Sub

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Serializer constructor
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Protected Sub New( _
      ByVal info As SerializationInfo, _
      ByVal context As StreamingContext)

      ' None of the parameterless constructor's defaults run on this path; field values depend on
      ' what the base constructor does with info.
      MyBase.New(info, context)
   End Sub
#End Region

#Region "Serialization Members"
   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Gets the object data
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Protected Overrides Sub GetObjectData( _
           ByVal info As SerializationInfo, _
           ByVal context As StreamingContext)

      ' The base writes its part first, so anything it reads from the last-modification fields
      ' sees their values from before the restamping below.
      MyBase.GetObjectData(info, context)

      ' Saving mutates this live object: the modification user, time, machine and application
      ' version become those of the current save.
      Me.m_LastModificationBy = Environment.UserName
      Me.m_LastModificationDate = Date.Now
      Me.m_LastModificationComputerName = Environment.MachineName
      Me.m_ApplicationVersion = CType(GetEntryAssembly.GetName.Version.Clone, Version)

      ' Each field marked NonSerialized is written here by hand; MeasurementSystem goes in as its
      ' integer value, which SetObjectData reads back with GetInt32.
      info.AddValue("MeasurementSystem", _
         CInt(Me.m_MeasurementSystem))
      ' m_CustomProperties is created lazily, so if CustomProperties was never read this stores
      ' Nothing.
      info.AddValue("Custom", Me.m_CustomProperties)
      info.AddValue("LastModifBy", Me.m_LastModificationBy)
      info.AddValue("LastModifComputer", Me.m_LastModificationComputerName)
      ' Stored as a string taken from the entry assembly, which equals the field just set;
      ' SetObjectData parses it back with Version.TryParse.
      info.AddValue("ApplicationVersion", GetEntryAssembly.GetName.Version.ToString)
      info.AddValue("Identifier", Me.m_Identifier)
   End Sub

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Sets the object data
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Protected Overrides Sub SetObjectData( _
      ByVal info As SerializationInfo)

      MyBase.SetObjectData(info)

      ' GetInt32 has no fallback: SerializationInfo throws a SerializationException if the
      ' MeasurementSystem entry is absent, unlike the reads below that pass a default.
      Me.m_MeasurementSystem = CType( _
         info.GetInt32("MeasurementSystem"), MeasurementSystem)

      ' Each of these reads passes a default as its last argument, here a new CustomPropertyList.
      SerializationTools.TryGetElementInSerializationInfo(info, _
         "Custom", Me.m_CustomProperties, New CustomPropertyList)

      SerializationTools.TryGetElementInSerializationInfo(info, _
         "LastModifBy", Me.m_LastModificationBy, String.Empty)

      SerializationTools.TryGetElementInSerializationInfo(info, _
         "LastModifComputer", Me.m_LastModificationComputerName, String.Empty)

      ' The default argument is evaluated before the call, so Project.GenerateIdentifier runs even
      ' when an Identifier entry is present.
      SerializationTools.TryGetElementInSerializationInfo(info, _
         "Identifier", Me.m_Identifier, Project.GenerateIdentifier)

      ' s starts as the running application's version string and is passed both as the target and
      ' as the default.
      Dim s As String = GetEntryAssembly.GetName.Version.ToString
      SerializationTools.TryGetElementInSerializationInfo(info, _
         "ApplicationVersion", s, s)

      ' Version.TryParse sets the result to Nothing on failure, so the field is reset to the
      ' running version; for example "7" fails because at least major.minor is needed, while "7.1"
      ' parses.
      If Not System.Version.TryParse(s, Me.m_ApplicationVersion) Then
         Me.m_ApplicationVersion = _
            CType(GetEntryAssembly.GetName.Version.Clone, Version)
      End If
   End Sub
#End Region

#Region "Methods"
   ''' <summary>
   ''' Parses ProjectInfo XML as written by ToXml; LoadXml throws XmlException on malformed text,
   ''' and without a ProjectInfo root element the constructor's defaults are returned unchanged.
   ''' </summary>
   Public Shared Function FromXml(ByVal xmlData As String) _
      As ProjectProperties

      ' Starting from a new instance means every field not overwritten below keeps the
      ' constructor's value, such as the generated Identifier.
      Dim m As New ProjectProperties

      Dim doc As New XmlDocument
      doc.LoadXml(xmlData)
      Dim projectInfo As XmlNode = doc.SelectSingleNode("/ProjectInfo")

      If projectInfo IsNot Nothing Then
         ' Unlike the date, measurement and version elements below, these reads pass no default.
         m.m_ControllerType = _
            XmlTools.GetElementValue("ControllerType", projectInfo)

         m.m_Version = _
            XmlTools.GetElementValue("Version", projectInfo)

         m.m_Author = _
            XmlTools.GetElementValue("Author", projectInfo)

         Dim d As String

         ' A missing CreationDate falls back to the current time in round-trip "O" form, so
         ' ParseExact below gets that pattern for the default as well.
         d = XmlTools.GetElementValue( _
           "CreationDate", projectInfo, Date.Now.ToString("O"))

         ' ParseExact with "O" and the invariant culture matches what ToXml writes; a present
         ' value in any other form throws FormatException.
         m.m_CreationDate = Date.ParseExact( _
            d, "O", System.Globalization.CultureInfo.InvariantCulture)

         m.m_LastModificationBy = XmlTools.GetElementValue( _
            "LastModificationBy", projectInfo)

         ' Same fallback and round-trip parsing as CreationDate; the result lands in the field the
         ' LastModificationDate property exposes.
         d = XmlTools.GetElementValue( _
            "LastModificationDate", projectInfo, Date.Now.ToString("O"))

         m.m_LastModificationDate = Date.ParseExact( _
            d, "O", System.Globalization.CultureInfo.InvariantCulture)

         m.m_LastModificationComputerName = XmlTools.GetElementValue( _
            "LastModificationComputer", projectInfo)

         ' Enum.Parse maps the name, "Metric" by default, to the enum; it is case-sensitive and
         ' throws ArgumentException for an unknown name, while numeric text such as "0" also
         ' parses.
         m.m_MeasurementSystem = CInt(System.Enum.Parse( _
            GetType(MeasurementSystem), _
            XmlTools.GetElementValue( _
               "MeasurementSystem", projectInfo, _
               MeasurementSystem.Metric.ToString())))

         ' A missing or unparsable element falls back to the running application's version.
         If Not System.Version.TryParse( _
            XmlTools.GetElementValue( _
               "ApplicationVersion", projectInfo, _
               GetEntryAssembly.GetName.Version.ToString), _
               m.m_ApplicationVersion) Then
            m.m_ApplicationVersion = _
               CType(GetEntryAssembly.GetName.Version.Clone, Version)
         End If

         ' An empty or missing Identifier keeps the identifier generated by the constructor, so
         ' such XML yields a different identifier on each load.
         Dim v As String = XmlTools.GetElementValue( _
            "Identifier", projectInfo, String.Empty)

         If Not String.IsNullOrEmpty(v) Then
            m.m_Identifier = v
         End If
      End If

      Return m
   End Function

   ''' <summary>
   ''' Name and Description come from the project argument, not from this object's fields. The
   ''' last-modification values are the current user, time and machine, and unlike GetObjectData
   ''' they are not stored back. Custom properties are not written; the Identifier is, so
   ''' reading this XML back through FromXml keeps it.
   ''' </summary>
   Public Function ToXml(ByVal project As Project) As String
      ' The XML is built in memory and returned as a string; nothing is written to disk.
      Dim sb As New StringBuilder
     Dim s As String
     Dim settings As XmlWriterSettings = New XmlWriterSettings
      settings.Indent = True
      settings.Encoding = New UTF8Encoding
      Using doc As XmlWriter = XmlWriter.Create(sb, settings)
         doc.WriteStartDocument()
         doc.WriteStartElement("ProjectInfo")
         doc.WriteElementString("Name", project.Name)
         doc.WriteElementString("Description", project.Description)
         doc.WriteElementString("ControllerType", Me.ControllerType)
         ' Version here is the project's version text from m_Version; the application version is
         ' written separately below.
         doc.WriteElementString("Version", Me.Version)
         doc.WriteElementString("Author", Me.Author)
         ' Round-trip "O" format with the invariant culture, the form FromXml's ParseExact
         ' requires.
         doc.WriteElementString("CreationDate", Me.CreationDate.ToString("O", CultureInfo.InvariantCulture))

         ' XML element names here differ from the serialization keys (LastModificationBy versus
         ' LastModifBy), so the two formats are changed separately.
         doc.WriteElementString("LastModificationBy", _
                                Environment.UserName)

         doc.WriteElementString("LastModificationDate", _
                              Date.Now.ToString("O", CultureInfo.InvariantCulture))

         doc.WriteElementString("LastModificationComputer", _
            Environment.MachineName)

         ' Written as the enum name, which FromXml turns back with Enum.Parse.
         doc.WriteElementString("MeasurementSystem", _
            Me.m_MeasurementSystem.ToString())

         doc.WriteElementString("ApplicationVersion", _
            GetEntryAssembly.GetName.Version.ToString)

         doc.WriteElementString("Identifier", Me.m_Identifier)

         doc.WriteEndElement()
         doc.WriteEndDocument()
         ' Flushing before reading sb makes sure all buffered output has reached the
         ' StringBuilder, and s is captured before the writer is disposed.
         doc.Flush()
         s = sb.ToString
      End Using
      Return s
   End Function

   ''' <summary>
   ''' Assembly.GetEntryAssembly returns Nothing when there is no managed entry point, for example
   ''' when loaded from an unmanaged host; the executing assembly, this model library, is used then,
   ''' so versions come from this library instead.
   ''' </summary>
   Private Shared Function GetEntryAssembly() As [Assembly]
      If [Assembly].GetEntryAssembly Is Nothing Then
         Return [Assembly].GetExecutingAssembly
      Else
         Return [Assembly].GetEntryAssembly
      End If
   End Function
#End Region
End Class
