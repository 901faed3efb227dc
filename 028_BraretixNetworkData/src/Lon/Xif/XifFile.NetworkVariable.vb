' Builds LonMark objects and network variables from their sections, stores the NVVAL default
' bytes, and then ties variables to objects and to the configuration properties they implement.
' Variables find their object by position in LonMarkObjects, so AddLonMarkObjects must have run
' before LinkNetworkVariables. AddNetworkVariables expands each array into one entry per element,
' all sharing the array's ConfigurationProperty, and numbers those properties in a sequence of
' their own. SetNetworkVariableRawValues later slices the NVVAL bytes across the shared
' properties, filling each property only once.
Imports System.Text.RegularExpressions
Imports Braretix.Shared
Imports Braretix.Shared.Runtime
Imports Braretix.Network.Data.Lon

Namespace Lon.Xif
    Partial Public Class XifFile

#Region "Methods"

        ''' <summary>
        ''' The Linked flag ensures that a property shared by several array members is attached only
        ''' once.
        ''' </summary>
        Private Sub LinkNetworkVariables()
            If NetworkVariables Is Nothing Then Exit Sub

            For Each networkVariable As NetworkVariable In NetworkVariables
                Try
                    If networkVariable.IsConfigurationProperty And Not networkVariable.ConfigurationProperty Is Nothing Then
                        Dim configurationProperty As ConfigurationProperty = networkVariable.ConfigurationProperty
                        If Not configurationProperty Is Nothing Then
                            If Not configurationProperty.Linked Then
                                SetConfigurationProperty(configurationProperty)
                                configurationProperty.Linked = True
                            End If
                        Else
                            Throw New InvalidXifFormatException(String.Format("NetworkVariable '{0}' (in file := {1}) cannot be defined as configProperty because the configuration definition was not given or not valid.", networkVariable.Name, Name))
                        End If
                    End If
                Catch ex As Exception
                    Throw New InvalidXifFormatException(String.Format("The cp implemented from NetworkVariable '{0}' (in file := {1}) cannot be linked. The error was:", networkVariable.Name, Name), ex)
                End Try
                ' A negative LonMarkObjectNumber means the variable belongs to no object; any
                ' other value is a position in LonMarkObjects.
                If networkVariable.LonMarkObjectNumber >= 0 Then
                    Try
                        Dim lonMarkObject As LonMarkObject = LonMarkObjects(networkVariable.LonMarkObjectNumber)
                        lonMarkObject.AddNetworkVariable(networkVariable)
                    Catch ex As Exception
                        Throw New InvalidXifFormatException(String.Format("NetworkVariable '{0}' (in file := {1}) cannot be linked to LonMarkObject (index:={2}) The error was:", networkVariable.Name, Name, networkVariable.LonMarkObjectNumber), ex)
                    End Try
                End If
            Next
        End Sub

        ''' <summary>
        ''' Expected form: an optional '&amp;major.minor' guidelines version, then '@' followed by
        ''' comma-separated objects, then optional ';' self-documentation text.
        ''' </summary>
        Private Sub AddLonMarkObjects(value As String)
            If (String.IsNullOrEmpty(value)) Then Exit Sub
            ' A line that starts with a quote continues the previous one, so the line break before
            ' it is removed. Spaces become '¤' so that a name with spaces still matches the name
            ' class [\w+¤]+, and they are restored afterwards.
            If (value.StartsWith("""")) Then value = value.Substring(1)
            value = value.Replace(Environment.NewLine & """", "")
            value = value.Replace(" ", "¤")
            Dim root As String = "^(&(?<Major>\d+)\.(?<Minor>\d+))?@(?<LonMarkObjects>\d+(.|\s)+?)(;\s*(?<SelfDocumentation>(.|\s|\n|\r)*))?$"
            Dim m As Match = Regex.Match(value, root, RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.Compiled)
            If (m.Groups("Major").Success) Then
                m_GuidelinesVersion = New Version(CInt(m.Groups("Major").Value), 0)
            End If
            ' Minor sits in the same optional group as Major, so it can only be present after
            ' Major has created the version.
            If (m.Groups("Minor").Success) Then
                m_GuidelinesVersion = New Version(m_GuidelinesVersion.Major, CInt(m.Groups("Minor").Value))
            End If
            ' The whole section is passed on, and the SelfDocumentation setter keeps only what
            ' follows the first ';'.
            Me.SelfDocumentation = value.Replace("¤", " ")

            Dim nextIndex As Integer = 0
            If m.Groups("LonMarkObjects").Success Then
                Dim objectsInline As String() = m.Groups("LonMarkObjects").Value.Replace(Environment.NewLine, "").Split(CChar(","))
                For Each objectString As String In objectsInline
                    Try
                        Dim lonMarkObject As LonMarkObject
                        Dim dimension As Integer = 1
                        Dim isMultiple As Boolean = False
                        ' Each entry is digits for TypeIndex, an optional [n] array size, then a
                        ' name. For example, "3[2]Lamp¤A" yields two objects of type 3 named "Lamp
                        ' A[0]" and "Lamp A[1]". An entry without leading digits, or with a
                        ' dimension of 0, adds nothing.
                        m = Regex.Match(objectString, "(?<TypeIndex>\d+)?([\[](?<Array>\d+)([\]])*)?(?<Name>[\w+¤]+)?")
                        If m.Groups("Array").Success Then
                            dimension = CInt(m.Groups("Array").Value)
                            isMultiple = True
                        End If

                        If m.Groups("TypeIndex").Success Then
                            Dim lonMarkObjectName As String = m.Groups("Name").Value.Replace("¤", " ")
                            Dim typeIndex As Integer = CInt(m.Groups("TypeIndex").Value)
                            Dim multipleNames As String
                            Dim i As Integer
                            For i = 0 To dimension - 1
                                ' nextIndex counts the objects created by this call, so indexes
                                ' run on without gaps across all entries.
                                lonMarkObject = New LonMarkObject(Me, nextIndex, typeIndex)
                                nextIndex += 1
                                multipleNames = IIf(isMultiple, String.Format("[{0}]", i), "")
                                lonMarkObject.Name = String.Format("{0}{1}", lonMarkObjectName, multipleNames)
                                ' An unnamed object gets a name built from its index, such as
                                ' "Node Object 0".
                                If String.IsNullOrEmpty(lonMarkObject.Name) Then lonMarkObject.Name = "Node Object " & lonMarkObject.Index
                                lonMarkObject.ProgrammaticName = lonMarkObject.Name
                                LonMarkObjects.Add(lonMarkObject)
                                lonMarkObject.Dimension = dimension
                                lonMarkObject.ArrayNumber = i
                            Next
                        End If
                    Catch ex As Exception
                        Throw New InvalidXifFormatException(String.Format("LonMarkObject (in File := {0}) cannot be set by the input value '{1}'. The error was:", Name, objectString), ex)
                    End Try
                Next
            End If
        End Sub

        Private Sub AddNetworkVariables(value As String)
            Dim nextIndex As Integer = 0
            Dim nextOffset As Integer = 0
            Try
                ' Drops everything up to and including the first "VAR", then turns each later
                ' line-start "VAR " into a '¤' separator. The split therefore yields one
                ' definition per variable, with its continuation lines included.
                value = value.Substring(value.IndexOf("VAR") + 3).Trim()
                value = value.Replace(Environment.NewLine & "VAR ", "¤")
                Dim networkVariablesDefinitions As String() = value.Split(CChar("¤"))
                Dim i As Integer = 0
                For Each networkVariableDescription As String In networkVariablesDefinitions
                    If (String.IsNullOrEmpty(networkVariableDescription)) Then Continue For
                    Try
                        Dim nv As New NetworkVariable(Me, networkVariableDescription)
                        ' An array (Dimension > 0) is stored only as its members, named Name[j]
                        ' with Index equal to the array's Index + j.
                        If nv.Dimension > 0 Then
                            ' When the span of object numbers equals the dimension, member j goes
                            ' to object LonMarkObjectNumber + j; otherwise all members go to the
                            ' first object. With dimension 3 and objects 2..4 the members go to 2,
                            ' 3 and 4, but if the end is also 2 all three go to object 2.
                            Dim referToLonMarkObjectNumber As Boolean = (nv.EndLonMarkObjectNumber - nv.LonMarkObjectNumber + 1) = nv.Dimension
                            Dim j As Integer = 0
                            For j = 0 To nv.Dimension - 1
                                Dim LonMarkObjectNumber As Integer = CInt(nv.LonMarkObjectNumber + IIf(referToLonMarkObjectNumber, j, 0))
                                Dim index As Integer = nv.Index + j
                                Dim currentMember As New NetworkVariable(nv, String.Format("{0}[{1}]", nv.Name, j), LonMarkObjectNumber, index)
                                currentMember.IsConfigurationProperty = nv.IsConfigurationProperty
                                ' All members hold the same property object, so one default-value
                                ' slice and one link serve the whole array.
                                currentMember.ConfigurationProperty = nv.ConfigurationProperty
                                NetworkVariables.Add(currentMember)
                                currentMember.ArrayNumber = j
                                currentMember.Dimension = nv.Dimension
                                i += +1
                            Next
                        Else
                            NetworkVariables.Add(nv)
                            i += 1
                        End If
                        ' Properties implemented by variables are numbered apart from the template
                        ' ones. Index grows by 1 per variable definition and Offset by Length *
                        ' Dimension, and both start at 0.
                        If (nv.IsConfigurationProperty And Not nv.ConfigurationProperty Is Nothing) Then
                            nv.ConfigurationProperty.Index = nextIndex
                            nv.ConfigurationProperty.Offset = nextOffset
                            nextOffset += nv.ConfigurationProperty.Length * nv.ConfigurationProperty.Dimension
                            nextIndex += 1
                        End If
                    Catch ex As Exception
                        ' The inner wrap names the failing definition, and the outer catch wraps
                        ' it again with the file name and the whole section.
                        Throw New InvalidXifFormatException(String.Format("An error occurred while creating network variable with the definition '{0}'. The error was:", networkVariableDescription), ex)
                    End Try
                Next
            Catch ex As Exception
                Throw New InvalidXifFormatException(String.Format("NetworkVariables (in File := {0}) cannot be created by the input value '{1}'. The error was:", Name, value), ex)
            End Try
        End Sub

        ''' <summary>
        ''' Parses the NVVAL text into bytes; a failure is logged and rethrown wrapped.
        ''' </summary>
        Public Sub AddNetworkVariableDefaultValues(value As String)
            Try
                m_NetworkVariableDefaultValues = Tools.LoadValues(value)
            Catch ex As Exception
                Dim inEx As _
                    New InvalidXifFormatException(
                        String.Format(
                            "NetworkVariables (in File := {0}) default values cannot be set by the input value '{1}'. The error was:",
                            Name, value), ex)
                ErrorManager.LogErrorBackgroundOnly(inEx)
                Throw inEx
            End Try
        End Sub

        ''' <summary>
        ''' Walks variables in list order and gives each implemented property not yet set the next
        ''' TotalRawValueLength bytes; ValueSet makes array members consume bytes only once. Every
        ''' byte must be used: 6 bytes with lengths 2 and 4 end at nextIndex 6 and pass, but 6 bytes
        ''' with only a 2-byte property end at 2 and throw.
        ''' </summary>
        Public Sub SetNetworkVariableRawValues()
            Dim nextIndex As Integer = 0
            Dim maxValueLength As Integer = -1
            If Not NetworkVariableDefaultValues Is Nothing Then maxValueLength = NetworkVariableDefaultValues.Length - 1
            ' With no NVVAL block, or an empty one, every property is left untouched.
            If maxValueLength < 0 Then Exit Sub
            For Each networkVariable As NetworkVariable In NetworkVariables
                If networkVariable.IsConfigurationProperty Then
                    Dim cp As ConfigurationProperty = networkVariable.ConfigurationProperty
                    If Not cp.ValueSet Then
                        Try
                            Dim length As Integer = cp.TotalRawValueLength()
                            ' This error is raised inside the Try, so it reaches the caller logged
                            ' and wrapped with the property and variable names.
                            If nextIndex + length - 1 > maxValueLength Then
                                Throw New InvalidXifFormatException(String.Format("NetworkVariables (in File := {0}) cannot be set all the default values to ncis (too many ncis).", Name))
                            Else
                                Dim value(length - 1) As Byte
                                Array.Copy(NetworkVariableDefaultValues, nextIndex, value, 0, length)
                                nextIndex += length
                                cp.SetRawValues(value, True)
                                cp.ValueSet = True
                            End If
                        Catch ex As Exception
                            Dim inEx As InvalidXifFormatException = New InvalidXifFormatException(String.Format("The cp '{0}' implemented from the network variable '{1}' failed to set default value (in File := {2}). The error was:", cp.Name, networkVariable.Name, Name), ex)
                            ErrorManager.LogErrorBackgroundOnly(inEx)
                            Throw inEx
                        End Try
                    End If
                End If
            Next
            If nextIndex - 1 < maxValueLength Then
                Dim ex As InvalidXifFormatException = New InvalidXifFormatException(String.Format("NetworkVariables (in File := {0}) cannot set all the default values to ncis (too many values).", Name))
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw ex
            End If
        End Sub

#End Region

    End Class

End Namespace
