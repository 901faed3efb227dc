' Keeps a shared table of profile objects keyed by integer ID, filled lazily from an XML document
' embedded in the assembly. Every lookup goes through the LonMarkProfiles property, which loads
' the table on first use, so no separate initialisation call is needed. Lookups by ID return
' Nothing for unknown IDs; the lookup by display name returns -1.
Imports Braretix.Gpl.Info

Namespace Platforms.ShortStack.LonMarkProfile

    Public NotInheritable Class ShortStackLonMarkProfileTemplateManager
        Private Const TemplateFileName As String = "ShortStackLonMarkProfileTemplates.xml"

        Private Shared m_LonMarkProfiles As New Dictionary(Of Integer, ShortStackLonMarkProfileObject)
        Public Shared ReadOnly Property LonMarkProfiles As Dictionary(Of Integer, ShortStackLonMarkProfileObject)
            Get
                ' An empty table means not yet loaded. If the resource holds no Profile elements,
                ' each access attempts the load again.
                If m_LonMarkProfiles.Count = 0 Then
                    ' Load profile object from resource loader
                    ' If error, exception is thrown
                    LoadProfiles(TemplateFileName)
                End If

                Return m_LonMarkProfiles
            End Get
        End Property

        Private Shared Sub LoadProfiles(ByVal profileTemplatesName As String)
            If m_LonMarkProfiles.Count > 0 Then
                Return
            End If

            Dim xmlContent As String
            ' The resource name is the namespace of the Project type, a dot, then the file name.
            Using input As IO.Stream = Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(String.Format("{0}.{1}", GetType(Project).Namespace, profileTemplatesName))
                Dim buf = New Byte((input.Length) - 1) {}
                input.Read(buf, 0, buf.Length)
                ' The bytes are decoded as ASCII, so any non-ASCII byte in the file becomes a
                ' question mark before XML parsing.
                xmlContent = System.Text.ASCIIEncoding.ASCII.GetString(buf)
            End Using

            Dim doc As New Xml.XmlDocument
            doc.LoadXml(xmlContent)

            Dim root As Xml.XmlElement = doc.SelectSingleNode("Profiles")

            For Each node As Xml.XmlElement In doc.SelectNodes("Profiles/Profile")
                Dim profile As New ShortStackLonMarkProfileObject(node)
                ' Dictionary.Add throws on a repeated key, so two Profile elements with the same
                ' ID abort the load.
                m_LonMarkProfiles.Add(profile.ID, profile)
            Next
        End Sub


        Public Shared Function GetLonMarkProfileObject(value As Object) As ShortStackLonMarkProfileObject
            Dim profileId As Integer
            If Not Integer.TryParse(value, profileId) Then
                Return Nothing
            End If

            If Not LonMarkProfiles.ContainsKey(profileId) Then
                Return Nothing
            End If

            Return LonMarkProfiles(profileId)
        End Function

        Public Shared Function GetLonMarkProfileObjects(values() As String) As List(Of ShortStackLonMarkProfileObject)
            Dim profileObjects As New List(Of ShortStackLonMarkProfileObject)
            If values Is Nothing OrElse values.Length <= 0 Then
                Return profileObjects
            End If

            For Each v In values
                ' Each string is converted to Integer here. An ID with no profile still adds
                ' Nothing, so the list has one entry per input value.
                Dim profileId As Integer = v
                profileObjects.Add(GetLonMarkProfileObject(profileId))
            Next

            Return profileObjects
        End Function

        Public Shared Function GetLonMarkProfileObjectID(name As String) As Integer
            ' -1 means no match. The first profile whose DisplayName equals name, ignoring case,
            ' wins.
            Dim id As Integer = -1
            For Each lmo In LonMarkProfiles.Values
                If lmo.DisplayName.Equals(name, StringComparison.InvariantCultureIgnoreCase) Then
                    id = lmo.ID
                    Exit For
                End If
            Next
            Return id
        End Function


    End Class
End Namespace
