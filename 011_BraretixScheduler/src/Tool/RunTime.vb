' Shared helpers for a Windows Forms scheduler UI: timer and disposal utilities, equality and byte
' comparison, control-tree logging, and reflection-based field updates. They also cover
' sorted-dictionary access, version and numeric string handling, a DPI registry read, and
' generation of attribute-decorated member source text. The only mutable shared state is the pair
' of EventAgent dictionaries. EventAgents creates that pair lazily, IsValidTypeKey reads through
' it, and Clear empties it without replacing it. MenuGenerator emits Byte.MaxValue as the "Any"
' item, matching CompareValue, which treats 255 as comparable only to itself.
Imports Braretix.Scheduler.Utils
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.UI.Managers
Imports Infragistics.Win.Misc
Imports Braretix.Scheduler.UI.Views
Imports System.ComponentModel
Imports NLog
Imports Braretix.Scheduler.Model.Enums

Namespace Tool

    Friend NotInheritable Class RunTime
        Protected Shared Property Logger As Logger = LogManager.GetLogger(LoggerNameProvider.Model)
        ''' <summary>
        ''' Two slots, indexes 0 and 1, filled together by EventAgents; any other index throws
        ''' IndexOutOfRangeException.
        ''' </summary>
        Private Shared m_EventAgents(1) As Dictionary(Of String, EventAgent)

#Region "Timer"

        ''' <summary>
        ''' The timer starts disabled, so callers must enable it; the container disposes it with its
        ''' components.
        ''' </summary>
        Public Shared Function GetNewTimer(ByVal components As IContainer, ByVal interval As Long) As Timer
            Return New Timer(components) With {
                .Enabled = False,
                .Interval = interval
            }
        End Function

        ''' <summary>
        ''' Exceptions from Dispose are swallowed. Returning Nothing lets callers write x =
        ''' Dispose(x) to release and clear a reference in one step.
        ''' </summary>
        Public Shared Function Dispose(value As Object) As Object
            If value IsNot Nothing AndAlso TypeOf value Is IDisposable Then
                Try
                    CType(value, IDisposable).Dispose()
                Catch ex As Exception

                End Try
            End If
            Return Nothing
        End Function

        Public Shared Function IsEqualTo(ByVal value1 As Object, ByVal value2 As Object) As Boolean
            ' Nothing equals only Nothing; otherwise value1's own Equals decides, so the result
            ' may differ if the arguments are swapped.
            If value1 Is Nothing Then
                Return value2 Is Nothing
            Else
                Return value1.Equals(value2)
            End If

        End Function

#End Region

#Region "Property"

#Region "Object context"

        ''' <summary>
        ''' Logs one line per control from ctrl up to its top-level parent by recursing through
        ''' Parent, adding the padding property that fits each container type.
        ''' </summary>
        Public Shared Sub PrintParentPath(ByVal ctrl As Control)
            If TypeOf ctrl Is Panel Then
                Logger.Debug(String.Format("TypeName({1}) = {0} (Height = {2}) Padding = {3}", TypeName(ctrl), ctrl.Name, ctrl.Height, CType(ctrl, Panel).Padding.ToString()))
            ElseIf TypeOf ctrl Is UserControl Then
                Logger.Debug(String.Format("TypeName({1}) = {0} (Height = {2}) Padding = {3}", TypeName(ctrl), ctrl.Name, ctrl.Height, CType(ctrl, UserControl).Padding.ToString()))
            ElseIf TypeOf ctrl Is UltraGroupBox Then
                Logger.Debug(String.Format("TypeName({1}) = {0} (Height = {2}) Padding = {3}", TypeName(ctrl), ctrl.Name, ctrl.Height, CType(ctrl, UltraGroupBox).ContentPadding.ToString()))
            Else
                Logger.Debug(String.Format("TypeName({1}) = {0} (Height = {2})", TypeName(ctrl), ctrl.Name, ctrl.Height))
            End If
            If ctrl.Parent IsNot Nothing Then
                PrintParentPath(ctrl.Parent)
            End If
        End Sub

        ''' <summary>
        ''' Depth-first search by reference identity through every nested Controls collection; the
        ''' Boolean result comes back boxed as Object.
        ''' </summary>
        Public Shared Function IsControlIncluded(ByVal value As Control, ByVal items As Control.ControlCollection) As Object
            For Each ctrl As Control In items
                If ctrl Is value Then Return True
                If IsControlIncluded(value, ctrl.Controls) Then
                    Return True
                End If
            Next
            Return False
        End Function
