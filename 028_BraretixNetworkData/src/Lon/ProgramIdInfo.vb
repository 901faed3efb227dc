Imports System.Text.RegularExpressions
Imports System.Text

Namespace Lon

''' <summary>
''' Holds a program id as 16 upper-case hex characters with no separators, plus the fields decoded
''' from it.
''' </summary>
Public Class ProgramIdInfo

    Const EmptyProgramId As String = "0000000000000000"
    Private m_ProgramId As String
    Private m_StandardDevelopment As Boolean

    'Manufacturer Number (digits 2 to 6)
    Private m_ManufacturerNumber As Int64

    'Device Class (digits 7 to 10)
    Private m_DeviceClass As Int64

    'Usage (6 lowest significant bits of digits 11 and 12)
    Private m_Usage As Int32

    'Channel Type (digits 13 and 14)
    Private m_ChannelType As Int32

    'Model Number (digits 15 and 16)
    Private m_ModelNumber As Int32

    'Indicates if the Usage field contains useful info
    Private m_UsageFieldValueInFunctionalProfile As Boolean

    'Indicates whether the device has an interface that can be configured or changed
    Private m_HasChangeableInterface As Boolean

    ''' <summary>
    ''' Created on the first read of Empty and reused after that.
    ''' </summary>
    Private Shared m_EmptyProgramId As ProgramIdInfo

    Public ReadOnly Property ProgramId() As String
        Get
            Return m_ProgramId
        End Get
    End Property

    Public ReadOnly Property StandardDevelopment() As Boolean
        Get
            Return m_StandardDevelopment
        End Get
    End Property

    Public ReadOnly Property ManufacturerNumber() As Int64
        Get
            Return m_ManufacturerNumber
        End Get
    End Property

    Public ReadOnly Property DeviceClass() As Int64
        Get
            Return m_DeviceClass
        End Get
    End Property

    Public ReadOnly Property Usage() As Int32
        Get
            Return m_Usage
        End Get
    End Property

    Public ReadOnly Property ChannelType() As Int32
        Get
            Return m_ChannelType
        End Get
    End Property

    Public ReadOnly Property ModelNumber() As Int32
        Get
            Return m_ModelNumber
        End Get
    End Property

    Public ReadOnly Property HasChangeableInterface() As Boolean
        Get
            Return m_HasChangeableInterface
        End Get
    End Property

    Public ReadOnly Property UsageFieldValueInFunctionalProfile() As Boolean
        Get
            Return m_UsageFieldValueInFunctionalProfile
        End Get
    End Property

    Public ReadOnly Property IsEmpty() As Boolean
        Get
            Return m_ProgramId = EmptyProgramId OrElse
                    m_ProgramId = String.Empty
        End Get
    End Property

    Public Shared ReadOnly Property [Empty]() As ProgramIdInfo
        Get
            If m_EmptyProgramId Is Nothing Then
                m_EmptyProgramId = New ProgramIdInfo(EmptyProgramId)
            End If
            Return m_EmptyProgramId
        End Get
    End Property

    ''' <summary>
    ''' Creates a new instance of a ProgramIdInfo with a any possible separator in the programId (ignore casing)
    ''' </summary>
    ''' <param name="programId"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal programId As String)
        ' After separators are removed, "80 00 0C 50 3C 03 04 22" becomes "80000C503C030422". Any
        ' other length throws ArgumentException.
        If String.IsNullOrEmpty(programId) Then
            Throw New ArgumentNullException("programId")
        End If
        programId = ConvertProgramIdToStandard(programId)
        If programId.Length <> 16 Then
            Throw New ArgumentException("The program id must contain 16 hexadecimal characters.")
        End If
        Me.m_ProgramId = programId
        ' ReadProgramId reads fixed positions, so it depends on the length check above. A non-hex
        ' digit makes it throw FormatException. For example, digits 11 and 12 "6A" are 0x6A = 106,
        ' and 106 And 63 gives a Usage of 42.
        ReadProgramId()
    End Sub

    ''' <summary>
    ''' Reads the program id and populates the related properties.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReadProgramId()
        'Standard development ...........
        m_StandardDevelopment = m_ProgramId.Substring(0, 1) = "9"

        'Manufacturer number ............
        m_ManufacturerNumber = Convert.ToInt64(m_ProgramId.Substring(1, 5), 16)

        'Device class ...................
        m_DeviceClass = Convert.ToInt64(m_ProgramId.Substring(6, 4), 16)

        'Has changeable interface 
        m_HasChangeableInterface = ((Convert.ToInt32(m_ProgramId.Substring(10, 1), 16) And 8) = 8)

        'Usage field contains relevant information
        m_UsageFieldValueInFunctionalProfile = ((Convert.ToInt32(m_ProgramId.Substring(10, 1), 16) And 4) = 4)

        'Usage ..........................
        m_Usage = Convert.ToInt32(m_ProgramId.Substring(10, 2), 16) And 63

        'Channel type ..................
        m_ChannelType = Convert.ToInt32(m_ProgramId.Substring(12, 2), 16)

        'Model ..............
        m_ModelNumber = Convert.ToInt32(m_ProgramId.Substring(14, 2), 16)
    End Sub

    Public Overrides Function ToString() As String
        Return m_ProgramId
    End Function

    ''' <summary>
    ''' Returns a string representation of the program id, considering only
    ''' the scope of information defined by scope.
    ''' </summary>
    ''' <param name="scope">Indicates what amount of digits to take into account.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function ToString(ByVal scope As Drf.FileScope) As String
        Return ToString(scope, False)
    End Function

    ''' <summary>
    ''' Returns a string representation of the program id, considering only
    ''' the scope of information defined by scope.
    ''' </summary>
    ''' <param name="scope">Indicates what amount of digits to take into account.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function ToString(ByVal scope As Drf.FileScope, includeColons As Boolean) As String
        Dim result As String
        ' First returns the full id unchanged, without colons even when includeColons is True.
        If scope = Drf.FileScope.First Then
            Return Me.m_ProgramId
        End If
        result = String.Empty
        ' Each higher scope value adds the next field. Scopes 1 and 2 both keep only the first
        ' digit. Scope 4 turns "80000C503C030422" into "80000C503C000000" after padding with
        ' zeros.
        If CInt(scope) > 0 Then
            result = m_ProgramId.Substring(0, 1)
        End If
        If CInt(scope) >= 3 Then
            result = result & Me.m_ProgramId.Substring(1, 5)
        End If
        If CInt(scope) >= 4 Then
            result = result & Me.m_ProgramId.Substring(6, 4)
        End If
        If CInt(scope) >= 5 Then
            result = result & Me.m_ProgramId.Substring(10, 4)
        End If
        If CInt(scope) >= 6 Then
            result = result & Me.m_ProgramId.Substring(14, 2)
        End If
        result = result.PadRight(16, "0"c)
        If includeColons Then
            Dim sb As New StringBuilder()
            ' A colon follows each pair of digits and the last one is trimmed, giving
            ' "80:00:0C:50:3C:00:00:00".
            For i As Integer = 0 To 14 Step 2
                sb.Append(result.Substring(i, 2))
                sb.Append(":")
            Next
            result = sb.ToString()
            result = result.TrimEnd(":"c)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns whether the given object is a program id equal to this one (excluding the first digit).
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' The first digit is ignored, so ids that differ only there are equal.
        If Not (TypeOf obj Is ProgramIdInfo) Then
            Return False
        Else
            Return CType(obj, ProgramIdInfo).ProgramId.Substring(1) _
                        = m_ProgramId.Substring(1)
        End If
    End Function

    ''' <summary>
    ''' Returns wether or not this program id equals the one passed as parameter for the scope 
    ''' of information defined by scope.
    ''' </summary>
    ''' <param name="scope">Scope of information to consider between both program ids</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function EqualsForScope(ByVal programId As ProgramIdInfo, ByVal scope As Drf.FileScope) As Boolean
        Dim thisPid As String = Me.ToString(scope)
        Dim otherPid As String = programId.ToString(scope)

        ' Both ids are cut to the scope first, and their first digit is then ignored as in Equals.
        Return thisPid.Substring(1) = otherPid.Substring(1)
    End Function

    'Used to verify if a value is a programid or a programid incomplete value
    Public Shared Operator =(ByVal programIdObject1 As ProgramIdInfo, ByVal programIdObject2 As ProgramIdInfo) As Boolean
        ' Nothing on either side returns False.
        If (programIdObject1 Is Nothing OrElse programIdObject2 Is Nothing) Then
            Return False
        End If

        Return programIdObject1.Equals(programIdObject2)
    End Operator

    Public Shared Operator <>(ByVal programIdObject1 As ProgramIdInfo, ByVal programIdObject2 As ProgramIdInfo) As Boolean
        ' Nothing on either side returns False here too.
        If (programIdObject1 Is Nothing OrElse programIdObject2 Is Nothing) Then
            Return False
        End If

        Return Not programIdObject1.Equals(programIdObject2)
    End Operator

    Public Shared Operator =(ByVal programIdObject As ProgramIdInfo, ByVal programIdString As String) As Boolean
        If String.IsNullOrEmpty(programIdString) Then
            Return False
        End If

        ' The string is parsed by the constructor, so a malformed id throws instead of returning
        ' False.
        Return programIdObject.Equals(New ProgramIdInfo(programIdString))
    End Operator

    Public Shared Operator <>(ByVal programIdObject As ProgramIdInfo, ByVal programIdString As String) As Boolean
        ' A null or empty string always counts as different.
        If String.IsNullOrEmpty(programIdString) Then
            Return True
        End If

        Return Not programIdObject.Equals(New ProgramIdInfo(programIdString))
    End Operator

    ''' <summary>
    ''' Checks if the program id is valid (ignore case)
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsProgramIdValid(ByVal value As String) As Boolean
        If String.IsNullOrEmpty(value) Then
            Return False
        End If
        value = value.Replace(vbTab, " ")
        ' Only hex digits, colons, pipes and whitespace are allowed. Tabs have already been turned
        ' into spaces.
        If Regex.Match(value, "^?[^0-9A-Fa-f\:\|\s]").Success Then
            Return False
        End If

        value = ConvertProgramIdToStandard(value)
        If String.IsNullOrEmpty(value) OrElse value.Length <> 16 Then
            Return False
        End If
        Return True
    End Function

    Public Shared Function ConvertProgramIdToStandard(ByVal value As String) As String
        Dim isHex As Boolean
        If String.IsNullOrEmpty(value) Then
            Return String.Empty
        End If

        isHex = True
        ' isHex is always True here, so this tests whether the value contains the configured field
        ' separator. Decimal tokens are converted; any other content just has its separators
        ' removed.
        If isHex = value.Contains(Drf.DrfManager.Options.FieldSeparator) Then

            If Regex.Match(value.Replace(Drf.DrfManager.Options.FieldSeparator, String.Empty), "^?[^0-9]").Success Then
                Return value.Replace(Drf.DrfManager.Options.FieldSeparator, String.Empty)
            End If
            Return ConvertToHexadecimalString(value, Drf.DrfManager.Options.FieldSeparator)
        End If

        ' With no field separator present, colons and spaces are dropped and letters are
        ' upper-cased, so "80:00:0c" becomes "80000C".
        Return value.Replace(":", String.Empty).Replace(" ", String.Empty).ToUpper()
    End Function

    Private Shared Function ConvertToHexadecimalString(value As String, separator As String) As String
        Dim result As String
        result = value
        ' Only the first character of the separator splits the value. Each token is read as
        ' decimal, so "128", "0" and "12" give "80", "00" and "0C". An empty token throws.
        Dim tokens As String() = result.Split(CChar(separator))
        For i As Integer = 0 To tokens.Length - 1
            tokens(i) = Convert.ToInt32(tokens(i)).ToString("X2")
        Next
        Return String.Join(String.Empty, tokens)
    End Function

End Class

End Namespace
