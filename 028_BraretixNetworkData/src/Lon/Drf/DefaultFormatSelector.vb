Imports System.Text.RegularExpressions
Imports System.Globalization

Namespace Lon.Drf
    ''' <summary>
    ''' This parses the format strings of one type and keys them by lower-cased name. It picks a
    ''' master default from the "*" prefix, plus SI and US defaults from the "+" prefix and the
    ''' "#SI" and "#US" name parts.
    ''' </summary>
    Public Class DefaultFormatSelector

#Region "Variables"
        ''' <summary>
        ''' There is one slot per DefaultFormats value, so the array length must match the enum's
        ''' seven members, 0 to 6.
        ''' </summary>
        Private m_DefaultCandidate() As RootFormatConversionInfo = {Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing}
        Private m_MasterFormat As RootFormatConversionInfo = Nothing
        Private m_DefaultFormatSI As RootFormatConversionInfo = Nothing
        Private m_DefaultFormatUS As RootFormatConversionInfo = Nothing
        ''' <summary>
        ''' Keys are lower-cased format names; the values keep their original case.
        ''' </summary>
        Private m_Formats As Dictionary(Of String, RootFormatConversionInfo)
        Public ReadOnly Property Formats() As Dictionary(Of String, RootFormatConversionInfo)
            Get
                Return m_Formats
            End Get
        End Property
        Private Enum DefaultFormats As Integer
            ' This is the default format (*). A property "IsDefault = true"
            DefinedByPrefix = 0
            ' This is the default format. A property "IsDefault = true"
            NameSameAsType = 1
            ' This is a default format only if nothing else is defined
            FirstInList = 2
            ' This is a default format only if there is no default format defined by prefix nor set by default by the drf (SI only).
            ConditionalSIFirstInList = 3
            ' This is a default format only if there is no default format defined by prefix nor set by default by the drf (US only).
            ConditionalUSFirstInList = 4
            'This is a default format only if there is no default format defined by prefix nor set by default by the drf (SI only). But if there is a prefixed default but no SI one. Then, DefaultSi = DefaultFormat.
            ConditionalSIDefinedByPrefix = 5
            'This is a default format only if there is no default format defined by prefix nor set by default by the drf (US only). But if there is a prefixed default but no SI one. Then, DefaultUS = DefaultFormat.
            ConditionalUSDefinedByPrefix = 6
        End Enum

#End Region

#Region "Properties"
#Region "MasterFormatExists"
        Private ReadOnly Property MasterFormatExists() As Boolean
            Get
                Return Not m_MasterFormat Is Nothing
            End Get
        End Property
#End Region

#Region "MasterFormat"
        Private Property MasterFormat() As RootFormatConversionInfo
            Get
                Return m_MasterFormat
            End Get
            Set(ByVal value As RootFormatConversionInfo)
                m_MasterFormat = value
            End Set
        End Property
#End Region

#Region "DefaultFormat"
        Public ReadOnly Property DefaultFormat() As RootFormatConversionInfo
            Get
                Return GetDefaultFormat()
            End Get
        End Property
#End Region

#Region "DefaultSIFormatsExists"
        Public ReadOnly Property DefaultSIFormatsExists() As Boolean
            Get
                Return Not m_DefaultFormatSI Is Nothing
            End Get
        End Property
#End Region

#Region "DefaultSIFormats"
        Public Property DefaultFormatSI() As RootFormatConversionInfo
            Get
                Return m_DefaultFormatSI
            End Get
            Private Set(ByVal value As RootFormatConversionInfo)
                m_DefaultFormatSI = value
            End Set
        End Property
#End Region

#Region "DefaultUSFormatExists"
        Public ReadOnly Property DefaultUSFormatExists() As Boolean
            Get
                Return Not m_DefaultFormatUS Is Nothing
            End Get
        End Property
#End Region

