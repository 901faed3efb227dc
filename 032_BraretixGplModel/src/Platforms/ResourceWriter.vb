' Turns a project's resource list into a Configuration XML document in a fixed order: points, then
' the enumerations those points referenced, then subclass extras. While the Point elements are
' written, each enumeration format records its enumeration's members in m_Enumerations once per
' name. WriteEnumerations then emits that collection, which is why it must run after WritePoints.
' Subclasses supply the point type id and can override validation, index base, point content,
' format writers and trailing information.
Imports System.Globalization
Imports System.Text
Imports System.Xml
Imports RALNEZO.Shared.CS
Imports Braretix.Network.Data
Imports Braretix.Gpl.Model.Shapes

Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Shapes.Blocks

Imports Braretix.Network.Data.Bacnet

Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf


Imports Braretix.Network.Data.Units

Imports Braretix.Gpl.Model.CustomEnumerations


Namespace Platforms
    Public MustInherit Class ResourceWriter
        Private m_XmlWriter As XmlWriter
        Private m_Project As Project
        ''' <summary>
        ''' Filled only by the second constructor. A Nothing argument leaves it empty, and the
        ''' Points element is then written with no children.
        ''' </summary>
        Private m_Resources As New List(Of ResourceUsageInfo)
        ''' <summary>
        ''' Maps each enumeration name to its ordered numeric/text pairs. It is created anew by each
        ''' ToXml call, so helpers that use it only work during ToXml.
        ''' </summary>
        Private m_Enumerations As Dictionary(Of String, List(Of KeyValuePair(Of String, String)))

        Protected MustOverride Function GetResourceTypeId(ByVal resource As ResourceUsageInfo) As Integer

        Protected Property Logger() As NLog.Logger

        Public ReadOnly Property Project() As Project
            Get
                Return m_Project
            End Get
        End Property

        Public ReadOnly Property Resources() As List(Of ResourceUsageInfo)
            Get
                Return m_Resources
            End Get
        End Property

        Protected ReadOnly Property Writer() As XmlWriter
            Get
                Return m_XmlWriter
            End Get
        End Property

        Protected Overridable ReadOnly Property Version() As String
            Get
                Return "1.0"
            End Get
        End Property

        ' Sets a start value for the index
        Protected Overridable ReadOnly Property StartIndex() As Integer
            Get
                Return 0
            End Get
        End Property

        Protected Sub New(project As Project)
            Logger = NLog.LogManager.GetLogger("ResourceWriter")
            m_Project = project
        End Sub

        Protected Sub New(project As Project, resources As IEnumerable(Of ResourceUsageInfo))
            Logger = NLog.LogManager.GetLogger("ResourceWriter")
            m_Project = project
            If Not resources Is Nothing Then
                m_Resources.AddRange(resources)
            End If
        End Sub

        ''' <summary>
        ''' Each call builds a fresh writer and enumeration collection, so repeated calls do not
        ''' carry enumerations over from an earlier document.
        ''' </summary>
        Public Function ToXml() As String
            Dim sb As New StringBuilder()
            Dim settings As New XmlWriterSettings()
            settings.Indent = True
            settings.Encoding = New UTF8Encoding()


            m_XmlWriter = XmlWriter.Create(sb, settings)

            m_Enumerations = New Dictionary(Of String, List(Of KeyValuePair(Of String, String)))()

            ' The XML declaration is written explicitly as UTF-8 instead of being left to the
            ' writer.
            m_XmlWriter.WriteProcessingInstruction("xml", "version=""1.0"" encoding=""UTF-8""")
            m_XmlWriter.WriteStartElement("Configuration")
            m_XmlWriter.WriteAttributeString("version", Version)

            WritePoints()
            WriteEnumerations()
            WriteAdditionalInformation()

            m_XmlWriter.WriteEndElement()
            m_XmlWriter.WriteEndDocument()

            m_XmlWriter.Close()

            Return sb.ToString()
        End Function

        Private Sub WritePoints()
            Writer.WriteStartElement("Points")
            ' SI is written for a metric project, and US for any other measurement system.
            Writer.WriteAttributeString("measurement", IIf(Project.MeasurementSystem = MeasurementSystem.Metric, "SI", "US"))

            For Each resource As ResourceUsageInfo In Resources
                ' A point that fails ValidatePoint is skipped entirely, so none of its
                ' enumerations are collected either.
                If ValidatePoint(resource) Then
                    WritePoint(resource)
                End If
            Next

            Writer.WriteEndElement()
        End Sub

        Protected Overridable Function ValidatePoint(ByVal resource As ResourceUsageInfo) As Boolean
            Return True
        End Function

        Protected Overridable Sub WritePoint(resource As ResourceUsageInfo)
            ' Children come in this order: Name, optional Description, Index, subclass content and
            ' Format. The two attributes come first because attributes must be written before any
            ' child element.
            Writer.WriteStartElement("Point")

            Writer.WriteAttributeString("typeId", GetResourceTypeId(resource))
            ' Spaces are stripped from the display name, so a name like "Analog Input" is written
            ' as "AnalogInput".
            Writer.WriteAttributeString("type", ResourceManager.GetResourceDisplayName(resource.GetType()).Replace(" ", ""))

            ' Name
            Writer.WriteElementString("Name", GetResourceName(resource))

            If Not String.IsNullOrEmpty(resource.Description) Then
                Writer.WriteElementString("Description", resource.Description)
            End If

            ' Index
            WriteResourceIndex(resource)

            ' Specific content
            InternalWritePoint(resource)

            ' Format
            WriteResourceFormat(resource.ResourceFormat)

            Writer.WriteEndElement()
        End Sub

        Protected Overridable Sub WriteResourceIndex(resource As ResourceUsageInfo)
            ' This turns the displayed index into a position counted from StartIndex. A displayed
            ' index of 1 is written as 0 with the default StartIndex, or as 1 if a subclass
            ' returns 1.
            Writer.WriteElementString("Index", resource.GetIndexToDisplay() - 1 + StartIndex)
        End Sub

        Protected Overridable Sub InternalWritePoint(ByVal resource As ResourceUsageInfo)

        End Sub

        Protected Sub WriteResourceFormat(ByVal format As PortFormat)
            If Not format Is Nothing Then
                m_XmlWriter.WriteStartElement("Format")
                ' The first matching case wins. A DrfFormat whose Format is Nothing, or a format
                ' type not listed here, leaves an empty Format element.
                Select Case True
                    Case TypeOf format Is EnumFormat
                        WriteEnumerationFormat(DirectCast(format, EnumFormat))
                    Case TypeOf format Is ConstantTextFormat
                        WriteConstantTextFormat(DirectCast(format, ConstantTextFormat))
                    Case TypeOf format Is DrfFormat AndAlso Not DirectCast(format, DrfFormat).Format Is Nothing
                        WriteDrfFormat(DirectCast(format, DrfFormat))
                    Case TypeOf format Is BooleanFormat
                        WriteBooleanFormat(DirectCast(format, BooleanFormat))
                    Case TypeOf format Is EngineeringUnitsFormat
                        WriteEngineeringUnitsFormat(DirectCast(format, EngineeringUnitsFormat))
                End Select

                m_XmlWriter.WriteEndElement()
            End If
        End Sub

        Protected Overridable Sub WriteEnumerationFormat(resourceFormat As EnumFormat)
            WriteEnumerationFormat(resourceFormat, String.Empty, String.Empty)
        End Sub

        Protected Sub WriteEnumerationFormat(resourceFormat As EnumFormat, ByVal minValue As String, ByVal maxValue As String)
            resourceFormat.GetEnumerationManager(Project)
            Dim enumeration As Enumeration = resourceFormat.GetEnumeration(Project)
            If Not enumeration Is Nothing Then
                WriteEnumerationFormat(enumeration, minValue, maxValue)
            End If
        End Sub

        Protected Sub WriteEnumerationFormat(ByVal enumeration As Enumeration, ByVal minValue As String, ByVal maxValue As String)
            ' This check runs before anything is written, so an enumeration shared by several
            ' points has its members collected only for the first one.
            Dim enumerationAdded As Boolean = Not IsEnumerationExists(enumeration.Name)

            m_XmlWriter.WriteAttributeString("typeId", 3)
            m_XmlWriter.WriteAttributeString("type", "Enumeration")
            m_XmlWriter.WriteStartElement("Value")
            ' The min and max attributes appear only when the caller passes non-empty strings, and
            ' the default overload never does.
            If Not String.IsNullOrEmpty(minValue) Then
                ' Output min value
                m_XmlWriter.WriteAttributeString("min", minValue.ToString())
            End If
            If Not String.IsNullOrEmpty(maxValue) Then
                ' Output max value
                m_XmlWriter.WriteAttributeString("max", maxValue.ToString())
            End If
            ' Only the enumeration's name goes into the point, and its members are listed later
            ' under Enumerations.
            m_XmlWriter.WriteValue(enumeration.Name)
            m_XmlWriter.WriteEndElement()

            If enumerationAdded Then
                AddEnumeration(enumeration)
            End If
        End Sub

        Protected Overridable Sub WriteConstantTextFormat(ByVal resourceFormat As ConstantTextFormat)
            m_XmlWriter.WriteAttributeString("typeId", 4)
            m_XmlWriter.WriteAttributeString("type", "Text")
            m_XmlWriter.WriteElementString("Value", resourceFormat.Text)
        End Sub

        Protected Overridable Sub WriteDrfFormat(resourceFormat As DrfFormat)
            Dim drfFormat As TypeFormatInfo = resourceFormat.Format.Clone()

            m_XmlWriter.WriteAttributeString("typeId", 6)
            m_XmlWriter.WriteAttributeString("type", "Numeric")
            ' With AutoSelect, the format is switched to the default for the project's measurement
            ' system before its unit is looked up.
            If resourceFormat.AutoSelect Then
                If Project.MeasurementSystem = MeasurementSystem.Metric Then
                    drfFormat.ChangeToDefaultSI()
                Else
                    drfFormat.ChangeToDefaultUS()
                End If
            End If

            ' Select the type format to write
            Dim unit As Unit
            ' Conversion info, when present, selects the unit through the LON mapping by language
            ' index, scope and program id. Otherwise the root node must implement
            ' IPropertyWithUnits, or DirectCast throws InvalidCastException.
            If Not drfFormat.ConversionInfo Is Nothing Then
                unit = LonUnitMappingManager.GetUnit(DirectCast(drfFormat.ConversionInfo, FormatConversionInfo).LanguageIndex,
                                                     DirectCast(drfFormat.ConversionInfo, FormatConversionInfo).LanguageScope, drfFormat.ProgramId)
            Else
                unit = DirectCast(drfFormat.TypeRootNode, IPropertyWithUnits).Units
            End If
            ' If neither lookup finds a unit, the EngineeringUnits.None unit is used, so the unit
            ' attribute is always written.
            If unit Is Nothing Then
                unit = UnitsManager.GetUnit(EngineeringUnits.None)
            End If
            m_XmlWriter.WriteStartElement("Value")
            m_XmlWriter.WriteAttributeString("unit", unit.Id)
            m_XmlWriter.WriteEndElement()
        End Sub

        Protected Overridable Sub WriteBooleanFormat(ByVal resourceFormat As BooleanFormat)
            m_XmlWriter.WriteAttributeString("typeId", 5)
            m_XmlWriter.WriteAttributeString("type", "Boolean")
            ' For example, the texts "On" and "Off" are written as "On;Off".
            m_XmlWriter.WriteElementString("Value", resourceFormat.TrueText + ";" + resourceFormat.FalseText)
        End Sub

        Protected Overridable Sub WriteEnumerations()
            m_XmlWriter.WriteStartElement("Enumerations")

            For Each enumeration As KeyValuePair(Of String, List(Of KeyValuePair(Of String, String))) In m_Enumerations
                Dim keys = New List(Of String)()
                Dim values = New List(Of String)()

                ' Keys and values are split into two lists in the same order, so the positions
                ' still match. For example, members 0/Off and 1/On give NumericValues "0;1" and
                ' TextValues "Off;On".
                For Each pair As KeyValuePair(Of String, String) In enumeration.Value
                    keys.Add(pair.Key)
                    values.Add(pair.Value)
                Next

                m_XmlWriter.WriteStartElement("Enumeration")
                m_XmlWriter.WriteAttributeString("name", enumeration.Key)
                m_XmlWriter.WriteElementString("NumericValues", String.Join(";", keys.ToArray()))
                m_XmlWriter.WriteElementString("TextValues", String.Join(";", values.ToArray()))
                m_XmlWriter.WriteEndElement()
            Next

            m_XmlWriter.WriteEndElement()
        End Sub

        Protected Overridable Sub WriteEngineeringUnitsFormat(ByVal resourceFormat As EngineeringUnitsFormat)
            m_XmlWriter.WriteAttributeString("typeId", 6)
            m_XmlWriter.WriteAttributeString("type", "Numeric")
            m_XmlWriter.WriteStartElement("Value")
            ' Without units, the EngineeringUnits.None value is written directly instead of a unit
            ' Id.
            If resourceFormat.Units Is Nothing Then
                m_XmlWriter.WriteAttributeString("unit", EngineeringUnits.None)
            Else
                m_XmlWriter.WriteAttributeString("unit", resourceFormat.Units.Id)
            End If
            m_XmlWriter.WriteEndElement()
        End Sub

        Protected Overridable Sub WriteAdditionalInformation()

        End Sub

        Protected Overridable Function GetResourceName(ByVal resource As ResourceUsageInfo) As String
            ' A resource with no name yields an empty Name element, not a missing one.
            Dim name As String = String.Empty
            If resource.Name IsNot Nothing Then
                name = resource.Name

                name = RemoveInvalidNameChars(name)
            End If
            Return name
        End Function

        Protected Function RemoveInvalidNameChars(ByVal invalidName As String) As String
            Dim cleanName = invalidName
            Dim invalidNameChars = DataObjectServer.GetInvalidNameChars()

            ' Every occurrence of each invalid character is removed, not replaced. If '/' were one
            ' of them, "A/B" would become "AB".
            For Each invalidNameChar As Char In invalidNameChars
                cleanName = cleanName.Replace(invalidNameChar, "")
            Next

            Return cleanName
        End Function

        Protected Function IsEnumerationExists(ByVal name As String) As Boolean
            Return m_Enumerations.ContainsKey(name)
        End Function

        ''' <summary>
        ''' The list is created on first use. Repeated keys are appended as separate pairs, not
        ''' merged.
        ''' </summary>
        Protected Sub AddToEnumeration(name As String, key As String, value As String)
            If Not IsEnumerationExists(name) Then
                m_Enumerations.Add(name, New List(Of KeyValuePair(Of String, String))())
            End If

            m_Enumerations(name).Add(New KeyValuePair(Of String, String)(key, value))
        End Sub
        Protected Sub AddEnumeration(enumeration As Enumeration)
            For Each member In enumeration.Members
                ' Only fixed-value members contribute, and any other member kind is left out of
                ' the output.
                If TypeOf member Is FixedValueEnumerationMember Then
                    Dim valueMember = DirectCast(member, FixedValueEnumerationMember)
                    ' The invariant culture keeps the decimal point, so 1.5 is written as "1.5" on
                    ' any machine and not as "1,5".
                    AddToEnumeration(enumeration.Name, valueMember.NumericValue.ToString(CultureInfo.InvariantCulture), valueMember.TextValue)
                End If
            Next
        End Sub
    End Class
End Namespace