#End Region

        Public Shared Function ObjectToString(value As Object) As String
            If value Is Nothing Then
                Return "Nothing"
            Else
                Return value.ToString()
            End If
        End Function

        ''' <summary>
        ''' Writes value into the private field named "m_" plus name (e.g. "Title" sets m_Title)
        ''' only when IsEqualTo says it differs, returning True in that case. The field is looked up
        ''' on T, not on owner's runtime type; lookup or set failures are logged and yield False.
        ''' </summary>
        Public Shared Function OnPropertyChanging(Of T)(ByVal owner As T, ByVal reference As Object, ByVal value As Object, ByVal name As String) As Boolean
            Try
                If Not RunTime.IsEqualTo(reference, value) Then
                    GetType(T).InvokeMember("m_" & name, System.Reflection.BindingFlags.Instance Or
                                  System.Reflection.BindingFlags.NonPublic Or
                                  System.Reflection.BindingFlags.SetField, Nothing, owner, New Object() {value})
                    Return True
                End If
            Catch ex As Exception
                Logger.Error("", ex)
            End Try

            Return False
        End Function
#End Region

#Region "Compare value"

        ''' <summary>
        ''' 255 acts as a special value: (255,255) gives Equals, (255,3) and (3,255) give None,
        ''' while (3,7) gives Less and (7,3) Greater.
        ''' </summary>
        Public Shared Function CompareValue(ByVal value1 As Byte, ByVal value2 As Byte) As CompareResult
            Select Case value1
                Case 255
                    Return IIf(value1 = value2, CompareResult.Equals, CompareResult.None)
                Case Else
                    If value2 = 255 Then
                        Return CompareResult.None
                    Else
                        If value1 < value2 Then
                            Return CompareResult.Less
                        ElseIf value1 = value2 Then
                            Return CompareResult.Equals
                        Else
                            Return CompareResult.Greater
                        End If
                    End If
            End Select
        End Function

#End Region

        Public Shared ReadOnly Property EventAgents(ByVal index As Integer) As Dictionary(Of String, EventAgent)
            Get
                ' Both slots are created together the first time either is requested, so later
                ' calls reuse the same instances.
                If m_EventAgents(index) Is Nothing Then
                    m_EventAgents(0) = New Dictionary(Of String, EventAgent)
                    m_EventAgents(1) = New Dictionary(Of String, EventAgent)
                End If
                Return m_EventAgents(index)
            End Get
        End Property
        Public Shared Function IsValidTypeKey(ByVal index As Integer, ByVal key As String) As Boolean
            Return Not String.IsNullOrEmpty(key) AndAlso EventAgents(index).ContainsKey(key)
        End Function
        Public Shared Sub Clear()
            ' Skips clearing when the dictionaries were never created; otherwise it empties them
            ' in place, so references obtained earlier stay valid.
            If m_EventAgents IsNot Nothing AndAlso m_EventAgents.Length <> 0 AndAlso m_EventAgents(0) IsNot Nothing Then
                m_EventAgents(0).Clear()
                m_EventAgents(1).Clear()
            End If
        End Sub

        Public Shared Function GetFirstItemInDictionary(Of T, G)(ByVal items As SortedDictionary(Of T, G)) As G
            ' Returns the entry with the smallest key; an empty dictionary falls through and
            ' yields the default of G.
            For Each key As T In items.Keys
                Return items.Item(key)
            Next key
        End Function

        Public Shared Function GetLastItemInDictionary(Of T, G)(ByVal items As SortedDictionary(Of T, G)) As G
            If items Is Nothing OrElse items.Count = 0 Then
                Return Nothing
            End If

            Dim lastKey As T = Nothing
            ' SortedDictionary enumerates keys in ascending order, so the last key visited is the
            ' largest.
            For Each _key As T In items.Keys
                lastKey = _key
            Next
            Return items.Item(lastKey)
        End Function

        Public Shared Function ApplicationFileVersion(ByVal numberDigit As Integer) As String
            Dim version As String = FileVersionInfo.GetVersionInfo(Reflection.Assembly.GetExecutingAssembly().Location).ProductVersion
            ' Keeps the first numberDigit dot-separated parts, e.g. a four-part a.b.c.d with
            ' numberDigit 2 builds "a.b." and the trim gives "a.b"; asking for more parts than
            ' exist throws.
            Dim arr As String() = version.Split("."c)
            Dim result = String.Empty
            For i = 0 To numberDigit - 1
                result = result & arr(i) & "."
            Next
            Return result.Trim("."c)
        End Function

#Region "Object Menu Items"

        Public Shared Function IsValueInteger(ByVal value As String) As Boolean
            If String.IsNullOrEmpty(value) OrElse Not IsNumeric(value) Then
                Return False
            Else
                ' Trim drops leading and trailing minus signs so "-12" passes, while any other
                ' non-digit such as the dot in "1.5" fails the loop.
                value = value.Trim("-"c)
                For i = 0 To value.Length - 1
                    Dim charvalue = Asc(value.Substring(i, 1)) - Asc("0"c)
                    If charvalue < 0 OrElse charvalue > 9 Then Return False
                Next
            End If
            Return True
        End Function

        Public Shared Function IsNumericValue(ByVal value As Object) As Boolean
            If (String.IsNullOrEmpty(value) OrElse Not IsNumeric(value)) Then Return False
            Return True
        End Function

#End Region

        Public Shared Function GetCurrentDpiInRegistry() As Integer
            ' Yields 0 when the value is absent, through the "0" default or CInt of Nothing.
            Return CInt(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Control Panel\Desktop\WindowMetrics", "AppliedDPI", "0"))
        End Function

        Public Shared Function MemberAttribute(ByVal attributeName As String, ByVal itemName As String, displayname As String,
                               ByVal index As Integer, ByVal parentId As ToolIds, ByVal typeName As String, ByVal typeToolName As String)
            ' With index 3, parentId X and typeName Ty, the output is `<Attr(Ty.Item3, "1903",
            ' ToolIds.X, GetType(TT)) > _`, then a line `Item3 = 3`, then a blank line.
            Return String.Format("<{0}({3}.{1}, ""{2}"", {5}, GetType({6})) > _{7}{1} = {4}{7}{7}",
                                                                                attributeName,
                                                                                itemName,
                                                                                displayname,
                                                                                typeName,
                                                                                index, "ToolIds." & parentId.ToString(),
                                                                                typeToolName,
                                                                                Environment.NewLine)
        End Function

        Public Shared Function MenuGenerator(ByVal attributeName As String, ByVal typeName As String, toolTypeName As String, ByVal parentId As ToolIds) As String
            Dim result As String = String.Empty
            ' The Byte loop stops at 254, so it never increments past Byte.MaxValue; items get
            ' display names 1900 through 2154.
            For i As Byte = 0 To Byte.MaxValue - 1
                result = result & MemberAttribute(attributeName, "Item" & i, (i + 1900).ToString(), i, parentId, typeName, toolTypeName)
            Next

            ' The final item, 255, is labelled "Any" instead of a year.
            result = result & MemberAttribute(attributeName, "Item" & Byte.MaxValue, "Any", Byte.MaxValue, parentId, typeName, toolTypeName)
            Return result
        End Function

    End Class
End Namespace