#Region "DefaultUSFormats"
        Public Property DefaultFormatUS() As RootFormatConversionInfo
            Get
                Return m_DefaultFormatUS
            End Get
            Private Set(ByVal value As RootFormatConversionInfo)
                m_DefaultFormatUS = value
            End Set
        End Property
#End Region
#End Region

#Region "Constructor"
        ''' <summary>
        ''' The caller's list is sorted in place, so the first-in-list candidates and the winning
        ''' "*" entry depend on the sorted order. Two names that differ only in case make
        ''' Dictionary.Add throw ArgumentException. Example: "*X#US:..." gives IsDefault "*" and
        ''' FormatName "X#US".
        ''' </summary>
        Public Sub New(ByVal converter As FormatConverter, ByVal formatFile As FormatFile, ByVal formats As List(Of String))
            m_Formats = New Dictionary(Of String, RootFormatConversionInfo)
            ' A Nothing list leaves an empty dictionary and no defaults, so DefaultFormat returns
            ' Nothing. An empty list exits before SaveDefault with the same result.
            If formats IsNot Nothing Then

                ' Return if the formats list is empty
                If formats.Count = 0 Then Exit Sub

                ' sort format in ancending order. The SI format will be older than the US format.
                formats.Sort()

                ' Iterate on each format of the list
                For Each format As String In formats
                    ' Try to match the format
                    Dim match = Regex.Match(format, "^(?<IsDefault>\+|\*)?(?<FormatName>[^:]*):")
                    ' Get the format name
                    Dim fmtName = match.Groups("FormatName").Value

                    ' Create a rootFormat.
                    Dim root As New RootFormatConversionInfo(converter, fmtName, format, formatFile.ProgramId, False)

                    ' Add the format to the Formats collection
                    m_Formats.Add(fmtName.ToLower, root)

                    ' Update potential defaults.
                    UpdateDefaults(root, match)
                Next

                ' Iterate on the default and set the valid First.
                SaveDefault()
            End If
        End Sub
#End Region 'Constructor

#Region "UpdateDefaults"
        Private Sub UpdateDefaults(ByVal item As RootFormatConversionInfo, ByVal match As Match)
            ' "*" makes the entry the master and replaces any master set earlier, so with several
            ' "*" entries the last in sorted order wins. "+" marks an SI default when the name
            ' contains "#SI" and a US default otherwise, even when the name has no "#US".
            If match.Groups("IsDefault").Success Then
                If match.Groups("IsDefault").Value.Equals("*") Then
                    m_DefaultCandidate(DefaultFormats.DefinedByPrefix) = item
                    m_MasterFormat = item
                ElseIf item.FormatName.Contains("#SI") Then
                    ' No need to set a master as the default is set.
                    m_DefaultCandidate(DefaultFormats.ConditionalSIDefinedByPrefix) = item
                Else
                    ' No need to set a master as the default is set.
                    m_DefaultCandidate(DefaultFormats.ConditionalUSDefinedByPrefix) = item
                End If
            End If

            ' With only one argument - This happens with a type that only has US/SI in the Unit all time when the unit is not dinamyc
            If Not item.FormatName.Contains("#") Then
                ' Make first in the list dinamic unit a master
                m_DefaultCandidate(DefaultFormats.NameSameAsType) = item
                ' A name without "#" becomes master only if none is set yet, so a "*" entry seen
                ' later still replaces it.
                If MasterFormat Is Nothing Then
                    m_MasterFormat = item
                End If
            ElseIf item.FormatName.Contains("#SI") Then
                ' Only the first "#SI" name in sorted order is kept, and the same applies to "#US"
                ' below. Contains is case-sensitive, so "#si" does not count.
                If m_DefaultCandidate(DefaultFormats.ConditionalSIFirstInList) Is Nothing Then
                    m_DefaultCandidate(DefaultFormats.ConditionalSIFirstInList) = item
                End If
            ElseIf item.FormatName.Contains("#US") Then
                If m_DefaultCandidate(DefaultFormats.ConditionalUSFirstInList) Is Nothing Then
                    m_DefaultCandidate(DefaultFormats.ConditionalUSFirstInList) = item
                End If
            End If
        End Sub
