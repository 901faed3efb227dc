' Holds the result of comparing zip content as a tree of diff records. Each ZipDiff stores a path,
' the actual and expected bytes and a ZipDiffType, and keeps its child diffs in a
' ZipDiffCollection. Both constructors go through the five-argument one, which copies the given
' children into the entry's own list.
Namespace Tools
''' <summary>
''' A plain List of ZipDiff, used both for a set of results and for each entry's child list.
''' </summary>
Public Class ZipDiffCollection
    Inherits List(Of ZipDiff)
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Copies the items into the new list, so later changes to the source sequence do not show
    ''' here.
    ''' </summary>
    Public Sub New(items As IEnumerable(Of ZipDiff))
        MyBase.New(items)
    End Sub
End Class
Public Class ZipDiff
    ''' <summary>
    ''' Never null. Nested diffs form a tree under this entry.
    ''' </summary>
    Private _InnerDiffs As New ZipDiffCollection()
    Private _DiffPath As String
    ''' <summary>
    ''' Byte arrays are stored by reference, not copied.
    ''' </summary>
    Private _Actual As Byte()
    Private _Expected As Byte()
    Private _DiffType As ZipDiffType
    Public ReadOnly Property InnerDiffs As ZipDiffCollection
        Get
            Return _InnerDiffs
        End Get
    End Property
    Public ReadOnly Property DiffPath As String
        Get
            Return _DiffPath
        End Get
    End Property
    Public ReadOnly Property Actual As Byte()
        Get
            Return _Actual
        End Get
    End Property
    Public ReadOnly Property Expected As Byte()
        Get
            Return _Expected
        End Get
    End Property
    Public ReadOnly Property DiffType As ZipDiffType
        Get
            Return _DiffType
        End Get
    End Property
    Public Sub New(diffPath As String,
                   actual As Byte(),
                   expected As Byte(),
                   type As ZipDiffType)
        ' Nothing gives an empty InnerDiffs list rather than a null one.
        Me.New(diffPath, actual, expected, type, Nothing)
    End Sub
    ''' <summary>
    ''' Child ZipDiff objects are added by reference, so they are shared with the passed sequence;
    ''' an empty sequence leaves the list empty.
    ''' </summary>
    Public Sub New(diffPath As String,
                   actual As Byte(),
                   expected As Byte(),
                   diffType As ZipDiffType,
                   innerDiffs As IEnumerable(Of ZipDiff))
        _DiffPath = diffPath
        _Actual = actual
        _Expected = expected
        _DiffType = diffType
        If innerDiffs IsNot Nothing Then
            Me.InnerDiffs.AddRange(innerDiffs)
        End If
    End Sub
End Class
End Namespace
