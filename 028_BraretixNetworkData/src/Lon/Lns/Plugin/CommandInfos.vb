' Three kinds of plug-in command differ only in where they are put: device templates, LonMark
' objects that meet text conditions, or the object server and networks. Each fixes or takes its
' CommandScope and passes it to the base constructor. Each Clone rebuilds the command for another
' owner from this one's values, then calls CopyTo on the copy. The handlers at the end keep one
' list per scope in step with the collection, using the command's Scope as the key.
Imports Braretix.Shared.Collections

Namespace Lon.Lns.Plugin

    ''' <summary>
    ''' A plug-in command put on device templates.
    ''' </summary>
    Public Class DeviceCommandInfo
        Inherits CommandInfo

        Public Sub New(ByVal owner As PluginInfo, ByVal commandName As String, ByVal description As String, ByVal classId As LnsClassId, ByVal commandId As CommandId, ByVal defaultCommand As Boolean)
            ' The scope is fixed to Device. Callers cannot choose it.
            MyBase.New(owner, commandName, description, classId, commandId, CommandScope.Device, defaultCommand)
        End Sub

        Public Overrides Function Clone(ByVal owner As PluginInfo) As LnsObjectCreationInfo
            Dim result As New DeviceCommandInfo(owner, Name, Description, LnsObjectClassId, CommandId, DefaultCommandFlag)
            Me.CopyTo(result)
            Return result
        End Function

    End Class

    ''' <summary>
    ''' A plug-in command put on the LonMark objects of device templates that meet all its
    ''' conditions, each written "Property=Value" (e.g. "TypeIndex=20000").
    ''' </summary>
    Public Class LonMarkObjectCommandInfo
        Inherits CommandInfo

        Private m_Conditions As New List(Of String)

        Public Sub New(ByVal owner As PluginInfo, ByVal commandName As String, ByVal description As String, ByVal classId As LnsClassId, ByVal commandId As CommandId, ByVal defaultCommand As Boolean)
            MyBase.New(owner, commandName, description, classId, commandId, CommandScope.LonMarkObject, defaultCommand)
        End Sub

        Public Sub AddCondition(ByVal condition As String)
            ' Conditions are stored as given and parsed only when they are matched.
            m_Conditions.Add(condition)
        End Sub

        ''' <summary>
        ''' True when each condition's property of lonMarkObject reads as the condition's value.
        ''' </summary>
        Public Function ConditionMatchs(ByVal lonMarkObject As Object) As Boolean
            For Each condition As String In m_Conditions
                ' The split stops at the first "=", so "TypeIndex=20000" gives "TypeIndex" and
                ' "20000", while "A=b=c" gives "A" and "b=c".
                Dim parts() As String = condition.Split(New Char() {"="c}, 2)
                ' The property is found by its exact name on the object's runtime type, so any
                ' object type with that property can be tested.
                Dim [property] As Reflection.PropertyInfo = lonMarkObject.GetType().GetProperty(parts(0).Trim())
                If [property] Is Nothing Then Return False
                Dim value As Object = [property].GetValue(lonMarkObject, Nothing)
                ' Values are compared as text ignoring case. For example, an Integer property of
                ' 20000 reads "20000" and matches "20000". A Nothing value never matches.
                If value Is Nothing OrElse Not String.Equals(value.ToString(), parts(1).Trim(), StringComparison.OrdinalIgnoreCase) Then Return False
            Next
            ' With no conditions, the loop does not run and every object matches.
            Return True
        End Function

        Public Overrides Function Clone(ByVal owner As PluginInfo) As LnsObjectCreationInfo
            Dim result As New LonMarkObjectCommandInfo(owner, Name, Description, LnsObjectClassId, CommandId, DefaultCommandFlag)
            Me.CopyTo(result)
            ' The copy gets its own list, so conditions added to either command later do not reach
            ' the other.
            result.m_Conditions.AddRange(m_Conditions)
            Return result
        End Function

    End Class

    ''' <summary>
    ''' A plug-in command put on the object server or on a network (e.g. the register command).
    ''' </summary>
    Public Class SystemCommandInfo
        Inherits CommandInfo

        Public Sub New(ByVal owner As PluginInfo, ByVal commandName As String, ByVal classId As LnsClassId, ByVal commandId As CommandId, ByVal commandScope As CommandScope)
            ' The scope comes from the caller, and no description or default flag is passed,
            ' unlike the device and LonMark object commands.
            MyBase.New(owner, commandName, classId, commandId, commandScope)
        End Sub

        Public Overrides Function Clone(ByVal owner As PluginInfo) As LnsObjectCreationInfo
            Dim result As New SystemCommandInfo(owner, Name, LnsObjectClassId, CommandId, Scope)
            Me.CopyTo(result)
            Return result
        End Function

    End Class

    Partial Public Class CommandInfoCollection

        ''' <summary>
        ''' Keeps the lists by scope in step with the collection.
        ''' </summary>
        Private Sub CommandInfoCollection_Inserted(ByVal sender As Object, ByVal e As PowerListEventArgs(Of CommandInfo))
            ScopeList(e.Element).Add(e.Element)
        End Sub

        Private Sub CommandInfoCollection_Removed(ByVal sender As Object, ByVal e As PowerListEventArgs(Of CommandInfo))
            ' Removal looks the list up by Scope again, so a command must keep the scope it had
            ' when inserted.
            ScopeList(e.Element).Remove(e.Element)
        End Sub

        Private Function ScopeList(ByVal command As CommandInfo) As PowerList(Of CommandInfo)
            Select Case command.Scope
                Case CommandScope.Device
                    Return m_DeviceCommands
                Case CommandScope.LonMarkObject
                    Return m_LonMarkObjectCommands
                Case CommandScope.System
                    Return m_SystemCommands
                ' Every scope other than Device, LonMarkObject and System lands here, such as the
                ' ObjectServer scope of the register command.
                Case Else
                    Return m_ObjectServerCommands
            End Select
        End Function

    End Class

End Namespace
