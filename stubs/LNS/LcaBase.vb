' Stand-in for the Echelon LNS object server COM library (Echelon.LNS.Interop), which can't be had here:
' an in-memory LNS object server. Base object and collections shared by the Lca* classes below.
Imports System.Runtime.InteropServices

Namespace Echelon.LNS.Interop

    ''' <summary>An LNS object: a name, a handle and a parent.</summary>
    Public MustInherit Class LcaObject
        Private Shared s_NextHandle As Integer

        Public Property Name As String = String.Empty
        Public ReadOnly Property Handle As Integer = Threading.Interlocked.Increment(s_NextHandle)
        Public Property Parent As Object

        Friend Shared Function NotFound(what As String) As COMException
            ' LCA_ERR_OBJECT_NOT_FOUND
            Return New COMException(what & " was not found.", &H80040000 Or 4016)
        End Function
    End Class

    ''' <summary>An LNS collection: Count, Item by one-based index or by name, Add/Remove by the owner.</summary>
    Public Class LcaCollection(Of T As LcaObject)
        Implements IEnumerable

        Protected ReadOnly m_Items As New List(Of T)

        Public Property Parent As Object

        Public ReadOnly Property Count As Integer
            Get
                Return m_Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Object) As T
            Get
                If TypeOf index Is String Then
                    For Each entry As T In m_Items
                        If String.Equals(entry.Name, CStr(index), StringComparison.OrdinalIgnoreCase) Then Return entry
                    Next
                    Throw LcaObject.NotFound("'" & CStr(index) & "'")
                End If
                Dim position As Integer = CInt(index)
                If position < 1 OrElse position > m_Items.Count Then Throw LcaObject.NotFound("Item " & position)
                Return m_Items(position - 1)
            End Get
        End Property

        Friend Function Append(entry As T) As T
            entry.Parent = Me
            m_Items.Add(entry)
            Return entry
        End Function

        Public Overridable Sub Remove(index As Object)
            m_Items.Remove(Item(index))
        End Sub

        Friend Function Contains(name As String) As Boolean
            Return m_Items.Exists(Function(x) String.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_Items.ToArray().GetEnumerator()
        End Function
    End Class

    ''' <summary>Key/value extension records (the database files of the code).</summary>
    Public Class LcaExtension
        Inherits LcaObject

        Public Property Key As String
            Get
                Return Name
            End Get
            Set(value As String)
                Name = value
            End Set
        End Property
        Public Property Value1 As Object
        Public Property Value2 As Object
        Public Property Value3 As Object
    End Class

    Public Class LcaExtensions
        Inherits LcaCollection(Of LcaExtension)

        Public Function Add(key As String) As LcaExtension
            If Contains(key) Then Throw New COMException("The extension '" & key & "' already exists.", &H80040000 Or 4017)
            Return Append(New LcaExtension With {.Key = key})
        End Function
    End Class

    ''' <summary>A value read or written through a network variable, configuration property or message point.</summary>
    Public Class LcaDataPoint
        Private ReadOnly m_Read As Func(Of Byte())
        Private ReadOnly m_Write As Action(Of Byte())
        Private m_Value As Byte()

        Public Property AutoRead As Boolean = True
        Public Property AutoWrite As Boolean = True
        Public Property MessageCode As Short

        Friend Sub New(read As Func(Of Byte()), write As Action(Of Byte()))
            m_Read = read
            m_Write = write
        End Sub

        ''' <summary>Raw bytes as a one-based array, as the COM library hands them.</summary>
        Public Property RawValue As Array
            Get
                If AutoRead AndAlso m_Read IsNot Nothing Then m_Value = m_Read()
                Return ToComArray(If(m_Value, New Byte() {}))
            End Get
            Set(value As Array)
                m_Value = FromComArray(value)
                If AutoWrite AndAlso m_Write IsNot Nothing Then m_Write(m_Value)
            End Set
        End Property

        Public Sub Write()
            If m_Write IsNot Nothing Then m_Write(If(m_Value, New Byte() {}))
        End Sub

        Friend Shared Function ToComArray(bytes As Byte()) As Array
            Dim result As Array = Array.CreateInstance(GetType(Byte), New Integer() {bytes.Length}, New Integer() {1})
            Array.Copy(bytes, result, bytes.Length)
            Return result
        End Function

        Friend Shared Function FromComArray(value As Array) As Byte()
            If value Is Nothing Then Return New Byte() {}
            Dim result(value.Length - 1) As Byte
            Dim i As Integer = 0
            For Each b As Object In value
                result(i) = CByte(b)
                i += 1
            Next
            Return result
        End Function
    End Class

    Public Enum LcaReportMode
        LCA_RPT_DISABLE = 0
        LCA_RPT_ENABLE = 1
    End Enum

    Public Enum LcaNvPollMode
        LCA_POLL_ALWAYS = 0
        LCA_POLL_BOUND = 1
    End Enum

End Namespace
