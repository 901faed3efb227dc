' Keeps a list of CustomPropertyInfo entries whose names are unique without regard to case.
' Inserting an entry whose name already exists throws. The name indexer and GetProperty only look
' entries up. ReadProperty and WriteProperty add a missing entry before reading or writing it, so
' both always leave exactly one entry for the name.
Imports Braretix.Shared.Collections
Imports System.Runtime.Remoting.Metadata


<Serializable(), SoapType(Embedded:=True)> _
Public Class CustomPropertyList
    Inherits PowerList(Of CustomPropertyInfo)

    ''' <summary>
    ''' Unlike ReadProperty, this never adds an entry; a missing name yields Nothing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal name As String) As CustomPropertyInfo
        Get
            Return Me.GetProperty(name)
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Enforces unique names through GetProperty, so adding "Color" when "color" exists throws
    ''' ArgumentException before the base insertion runs.
    ''' </summary>
    Protected Overrides Function OnInserting(ByVal index As Integer, ByVal value As CustomPropertyInfo) As Boolean

        If Me.GetProperty(value.Name) IsNot Nothing Then
            Throw New ArgumentException( _
                String.Format(My.Resources.Model_Strings.CustomPropertyList_OnInserting_PropertyExists, value.Name))
        End If

        Return MyBase.OnInserting(index, value)

    End Function

    ''' <summary>
    ''' Linear scan in list order with an invariant-culture, case-insensitive comparison; returns
    ''' the first match or Nothing.
    ''' </summary>
    Public Function GetProperty(ByVal name As String) As CustomPropertyInfo
        For Each pi As CustomPropertyInfo In Me
            If String.Equals(pi.Name, name, StringComparison.InvariantCultureIgnoreCase) Then
                Return pi
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Reading an unknown name has the side effect of adding an entry with a Nothing value.
    ''' </summary>
    Public Function ReadProperty(ByVal name As String) As Object
        Dim pi As CustomPropertyInfo = Me.GetProperty(name)

        ' Created if it does not exist
        If pi Is Nothing Then
            pi = New CustomPropertyInfo(name)
            Me.Add(pi)
        End If

        Return pi.Value
    End Function

    ''' <summary>
    ''' Writing "A" twice keeps one entry and replaces the value on that same instance.
    ''' </summary>
    Public Sub WriteProperty(ByVal name As String, ByVal value As Object)
        Dim pi As CustomPropertyInfo = Me.GetProperty(name)

        ' Created if it does not exist
        If pi Is Nothing Then
            pi = New CustomPropertyInfo(name)
            Me.Add(pi)
        End If

        pi.Value = value
    End Sub

End Class
