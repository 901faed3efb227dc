' Formats a port's numeric value as the text of a member of a project-defined enumeration,
' identified by a manager key and an enumeration key. The resolved enumeration is cached together
' with the project it came from, and changing either key drops the cache so the next format looks
' it up again. For saving, GetExtendedSerializationText writes the combined key and, when the
' enumeration resolves, its XML after a colon. SetExtendedSerializedText splits that text back,
' restores the keys and adds the enumeration to the target project's manager when it is missing.
Imports System.Xml
Imports Braretix.[Shared].Xml

Namespace Shapes.Blocks
    Public Class EnumFormat
        Inherits PortFormat

#Region "Members"

        Private m_EnumerationKey As String
        Private m_ManagerKey As String
        ''' <summary>
        ''' Cache of the enumeration last resolved through GetEnumeration; Nothing means the next
        ''' format must look it up again.
        ''' </summary>
        Private m_Enumeration As CustomEnumerations.Enumeration
        ''' <summary>
        ''' The project the cache belongs to. It is compared by reference, so formatting for another
        ''' project forces a new lookup.
        ''' </summary>
        Private m_EnumerationProject As Project

#End Region

#Region "Properties"

        ''' <summary>
        ''' Gets or sets the EnumerationKey
        ''' </summary>
        Public Property EnumerationKey() As String
            Set(ByVal value As String)
                m_EnumerationKey = value
                ' Clearing the cache makes the next GetFormattedText resolve the enumeration under
                ' the new key.
                m_Enumeration = Nothing
            End Set
            Get
                Return m_EnumerationKey
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the ManagerKey
        ''' </summary>
        Public Property ManagerKey() As String
            Set(ByVal value As String)
                m_ManagerKey = value
                m_Enumeration = Nothing
            End Set
            Get
                Return m_ManagerKey
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the LookupMethod
        ''' </summary>
        Public Property LookupMethod() As CustomEnumerations.EnumLookupMethod

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="EnumFormat"/> class with no properties set
        ''' </summary>
        Public Sub New()
            LookupMethod = CustomEnumerations.EnumLookupMethod.ByMemberValue
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="EnumFormat"/> class with sets the enumeration's identifiers
        ''' </summary>
        Public Sub New(ByVal managerKey As String, ByVal enumerationKey As String)
            LookupMethod = CustomEnumerations.EnumLookupMethod.ByMemberValue
            m_EnumerationKey = enumerationKey
            m_ManagerKey = managerKey
        End Sub

#End Region

        ''' <summary>
        ''' Gets the formatted text for the port's value.
        ''' </summary>
        ''' <param name="value">The value</param>
        ''' <param name="project">The project where the enumeration exists</param>
        ''' <param name="precision">The number of significant digits to display in the text</param>
        ''' <returns>A <see cref="string"/> representing the value given the format and measurement system.</returns>
        Public Overrides Function GetFormattedText(ByVal value As Single, ByVal project As Project, ByVal precision As Integer, ByVal insertPlaceHolder As Boolean) As String
            If project Is Nothing Then
                Return GetFormattedSingle(value, precision, insertPlaceHolder)
            End If
            ' Looks up again when nothing is cached or the project differs. If the lookup finds
            ' nothing, the cache stays Nothing and every later call repeats the lookup.
            If m_Enumeration Is Nothing OrElse m_EnumerationProject IsNot project Then
                m_Enumeration = GetEnumeration(project)
                m_EnumerationProject = project
            End If
            If m_Enumeration Is Nothing Then
                Return GetFormattedSingle(value, precision, insertPlaceHolder)
            Else
                Dim member As CustomEnumerations.IEnumerationMember = m_Enumeration.GetMemberFromNumericValue(value, Me.LookupMethod)
                If member Is Nothing Then
                    Return GetFormattedSingle(value, precision, insertPlaceHolder)
                Else
                    ' A matching member puts its text before the number. For example, member text
                    ' "Auto" yields "Auto (" followed by the formatted number and ")".
                    Return String.Concat(member.TextValue, " (", GetFormattedSingle(value, precision, insertPlaceHolder), ")")
                End If
            End If
        End Function

        ''' <summary>
        ''' Gets the enumeration from the project
        ''' </summary>
        ''' <param name="project">The project</param>
        Public Function GetEnumeration(ByVal project As Project) As CustomEnumerations.Enumeration
            Return CustomEnumerations.EnumerationHelper.GetEnumeration(project, m_ManagerKey, m_EnumerationKey)
        End Function

        ''' <summary>
        ''' Gets the enumeration manager from the project
        ''' </summary>
        ''' <param name="project">The project</param>
        Public Function GetEnumerationManager(ByVal project As Project) As CustomEnumerations.IEnumerationManager
            Return CustomEnumerations.EnumerationHelper.GetEnumerationManager(project, m_ManagerKey)
        End Function


        Public Overrides Function GetTextToSerialize() As String
            Return GPL.Model.CustomEnumerations.EnumerationHelper.GetEnumerationFullKey(m_ManagerKey, m_EnumerationKey)
        End Function

        Public Overrides Sub SetSerializedText(ByVal text As String)
            m_ManagerKey = GPL.Model.CustomEnumerations.EnumerationHelper.GetManagerKey(text)
            m_EnumerationKey = GPL.Model.CustomEnumerations.EnumerationHelper.GetEnumerationKey(text)
            ' Only the cache is cleared, and m_EnumerationProject is left as it is; a Nothing
            ' cache on its own already forces a lookup.
            m_Enumeration = Nothing
        End Sub

        Public Overrides Function GetExtendedSerializationText(ByVal project As Project) As String
            Dim strings As String = String.Empty

            Dim enumeration As GPL.Model.CustomEnumerations.Enumeration = GetEnumeration(project)
            If Not enumeration Is Nothing Then
                Dim settings As New XmlWriterSettings
                ' Without indentation the XML stays on one line after the colon.
                ' UTF8Encoding(False) is the UTF-8 encoding without a byte order mark.
                settings.Indent = False
                settings.Encoding = New System.Text.UTF8Encoding(False)
                strings = ":" & enumeration.GetSerializationXml(settings)
            End If

            ' Returns the combined key alone, or the combined key, a colon and the XML when the
            ' enumeration resolves in this project.
            Return GetTextToSerialize() & strings
        End Function

        Public Overrides Sub SetExtendedSerializedText(ByVal text As String, ByVal project As Project)
            Dim main As String = String.Empty
            Dim ext As String = String.Empty

            ' Splits at the first ":<?xml", ignoring case, so other colons in the key do not split
            ' it. For "K:<?xml ...", i is the index of the colon, main is "K" and ext starts at
            ' "<?xml". Text without the marker is read as keys only.
            Dim i As Integer = text.IndexOf(":<?xml", StringComparison.InvariantCultureIgnoreCase)
            If i <> -1 Then
                ext = text.Substring(i + 1)
                main = text.Substring(0, i)
            Else
                main = text
            End If

            ' Restores both keys and clears the cache before importing, so the lookups below use
            ' the saved keys.
            SetSerializedText(main)

            If ext.Length Then
                Dim manager As GPL.Model.CustomEnumerations.IEnumerationManager = GetEnumerationManager(project)
                ' Without a manager for the saved manager key, the XML is ignored and only the
                ' keys are kept.
                If manager IsNot Nothing Then

                    Dim document As New XmlDocument
                    ' LoadXml throws XmlException on malformed XML, and that exception leaves this
                    ' method.
                    document.LoadXml(ext)

                    ' Managers that generate keys match by name. An enumeration with the same name
                    ' is reused; otherwise the XML gets a fresh key from the manager before being
                    ' added. Either way m_EnumerationKey then points at the resulting key.
                    If manager.GeneratesEnumerationKeys Then
                        Dim name As String = XmlTools.GetAttributeValue("name", document.DocumentElement, String.Empty)
                        Dim enumeration As CustomEnumerations.Enumeration = manager.GetEnumerationFromName(name)
                        If enumeration Is Nothing Then
                            XmlTools.SetAttributeValue("key", document.DocumentElement, manager.GenerateEnumerationKey)
                            enumeration = New CustomEnumerations.Enumeration(document.DocumentElement, False)
                            manager.Enumerations.Add(enumeration)
                        End If
                        m_EnumerationKey = enumeration.Key
                    Else
                        ' Here the saved key decides: an existing enumeration with that key wins,
                        ' and the XML is used only when the key is unknown.
                        Dim enumeration As CustomEnumerations.Enumeration = manager.GetEnumerationFromKey(m_EnumerationKey)
                        If enumeration Is Nothing Then
                            enumeration = New CustomEnumerations.Enumeration(document.DocumentElement)
                            manager.Enumerations.Add(enumeration)
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' The two keys and the lookup method are copied. The clone gets an empty cache.
        ''' </summary>
        Public Overrides Function Clone() As PortFormat
            Dim result = New EnumFormat With {
                .EnumerationKey = Me.EnumerationKey,
                .ManagerKey = Me.ManagerKey,
                .LookupMethod = Me.LookupMethod
            }
            Return result
        End Function

        Public Overrides Function ToString() As String
            Return "Enum: " & Me.EnumerationKey
        End Function

        Public Overloads Overrides Function ToString(ByVal project As Project) As String
            ' Resolves the enumeration on each call, without reading or filling the cache.
            Dim enumItem = GetEnumeration(project)
            If enumItem Is Nothing Then
                Return "Enum: INVALID"
            Else
                Return "Enum: " & enumItem.Name
            End If
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If TypeOf obj Is EnumFormat Then
                Dim other As EnumFormat = obj
                ' Only the two keys and the lookup method are compared; cached state plays no
                ' part.
                Return other.EnumerationKey = EnumerationKey AndAlso other.ManagerKey = ManagerKey AndAlso other.LookupMethod = LookupMethod
            Else
                Return False
            End If
        End Function
    End Class
End Namespace
