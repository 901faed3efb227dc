' Parses the configuration-property template into ConfigurationProperty entries, fills their raw
' values from the parsed default and read-only byte blocks, and attaches each entry to a network
' variable, a LonMark object or the device list. AddConfigProperties runs first and gives each
' entry an Index and a byte Offset inside either the read-only or the read-write file.
' SetConfigurationPropertyRawValues compares the byte blocks with those lengths to pick a slicing
' method. LinkConfigurationProperties runs last, after LonMarkObjects and NetworkVariables exist,
' because it finds parents by list position.
Imports System.Text.RegularExpressions
Imports Braretix.Shared.Runtime
Imports Braretix.Network.Data.Lon

Namespace Lon.Xif
    Partial Public Class XifFile

#Region "Methods"

        ''' <summary>
        ''' Appends entries to ConfigurationProperties, and empty input leaves the list untouched.
        ''' The first ';'-separated field becomes ConfigurationFormatVersion, and each later
        ''' non-empty field is one property definition.
        ''' </summary>
        Private Function AddConfigProperties(value As String) As Boolean
            If String.IsNullOrEmpty(value) Then Return False
            Dim definition As String = value
            Dim readWriteOffset As Integer = 0
            Dim readOnlyOffset As Integer = 0
            ' Everything up to and including the first double quote is dropped. With no quote,
            ' IndexOf gives -1, so the whole text is kept. Removing all whitespace and collapsing
            ' ';;' runs before the split means line wraps and doubled separators never produce a
            ' definition.
            definition = definition.Substring(definition.IndexOf("""") + 1)
            definition = definition.Replace("""", "")
            definition = Regex.Replace(definition, "\s+", "")
            definition = Regex.Replace(definition, "(;)+", ";")
            If definition.EndsWith(";") Then definition = definition.Substring(0, definition.Length - 1)
            Dim definitions As String() = definition.Split(CChar(";"))
            ConfigurationFormatVersion = definitions(0)
            ' nextIndex is shared by read-only and read-write entries and advances by Dimension,
            ' while each of the two files keeps its own running offset.
            Dim nextIndex As Integer = 0
            For i As Integer = 1 To definitions.Length - 1
                Dim cpDefinition As String = definitions(i)
                If String.IsNullOrEmpty(cpDefinition) Then Continue For
                Try
                    Dim cp As New ConfigurationProperty(Me, cpDefinition)
                    ' A multiple, non-shared property is not stored itself. Instead one member
                    ' copy is made per value in Indexes, and each copy takes the next Index, its
                    ' own offset slot and an ArrayNumber counted from 0.
                    If cp.Multiple AndAlso Not cp.[Shared] Then
                        Dim arrayNumber As Integer = 0
                        For Each memberIndex As Integer In cp.Indexes.Values
                            Dim member As New ConfigurationProperty(cp, memberIndex)
                            ConfigurationProperties.Add(member)
                            member.Index = nextIndex
                            If member.IsReadOnly() Then
                                member.Offset = readOnlyOffset
                                ' Offsets accumulate Length * Dimension. For example, read-write
                                ' entries of Length 2 with Dimension 1 and Length 4 with Dimension
                                ' 3 get offsets 0 and 2, and the counter ends at 14.
                                readOnlyOffset += member.Length * member.Dimension
                                member.FileIndex = ConfigurationPropertyFileIndex.ReadOnly
                            Else
                                member.Offset = readWriteOffset
                                readWriteOffset += member.Length * member.Dimension
                                member.FileIndex = ConfigurationPropertyFileIndex.ReadAndWrite
                            End If
                            member.ArrayNumber = arrayNumber
                            member.Multiple = True
                            nextIndex += member.Dimension
                            arrayNumber += 1
                        Next
                        Continue For
                    End If
                    ConfigurationProperties.Add(cp)
                    If cp.IsReadOnly() Then
                        cp.Offset = readOnlyOffset
                        readOnlyOffset += cp.Length * cp.Dimension
                        cp.FileIndex = ConfigurationPropertyFileIndex.ReadOnly
                    Else
                        cp.Offset = readWriteOffset
                        readWriteOffset += cp.Length * cp.Dimension
                        cp.FileIndex = ConfigurationPropertyFileIndex.ReadAndWrite
                    End If
                    cp.Index = nextIndex
                    nextIndex += cp.Dimension
                Catch ex As Exception
                    ' Any failure, including one inside the constructor, is rethrown with the file
                    ' name and the failing definition.
                    Throw New InvalidXifFormatException(String.Format("The configurationProperty (in File := {0}) cannot be created by the input value {1}. The error was:", Name, cpDefinition), ex)
                End Try
            Next
        End Function

        ''' <summary>
        ''' Element 0 sums TotalRawValueLength over read-only properties and element 1 over
        ''' read-write ones; both are 0 for an empty list.
        ''' </summary>
        Public Function ConfigPropertiesLength() As Integer()
            Dim cfLength() As Integer = {0, 0}
            For Each cp As ConfigurationProperty In ConfigurationProperties
                If cp.IsReadOnly() Then
                    cfLength(0) += cp.TotalRawValueLength()
                Else
                    cfLength(1) += cp.TotalRawValueLength()
                End If
            Next
            Return cfLength
        End Function

        ''' <summary>
        ''' Nothing happens when neither byte block was given. If there is no read-only block and
        ''' the default block is exactly as long as all properties together (3 read-only plus 5
        ''' read-write bytes against an 8-byte block, say), that one block is sliced in list order;
        ''' otherwise each property reads its own values.
        ''' </summary>
        Public Sub SetConfigurationPropertyRawValues()
            Dim readOnlyValueLength As Integer = 0
            Dim valueLength As Integer = 0
            If Not ConfigurationPropertyReadOnlyValues Is Nothing Then readOnlyValueLength = ConfigurationPropertyReadOnlyValues.Length
            If Not ConfigurationPropertyDefaultValues Is Nothing Then valueLength = ConfigurationPropertyDefaultValues.Length
            If valueLength + readOnlyValueLength = 0 Then Exit Sub
            Dim cpLength() As Integer = ConfigPropertiesLength()
            If valueLength = cpLength(0) + cpLength(1) AndAlso readOnlyValueLength = 0 Then
                SetConfigurationPropertyRawValuesMixedWay()
            Else
                SetConfigurationPropertyRawValuesSeparately()
            End If
        End Sub

        ''' <summary>
        ''' Gives each property, in list order, the next TotalRawValueLength bytes of the default
        ''' block. With 8 bytes and lengths 3 and 5, the first property gets bytes 0..2 and the
        ''' second gets 3..7. A slice that would run past the end is logged and thrown as
        ''' InvalidXifFormatException.
        ''' </summary>
        Private Sub SetConfigurationPropertyRawValuesMixedWay()
            Dim nextIndex As Integer = 0
            Dim maxValueLength As Integer = -1
            Dim indexReached As Boolean = False
            ' Without a block the limit stays -1, so the first property of non-zero length already
            ' overflows.
            If Not ConfigurationPropertyDefaultValues Is Nothing Then maxValueLength = ConfigurationPropertyDefaultValues.Length - 1
            For Each cp As ConfigurationProperty In ConfigurationProperties
                Dim length As Integer = cp.TotalRawValueLength()
                If nextIndex + length - 1 > maxValueLength Then
                    If Not indexReached Then
                        indexReached = True
                        Dim ex As New InvalidXifFormatException(String.Format("All the configurationProperty default values (in File := {0}) cannot be set (too many cps).", Name))
                        ErrorManager.LogErrorBackgroundOnly(ex)
                        Throw ex
                    Else
                        Exit For
                    End If
                End If
                Dim value(length - 1) As Byte
                Array.Copy(ConfigurationPropertyDefaultValues, nextIndex, value, 0, length)
                nextIndex += length
                cp.SetRawValues(value, True)
            Next
        End Sub

        ''' <summary>
        ''' Used when a read-only block exists or the default block doesn't cover every property in
        ''' one run; ReadRawValues on each property does the lookup.
        ''' </summary>
        Private Sub SetConfigurationPropertyRawValuesSeparately()
            For Each cp As ConfigurationProperty In ConfigurationProperties
                cp.ReadRawValues()
            Next
        End Sub

        ''' <summary>
        ''' Empty text leaves the stored array unchanged. A parse failure from Tools.LoadValues is
        ''' wrapped with the file name and the text.
        ''' </summary>
        Public Function AddConfigurationPropertyDefaultValues(value As String) As Boolean
            If String.IsNullOrEmpty(value) Then Exit Function
            Try
                m_ConfigurationPropertyDefaultValues = Tools.LoadValues(value)
            Catch ex As Exception
                Throw New InvalidXifFormatException(String.Format("ConfigurationProperties (in File := {0}) default values cannot be set by the input value '{1}'. The error was:", Name, value), ex)
            End Try
        End Function

        ''' <summary>
        ''' Same as the default-value variant, except that the wrapped error is also logged in the
        ''' background before it is thrown.
        ''' </summary>
        Public Function AddConfigurationPropertyReadOnlyValues(value As String) As Boolean
            If String.IsNullOrEmpty(value) Then Exit Function
            Try
                m_ConfigurationPropertyReadOnlyValues = Tools.LoadValues(value)
            Catch ex As Exception
                Dim inEx As New InvalidXifFormatException(String.Format("ConfigurationProperties (in File := {0}) read-only values cannot be set by the input value '{1}'. The error was:", Name, value), ex)
                ErrorManager.LogErrorBackgroundOnly(inEx)
                Throw inEx
            End Try
        End Function

        ''' <summary>
        ''' Each value in Indexes is a position in NetworkVariables, and Parent is set to every
        ''' listed variable in turn. When TypeIndex is 255, the variable's MaxLength is taken from
        ''' the property's Value.
        ''' </summary>
        Private Overloads Sub SetConfigurationPropertyToNetworkVariable(value As ConfigurationProperty)
            For Each networkVariableNumber As Integer In value.Indexes.Values
                Dim networkVariable As NetworkVariable = NetworkVariables(networkVariableNumber)
                value.Parent = networkVariable
                If value.TypeIndex = 255 Then _
                    networkVariable.MaxLength = value.Value
            Next
        End Sub

        ''' <summary>
        ''' Each value in Indexes is a position in LonMarkObjects. A bad position is reported with
        ''' the type index, the file name and the object number.
        ''' </summary>
        Private Overloads Sub SetConfigurationPropertyToLonMarkObject(value As ConfigurationProperty)
            If value Is Nothing Then Exit Sub
            For Each lonMarkObjectNumber As Integer In value.Indexes.Values
                Try
                    value.Parent = LonMarkObjects(lonMarkObjectNumber)
                Catch ex As Exception
                    Throw New InvalidXifFormatException(String.Format("ConfigProperty (TypeIndex:={0}) (in file := {1}) cannot be linked to LonMarkObject (index:={2}). The error was:", value.TypeIndex, Name, lonMarkObjectNumber), ex)
                End Try
            Next
        End Sub

        ''' <summary>
        ''' Variable scope goes to network variables, object scope goes to LonMark objects, and
        ''' device scope goes into DeviceConfigurationProperties; any other scope leaves the
        ''' property unattached.
        ''' </summary>
        Private Overloads Sub SetConfigurationProperty(cp As ConfigurationProperty)
            Select Case cp.ObjectScope
                Case ConfigPropertyObjectScope.Variable
                    SetConfigurationPropertyToNetworkVariable(cp)
                Case ConfigPropertyObjectScope.Object
                    SetConfigurationPropertyToLonMarkObject(cp)
                Case ConfigPropertyObjectScope.Device
                    DeviceConfigurationProperties.Add(cp)
            End Select
        End Sub

        ''' <summary>
        ''' Called from Link after LinkNetworkVariables. It does not check the Linked flag that
        ''' LinkNetworkVariables sets.
        ''' </summary>
        Private Sub LinkConfigurationProperties()
            If Me.ConfigurationProperties Is Nothing Then Return
            For Each configurationProperty As ConfigurationProperty In Me.ConfigurationProperties
                SetConfigurationProperty(configurationProperty)
            Next
        End Sub

#End Region

    End Class

End Namespace
