' Turns a decoded XIF device interface into an XML DeviceTemplate document, either written to a
' file by Build or returned as a string by BuildXml. Both entry points set the shared decoder and
' writer fields, optionally precompute Niagara AX slot names for the configuration properties,
' then call WriteTemplate. WriteTemplate walks the LonMark objects with their network variables
' and configuration properties, then the configuration-property network variables, then the
' message tags; each level opens an element, writes attributes and recurses into its children.
' Slot names must exist before writing starts, because WriteConfigurationProperty looks them up by
' property.
Imports System.IO
Imports System.Text
Imports System.Xml

Imports Braretix.Network.Data.Lon.Drf

Namespace Lon.Xif

  ' Classe utilitaire java qui permet de créer le XML du template.
  Public Class XmlTemplateBuilder

#Region "Private fields"

    Private m_XifFileName As String
    Private m_OutputFileName As String

    ''' <summary>
    ''' When True, both build paths fill m_ConfigurationPropertySlotNames first, and every NV and CP
    ''' element gains an axName attribute.
    ''' </summary>
    Private m_WriteAXSlotNames As Boolean

    ''' <summary>
    ''' Decoded device interface read by every Write method; each build sets it anew before writing.
    ''' </summary>
    Private m_XifDecoder As XifFile
    ''' <summary>
    ''' Writer that all Write methods append to; each build replaces it and closes it once the
    ''' document ends.
    ''' </summary>
    Private m_OutputWriter As XmlWriter

    ''' <summary>
    ''' Maps each configuration property to its raw slot name, which may still hold the ¤ marker;
    ''' GetValidNiagaraAXSlotName turns that marker into an underscore when the name is written.
    ''' </summary>
    Private m_ConfigurationPropertySlotNames As Dictionary(Of ConfigurationProperty, String)

#End Region

#Region "Public properties"

    Public ReadOnly Property XifFileName As String
      Get
        Return Me.m_XifFileName
      End Get
    End Property

    Public Property OutputFileName As String
      Get
        Return Me.m_OutputFileName
      End Get
      Set(ByVal value As String)
        Me.m_OutputFileName = value
      End Set
    End Property

    Public Property WriteAXSlotNames As Boolean
      Get
        Return m_WriteAXSlotNames
      End Get
      Set(ByVal value As Boolean)
        m_WriteAXSlotNames = value
      End Set
    End Property

#End Region

#Region "Constructor"

    Public Sub New(ByVal xifFileName As String, ByVal outputFileName As String)
      Me.m_XifFileName = xifFileName
      Me.m_OutputFileName = outputFileName
    End Sub

    ''' <summary>
    ''' Leaves both file names unset, which suits BuildXml because it takes its input directly,
    ''' whereas Build reads both names.
    ''' </summary>
    Public Sub New()
      ' Do nothing here
    End Sub

#End Region

#Region "Public methods"

    ' Cette méthode construis le fichier XML basé sur le XIF.
    Public Sub Build()
      ' Build decodes the file named by m_XifFileName and writes to m_OutputFileName, so both must
      ' be set beforehand.
      Me.m_XifDecoder = New XifFile(Me.m_XifFileName)
      Me.m_OutputWriter = New XmlTextWriter(Me.m_OutputFileName, Encoding.UTF8)
      Try
        ' A fresh map on each run, because Dictionary.Add throws on a key already present from an
        ' earlier build.
        Me.m_ConfigurationPropertySlotNames = New Dictionary(Of ConfigurationProperty, String)()

        ' Slot names must be generated before WriteTemplate, since WriteConfigurationProperty
        ' reads them through the dictionary indexer.
        If WriteAXSlotNames Then
          GenerateAXConfigurationPropertySlotNames()
        End If

        ' Indented formatting is set through the concrete XmlTextWriter type, since XmlWriter does
        ' not expose that property.
        CType(Me.m_OutputWriter, XmlTextWriter).Formatting = Formatting.Indented
        Me.m_OutputWriter.WriteStartDocument()
        WriteTemplate()
        Me.m_OutputWriter.WriteEndDocument()
      Finally
        ' Closing in Finally flushes and releases the output file even when writing throws.
        Me.m_OutputWriter.Close()
      End Try
    End Sub

    ''' <summary>
    ''' Wraps the argument in a XifFile and reuses the overload that takes a decoded file.
    ''' </summary>
    Public Function BuildXml(ByVal xif As String) As String
      Return BuildXml(New XifFile(xif, True))
    End Function

    ''' <summary>
    ''' Leaves the file name fields untouched; only the decoder, writer and slot-name map are
    ''' replaced.
    ''' </summary>
    Public Function BuildXml(ByVal f As XifFile) As String
      Me.m_XifDecoder = f
      Dim xmlText As String

      ' UTF8Encoding(False) writes no byte-order mark, so the returned string starts with the XML
      ' declaration instead of an invisible BOM character.
      Dim utf8 As New UTF8Encoding(False)
      Dim settings As New System.Xml.XmlWriterSettings()
      settings.OmitXmlDeclaration = False
      settings.Encoding = utf8
      ' Indents by one space and replaces line breaks with the platform newline.
      settings.IndentChars = " "
      settings.NewLineChars = Environment.NewLine
      settings.NewLineHandling = NewLineHandling.Replace
      settings.Indent = True

      Using ms As New MemoryStream
        Me.m_OutputWriter = XmlWriter.Create(ms, settings)

        ' Unlike Build, the map is recreated only when slot names are wanted.
        If WriteAXSlotNames Then
          Me.m_ConfigurationPropertySlotNames = New Dictionary(Of ConfigurationProperty, String)()
          GenerateAXConfigurationPropertySlotNames()
        End If

        Me.m_OutputWriter.WriteStartDocument()
        WriteTemplate()
        Me.m_OutputWriter.WriteEndDocument()
        ' Close must come before ToArray: the writer buffers its output, and reading the stream
        ' earlier would lose the end of the document.
        Me.m_OutputWriter.Close()
        xmlText = utf8.GetString(ms.ToArray())
      End Using

      Return xmlText
    End Function

    ' Ecris le fichier XML original.
    Private Sub WriteTemplate()
      ' Children of the root follow a fixed order: LMOS, then an NVS of configuration-property
      ' variables, then TAGS.
      Me.m_OutputWriter.WriteStartElement("DeviceTemplate")
      Me.m_OutputWriter.WriteAttributeString("programId", Me.m_XifDecoder.ProgramId.ToString(FileScope.ManufacturerDeviceClassSubclassAndModel, True))
      If Me.m_XifDecoder.ApplicationType = 6 Then
        Me.m_OutputWriter.WriteAttributeString("hosted", "true")
      End If
      Me.m_OutputWriter.WriteAttributeString("aliasCount", Me.m_XifDecoder.NetworkVariableAliasTableEntriesNumber)
      Me.m_OutputWriter.WriteAttributeString("aliasOffset", Me.m_XifDecoder.NetworkVariables.Count)
      Me.m_OutputWriter.WriteAttributeString("guidelines", Me.m_XifDecoder.GuidelinesVersion.ToString())
      Me.m_OutputWriter.WriteAttributeString("creationDate", Me.m_XifDecoder.CreationDate.ToString("yyyy-MM-dd HH:mm:ss"))
      ' Retire le premier caractere qui contient un &.
      Me.m_OutputWriter.WriteAttributeString("selfDoc", Me.m_XifDecoder.GetLonMarkObjectDefinition(False).TrimStart("&"c))
      WriteLonMarkObjects()
      ' The top-level NVS holds only variables that are configuration properties; other variables
      ' are written only where an LMO lists them.
      Dim nvcps As New List(Of NetworkVariable)()
      For Each nv As NetworkVariable In Me.m_XifDecoder.NetworkVariables
        If nv.IsConfigurationProperty Then
          nvcps.Add(nv)
        End If
      Next
      WriteNetworkVariables(nvcps)
      WriteMessageTags()
      Me.m_OutputWriter.WriteEndElement()
    End Sub

    ' Ecris les LONMARKOBJECTS.
    Private Sub WriteLonMarkObjects()
      Me.m_OutputWriter.WriteStartElement("LMOS")
      For Each lmo As LonMarkObject In Me.m_XifDecoder.LonMarkObjects
        WriteLonMarkObject(lmo)
      Next
      Me.m_OutputWriter.WriteEndElement()
    End Sub

    ' Ecris un LONMARKOBJECT.
    Private Sub WriteLonMarkObject(ByVal lmo As LonMarkObject)
      Me.m_OutputWriter.WriteStartElement("LMO")
      Me.m_OutputWriter.WriteAttributeString("name", lmo.Name)
      Me.m_OutputWriter.WriteAttributeString("index", lmo.Index)
      Me.m_OutputWriter.WriteAttributeString("typeIndex", lmo.TypeIndex)
      ' Each LMO nests its own NVS and CPS, so the same property can appear here and also under a
      ' network variable.
      WriteNetworkVariables(lmo.NetworkVariables)
      WriteConfigurationProperties(lmo.ConfigurationProperties)
      Me.m_OutputWriter.WriteEndElement()
    End Sub

    ' Ecris les NETWORKVARIABLES.
    Private Sub WriteNetworkVariables(ByVal nvs As IEnumerable(Of NetworkVariable))
      Me.m_OutputWriter.WriteStartElement("NVS")
      For Each nv As NetworkVariable In nvs
        WriteNetworkVariable(nv)
      Next
      Me.m_OutputWriter.WriteEndElement()
    End Sub

    ' Ecris une NETWORKVARIABLE.
    Private Sub WriteNetworkVariable(ByVal nv As NetworkVariable)
      Me.m_OutputWriter.WriteStartElement("NV")
      Me.m_OutputWriter.WriteAttributeString("name", nv.ProgrammaticName)
      ' axName is derived from the variable's Name, not its ProgrammaticName, and the case of its
      ' first letter is kept.
      WriteAttributeIf(Me.WriteAXSlotNames, "axName", GetValidNiagaraAXSlotName(nv.Name, False))
      WriteAttributeIf(Not String.IsNullOrEmpty(nv.DisplayName), "displayName", nv.DisplayName)
      If nv.IsConfigurationProperty Then
        Me.m_OutputWriter.WriteAttributeString("cpName", nv.ConfigurationProperty.Name)
        Me.m_OutputWriter.WriteAttributeString("isNci", "true")
        ' lmoIndex is written only when the property's parent is a LonMark object.
        If nv.ConfigurationProperty IsNot Nothing AndAlso TypeOf nv.ConfigurationProperty.Parent Is LonMarkObject Then
          Me.m_OutputWriter.WriteAttributeString("lmoIndex", CType(nv.ConfigurationProperty.Parent, LonMarkObject).Index)
        End If
      End If
      Me.m_OutputWriter.WriteAttributeString("index", nv.Index)
      WriteAttributeIf(nv.ChangeableType, "changeableType", "true")
      Me.m_OutputWriter.WriteAttributeString("direction", nv.Direction.ToString().ToLower())
      ' Flags are written in uppercase hexadecimal, so 26 becomes "1A".
      Me.m_OutputWriter.WriteAttributeString("flags", Convert.ToString(nv.Flags, 16).ToUpper())
      WriteAttributeIf(nv.Synchronized, "synchronized", "true")

      ' Type info comes from the profile when possible; otherwise it is rebuilt from the raw value
      ' of an SCPTnvType property.
      Dim typeInfo As TypeFormatInfo = nv.GetTypeFromProfile()
      If typeInfo Is Nothing Then
        For Each x As ConfigurationProperty In nv.ConfigurationProperties
          If x.Name.Equals("SCPTnvType", StringComparison.InvariantCultureIgnoreCase) Then
            Dim tpe = x.RawValue
            ' Values shorter than 38 characters are left-padded with twenty zeros before slicing:
            ' characters 0–15 give the program id, 16–17 a decimal scope, and 18–21 a hex type
            ' index, so "0025" gives index 37.
            If tpe.Length < 38 Then
              tpe = "00000000000000000000" + tpe
            End If
            Dim pid As String = tpe.Substring(0, 16)
            Dim scope As Integer = CType(tpe.Substring(16, 2), Integer)
            Dim index As Integer = Convert.ToInt32(tpe.Substring(18, 4), 16)
            typeInfo = New TypeFormatInfo(index, CType(scope, FileScope), New ProgramIdInfo(pid), TypeTreeSource.NetworkVariable)
            ' Only the first matching SCPTnvType property is used.
            Exit For
          End If
        Next
      End If
      If typeInfo IsNot Nothing Then
        Me.m_OutputWriter.WriteAttributeString("typeIndex", typeInfo.TypeRootNode.NodeInfo.TypeIndex)
        Me.m_OutputWriter.WriteAttributeString("fullTypeName", typeInfo.ToString())
        ' Scope and program id are written only for non-standard scopes.
        WriteAttributeIf(typeInfo.Scope <> FileScope.Standard, "typeScope", typeInfo.Scope)
        WriteAttributeIf(typeInfo.Scope <> FileScope.Standard, "typeProgramId", typeInfo.ProgramId.ToString(typeInfo.Scope, False))
      End If

      If nv.IsConfigurationProperty Then
        ' The cp prefix is needed because this element already holds typeIndex and fullTypeName,
        ' and attribute names must be unique within an element.
        Me.m_OutputWriter.WriteAttributeString("cpFlags", Convert.ToString(nv.ConfigurationProperty.Flags, 16).ToUpper())
        Dim cpTypeInfo As TypeFormatInfo = nv.ConfigurationProperty.GetTypeFromProfile()
        If cpTypeInfo IsNot Nothing Then
          Me.m_OutputWriter.WriteAttributeString("cpTypeIndex", cpTypeInfo.TypeRootNode.NodeInfo.TypeIndex)
          Me.m_OutputWriter.WriteAttributeString("cpFullTypeName", cpTypeInfo.ToString())
          WriteAttributeIf(cpTypeInfo.Scope <> FileScope.Standard, "cpTypeScope", cpTypeInfo.Scope)
          WriteAttributeIf(cpTypeInfo.Scope <> FileScope.Standard, "cpTypeProgramId", cpTypeInfo.ProgramId.ToString(cpTypeInfo.Scope, False))
          ' For a CP variable, the default value is written only when the CP type resolved.
          Me.m_OutputWriter.WriteAttributeString("defaultValue", GetDefaultValue(nv.ConfigurationProperty.RawValue))
        End If
      End If

      Me.m_OutputWriter.WriteAttributeString("length", nv.Length)
      Me.m_OutputWriter.WriteAttributeString("maxLength", nv.MaxLength)
      ' memberNumber applies to ordinary variables only: the prefix is '#' when
      ' manufacturer-assigned and '|' otherwise, so member 5 becomes "#5" or "|5".
      If Not nv.IsConfigurationProperty Then
        If nv.ManufacturerAssigned Then
          Me.m_OutputWriter.WriteAttributeString("memberNumber", "#" & nv.LonMarkMemberNumber)
        Else
          Me.m_OutputWriter.WriteAttributeString("memberNumber", "|" & nv.LonMarkMemberNumber)
        End If
      End If
      ' An empty CPS is omitted here, whereas under an LMO the CPS element is always written.
      If nv.ConfigurationProperties.Count > 0 Then
        WriteConfigurationProperties(nv.ConfigurationProperties)
      End If
      Me.m_OutputWriter.WriteEndElement()
    End Sub

    ' Ecris les CONFIGURATIONPROPERTIES.
    Private Sub WriteConfigurationProperties(ByVal cps As IEnumerable(Of ConfigurationProperty))
      Me.m_OutputWriter.WriteStartElement("CPS")
      For Each cp As ConfigurationProperty In cps
        WriteConfigurationProperty(cp)
      Next
      Me.m_OutputWriter.WriteEndElement()
    End Sub

    ' Ecris une CONFIGURATIONPROPERTY.
    Private Sub WriteConfigurationProperty(ByVal cp As ConfigurationProperty)
      Me.m_OutputWriter.WriteStartElement("CP")
      Me.m_OutputWriter.WriteAttributeString("name", cp.Name)
      If WriteAXSlotNames Then
        ' The indexer requires cp to be a key, that is, reached through an LMO's variables or its
        ' own properties during generation; the stored name is normalised again, which turns ¤
        ' into _.
        Me.m_OutputWriter.WriteAttributeString("axName", GetValidNiagaraAXSlotName(m_ConfigurationPropertySlotNames(cp), True))
      End If
      WriteAttributeIf(cp.Dimension <> 1, "dimension", cp.Dimension)
      Me.m_OutputWriter.WriteAttributeString("offset", cp.Offset)
      Me.m_OutputWriter.WriteAttributeString("absoluteIndex", cp.Index)
      Me.m_OutputWriter.WriteAttributeString("fileIndex", cp.FileIndex)
      ' isNci marks properties stored in the Nci file index.
      WriteAttributeIf(cp.FileIndex = ConfigurationPropertyFileIndex.Nci, "isNci", "true")
      Me.m_OutputWriter.WriteAttributeString("flags", Convert.ToString(cp.Flags, 16).ToUpper())
      Dim typeInfo As TypeFormatInfo = cp.GetTypeFromProfile()
      If typeInfo IsNot Nothing Then
        Me.m_OutputWriter.WriteAttributeString("typeIndex", typeInfo.TypeRootNode.NodeInfo.TypeIndex)
        Me.m_OutputWriter.WriteAttributeString("fullTypeName", typeInfo.ToString())
        WriteAttributeIf(typeInfo.Scope <> FileScope.Standard, "typeScope", typeInfo.Scope)
        WriteAttributeIf(typeInfo.Scope <> FileScope.Standard, "typeProgramId", typeInfo.ProgramId.ToString(typeInfo.Scope, False))
      End If
      WriteAttributeIf(cp.Inherited, "inherited", "true")
      Me.m_OutputWriter.WriteAttributeString("length", cp.Length)
      ' Unlike the NV path, a CP's default value depends only on a non-empty raw value, not on its
      ' type resolving.
      If Not String.IsNullOrEmpty(cp.RawValue) Then
        Me.m_OutputWriter.WriteAttributeString("defaultValue", GetDefaultValue(cp.RawValue))
      End If
      Me.m_OutputWriter.WriteEndElement()
    End Sub

    Private Function GetDefaultValue(ByVal value As String) As String
      ' Appending '@' protects trailing zeros: Trim('0') can then strip only leading zeros, and
      ' the '@' is removed afterwards. "00A500" gives "A500", while an empty or all-zero value
      ' gives "" and falls back to "0".
      Dim result As String = (value + "@").Trim("0"c).Trim("@"c)
      If Not String.IsNullOrEmpty(result) Then
        Return result
      Else
        Return "0"
      End If
    End Function

    ' Ecris les MESSAGETAGS.
    Private Sub WriteMessageTags()
      Me.m_OutputWriter.WriteStartElement("TAGS")
      For Each tag As MessageTag In Me.m_XifDecoder.MessageTags
        WriteMessageTag(tag)
      Next
      Me.m_OutputWriter.WriteEndElement()
    End Sub

    ' Ecris un MESSAGETAG.
    Private Sub WriteMessageTag(ByVal tag As MessageTag)
      ' Each tag becomes an empty TAG element that carries attributes only.
      Me.m_OutputWriter.WriteStartElement("TAG")
      Me.m_OutputWriter.WriteAttributeString("name", tag.Name)
      Me.m_OutputWriter.WriteAttributeString("index", tag.Index)
      Me.m_OutputWriter.WriteAttributeString("direction", tag.Direction.ToString().ToLower())
      WriteAttributeIf(tag.Bindable, "bindable", "true")
      Me.m_OutputWriter.WriteEndElement()
    End Sub

    ''' <summary>Cette méthode rempli m_ConfigurationPropertySlotNames.</summary>
    Private Sub GenerateAXConfigurationPropertySlotNames()
      ' Le Name des propriétés va servir de clé.
      Dim dic As New Dictionary(Of String, List(Of ConfigurationProperty))()

      ' Collecte toutes les propriétés uniques.
      Dim uniqueProperties As New List(Of ConfigurationProperty)()
      ' Properties are gathered from each LMO, first those on its network variables and then its
      ' own; Contains skips repeats, so a shared property gets only one name.
      For Each lmo As LonMarkObject In Me.m_XifDecoder.LonMarkObjects

        ' Collecte les propriétés uniques des SNVT.
        For Each nv As NetworkVariable In lmo.NetworkVariables
          For Each cp As ConfigurationProperty In nv.ConfigurationProperties
            If Not uniqueProperties.Contains(cp) Then
              uniqueProperties.Add(cp)
            End If
          Next
        Next

        ' Collecte les propriétés uniques des LMOs.
        For Each cp As ConfigurationProperty In lmo.ConfigurationProperties
          If Not uniqueProperties.Contains(cp) Then
            uniqueProperties.Add(cp)
          End If
        Next
      Next

      ' Retrie les propriétés en ordre croissant d'offset.
      uniqueProperties.Sort(AddressOf OnSortCnfigurationPropertiesByOffset)

      ' Genere les noms de propriétés basés sur les layouts.
      For Each cp As ConfigurationProperty In uniqueProperties
        Dim key As String
        ' Object-scoped properties with an FPT counterpart are keyed by that counterpart's name
        ' minus a leading "nci", so "nciMaxSendT" gives "MaxSendT"; all other properties use their
        ' own name.
        If cp.ObjectScope = ConfigPropertyObjectScope.Object AndAlso cp.FptConfigurationProperty IsNot Nothing Then
          ' Les nom de proprietes sur les LMOS ne doivent PAS inclure la manufacturierepropertyScope.. Elle sont deja dans un schema
          ' de namespace de type Device1.ObjectX
          key = cp.FptConfigurationProperty.Name
          If key.StartsWith("nci") Then
            key = key.Substring(3)
          End If
        Else
          ' Les nom de proprietes des type peuvent avoir la manufacturierepropertyScope.
          key = cp.Name
        End If
        ' Normalising before grouping makes names that differ only in removed prefixes, spaces or
        ' underscores share a key; "SCPTdelay" and "UCPTdelay" both become "Delay".
        key = GetValidNiagaraAXSlotName(key, True)

        ' Each group keeps the offset order from the sort; List.Sort is not stable, so properties
        ' with equal offsets can land in either order.
        If Not dic.ContainsKey(key) Then
          dic.Add(key, New List(Of ConfigurationProperty)())
        End If
        dic(key).Add(cp)
      Next

      ' Generate les slotName des Configurations Properties.
      For Each kvp As KeyValuePair(Of String, List(Of ConfigurationProperty)) In dic
        ' A key used only once keeps the bare name; shared keys get numbered suffixes below.
        If kvp.Value.Count > 1 Then
          Dim sameLengthAndSelection As Boolean = True
          ' Neighbours are compared pairwise, so a single differing Length or Selection anywhere
          ' in the group switches to the mixed scheme.
          For index As Integer = 1 To kvp.Value.Count - 1
            If kvp.Value(index - 1).Length <> kvp.Value(index).Length Then
              sameLengthAndSelection = False
              Exit For
            End If
            If kvp.Value(index - 1).Selection <> kvp.Value(index).Selection Then
              sameLengthAndSelection = False
              Exit For
            End If
          Next

          If sameLengthAndSelection Then
            For index As Integer = 0 To kvp.Value.Count - 1
              ' In a uniform group the suffixes are ¤0, ¤1 and so on, which are later written as
              ' Delay_0, Delay_1.
              m_ConfigurationPropertySlotNames.Add(kvp.Value(index), kvp.Key & "¤" & index)
            Next
          Else
            ' In a mixed group, slotIndex starts at 1 and rises whenever Length or Selection
            ' differs from the previous item, while subSlotIndex counts positions within the
            ' current run.
            Dim oldLength As Integer = kvp.Value(0).Length
            Dim slotIndex As Integer = 1
            Dim subSlotIndex As Integer = 0
            Dim oldRangeSelection As String = kvp.Value(0).Selection
            For index As Integer = 0 To kvp.Value.Count - 1
              Dim forceIncrement As Boolean = False
              If kvp.Value(index).Length <> oldLength Then
                slotIndex += 1
                forceIncrement = True
                subSlotIndex = 0
              Else
                If kvp.Value(index).Selection <> oldRangeSelection Then
                  slotIndex += 1
                  forceIncrement = True
                  subSlotIndex = 0
                End If
              End If

              ' Pour le dernier éléments d'un slot boucle avec une incrémentation forcé.
              If index = kvp.Value.Count - 1 AndAlso forceIncrement Then
                ' For lengths 2, 2, 4 this yields Key1¤0 and Key1¤1, and the change on the last
                ' item gives the plain name Key2.
                m_ConfigurationPropertySlotNames.Add(kvp.Value(index), kvp.Key & slotIndex)
              Else
                m_ConfigurationPropertySlotNames.Add(kvp.Value(index), kvp.Key & slotIndex & "¤" & subSlotIndex)
              End If

              ' Each item is compared with the previous one, not with the first of its run, so
              ' every change starts a new slot.
              oldLength = kvp.Value(index).Length
              oldRangeSelection = kvp.Value(index).Selection
              subSlotIndex += 1
            Next
          End If
        Else
          m_ConfigurationPropertySlotNames.Add(kvp.Value(0), kvp.Key)
        End If
      Next
    End Sub

    ''' <summary>
    ''' Underscores are stripped before ¤ becomes '_', so only generated suffixes survive as
    ''' underscores; the prefixes are removed wherever they occur, not only at the start.
    ''' </summary>
    Private Function GetValidNiagaraAXSlotName(ByVal name As String, ByVal capitalize As Boolean) As String
      name = name.Replace(" ", "") ' Enleve les espaces.
      name = name.Replace("_", "") ' Enlève les "_" qui sont normalement réservé aux suffixes des langages.
      name = name.Replace("SCPT", "").Replace("UCPT", "").Replace("SNVT", "").Replace("UNVT", "") ' Enleve les préfixes systèmes.
      name = name.Replace("¤", "_") ' Insert un suffixe.
      ' Only the first character is uppercased, so "maxSendTime" becomes "MaxSendTime".
      If capitalize Then
        Dim chars As Char() = name.ToCharArray()
        chars(0) = Char.ToUpper(chars(0))
        name = New [String](chars)
      End If

      ' Verifie qu'il n'y a aucun caractere en minuscule.
      Dim allTermInUpperCase As Boolean = True
      ' A name with no lowercase letter is lowercased whole; digits and '_' are not lowercase, so
      ' "HVAC_0" becomes "hvac_0".
      For Each currentChar As Char In name
        If [Char].IsLower(currentChar) Then
          allTermInUpperCase = False
          Exit For
        End If
      Next
      If allTermInUpperCase Then
        name = name.ToLower()
      End If
      Return name
    End Function

    Private Function OnSortCnfigurationPropertiesByOffset(ByVal cp1 As ConfigurationProperty, ByVal cp2 As ConfigurationProperty) As Integer
      ' Comparer.Default orders the offsets ascending through their IComparable implementation.
      Return Collections.Comparer.Default.Compare(cp1.Offset, cp2.Offset)
    End Function

    ''' <summary>
    ''' When the condition is False the attribute is left out entirely, so optional flags such as
    ''' synchronized are absent rather than written as "false".
    ''' </summary>
    Private Sub WriteAttributeIf(ByVal condition As Boolean, ByVal attributeName As String, ByVal value As String)
      If condition Then
        Me.m_OutputWriter.WriteAttributeString(attributeName, value)
      End If
    End Sub

#End Region

  End Class ' CLASS: XmlTemplateBuilder

End Namespace
