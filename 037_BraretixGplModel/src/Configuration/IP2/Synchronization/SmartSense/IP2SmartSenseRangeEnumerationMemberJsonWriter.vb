' Writes a range enumeration member to JSON as a "type" of "RangeValue" plus its start and end
' values. When asked to create a container, the member is written under a new property named after
' its TextValue. That name gets a number appended until it differs from every sibling property
' name, ignoring case.
Imports Braretix.Gpl.Model.UI
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Json
Imports Newtonsoft.Json.Linq
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Shared.Collections

Namespace Configuration.IP2.Synchronization.SmartSense


Public Class IP2SmartSenseRangeEnumerationMemberJsonWriter
    Inherits GenericJsonWriter(Of RangeEnumerationMember)

    Protected Overrides Function InternalWriteToJToken(ByVal node As Newtonsoft.Json.Linq.JToken, ByVal createContainerNode As Boolean) As Newtonsoft.Json.Linq.JToken
        ' Without a container, the three elements are written directly into the node the caller
        ' passed in.
        Dim level As JToken = If(createContainerNode, CreateMemberNode(node, ObjectToWrite.TextValue), node)

        WriteElementValueFromPath(level, "type", "RangeValue")
        WriteElementValueFromPath(level, "start-value", ObjectToWrite.StartValue)
        WriteElementValueFromPath(level, "end-value", ObjectToWrite.EndValue)

        Return level
    End Function

    Private Function CreateMemberNode(ByVal node As Newtonsoft.Json.Linq.JToken, ByVal memberName As String) As Newtonsoft.Json.Linq.JProperty
        Dim propertyName As String = memberName
        Dim c As JContainer, repetition As Integer = 0
        ' Requires the node to be a JProperty when a container is requested; any other token makes
        ' this cast throw. A property with no value skips the uniqueness check.
        c = CType(CType(node, JProperty).Value, JContainer)
        If (c IsNot Nothing) Then
            ' The comparison ignores case. With siblings "Low" and "low 1", a member named "LOW"
            ' first tries "LOW 1" and ends as "LOW 2".
            While (c.Children(Of JProperty)().Any(Function(p As JProperty) String.Equals(p.Name, propertyName, StringComparison.CurrentCultureIgnoreCase)))
                repetition += 1
                ' The suffix is always added to the original member name, so names grow as "X 1",
                ' "X 2" and never "X 1 2".
                propertyName = String.Format("{0} {1}", memberName, repetition)
            End While
        End If

        Return AppendProperty(node, propertyName)
    End Function
End Class
End Namespace