#End Region

#Region "SaveDefault"
        Private Sub SaveDefault()

            If Formats IsNot Nothing Then
                If Formats.Count = 0 Then
                    Exit Sub
                End If

                ' Get a candidate in case there is no explicit default from the DRF
                For Each item As RootFormatConversionInfo In Formats.Values
                    ' FirstInList is the first value the dictionary enumerates, taken before any
                    ' default is chosen.
                    m_DefaultCandidate(DefaultFormats.FirstInList) = item
                    Exit For
                Next

                ' The folling logic order is by design.

                ' if a conditional default SI was set - Set it as default.
                If (m_DefaultCandidate(DefaultFormats.ConditionalSIFirstInList) IsNot Nothing) Then
                    ' A "+" SI entry always contains "#SI", so this outer check holds whenever
                    ' such an entry exists.
                    If (m_DefaultCandidate(DefaultFormats.ConditionalSIDefinedByPrefix) IsNot Nothing) Then
                        DefaultFormatSI = CType(m_DefaultCandidate(DefaultFormats.ConditionalSIDefinedByPrefix), RootFormatConversionInfo)

                    Else
                        DefaultFormatSI = CType(m_DefaultCandidate(DefaultFormats.ConditionalSIFirstInList), RootFormatConversionInfo)
                    End If

                End If

                ' if a conditional default US was set - Set it as default.
                If (m_DefaultCandidate(DefaultFormats.ConditionalUSFirstInList) IsNot Nothing) Then
                    ' A "+" entry without "#SI" is used as the US default only when some name
                    ' contains "#US"; otherwise it is ignored.
                    If (m_DefaultCandidate(DefaultFormats.ConditionalUSDefinedByPrefix) IsNot Nothing) Then
                        DefaultFormatUS = CType(m_DefaultCandidate(DefaultFormats.ConditionalUSDefinedByPrefix), RootFormatConversionInfo)

                    Else
                        DefaultFormatUS = CType(m_DefaultCandidate(DefaultFormats.ConditionalUSFirstInList), RootFormatConversionInfo)
                    End If
                End If

                ' If no default SI or default were set - Set the first as default.
                If Not MasterFormatExists _
                    AndAlso Not DefaultSIFormatsExists _
                    AndAlso Not DefaultUSFormatExists Then
                    ' Set the candidate as 'first' in the list
                    MasterFormat = CType(m_DefaultCandidate(DefaultFormats.FirstInList), RootFormatConversionInfo)

                End If

                ' When no master, SI or US default exists, the first entry became master above.
                ' Only the master is flagged IsDefault; the SI and US defaults are not.
                If MasterFormatExists Then
                    ' Set the default in the list as default.
                    MasterFormat.IsDefault = True
                End If

            End If

        End Sub
#End Region

#Region "GetDefaultFormat"
        Private Function GetDefaultFormat() As RootFormatConversionInfo
            ' A master always wins. Otherwise the current thread's region picks SI or US, so the
            ' result can differ between threads and machines.
            If MasterFormatExists Then
                Return MasterFormat
            End If

            'Use the thread regional setting to forsee the unit to use based on the thread metric or imperial information.
            If RegionInfo.CurrentRegion.IsMetric Then
                ' Validate if a default SI was set
                If DefaultSIFormatsExists Then
                    Return DefaultFormatSI
                End If
            Else
                ' Validate if a default US was set
                If DefaultUSFormatExists Then
                    Return DefaultFormatUS
                End If
            End If
            ' This is also reached when the region's system has no default, such as a metric
            ' region with only "#US" formats. It returns Nothing if the list was empty or Nothing.
            Return CType(m_DefaultCandidate(DefaultFormats.FirstInList), RootFormatConversionInfo)
        End Function
#End Region
    End Class
End Namespace
