' Describes a file-backed template component. The constructor reads a file path and three flags
' from the component's XML node, on top of the base component data. The path may hold lowercase
' brace placeholders, which FormatParameters fills from a dictionary keyed by format parameter;
' GetFormatedFilePath applies it to this component's own path. GetAssociatedResourceType links the
' component to a platform resource type by matching names, and CreateResource builds an instance
' of that type.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Xml

Namespace Platforms.Common.DeviceTemplates
Public Class DeviceFileComponent
    Inherits DeviceTemplateComponent

    Public ReadOnly Property FilePath() As String
    Public ReadOnly Property UseUpdateFile As Boolean
    Public ReadOnly Property CanCreateFile As Boolean
    Public ReadOnly Property CanDeleteFile As Boolean


    Public Sub New(node As System.Xml.XmlNode, template As DeviceTemplate)
        MyBase.New(node, template)
        FilePath = XmlTools.GetAttributeValue("filePath", node, String.Empty)
        ' When these attributes are absent, UseUpdateFile is False while CanCreateFile and
        ' CanDeleteFile are True; CBool turns the attribute value into a Boolean.
        UseUpdateFile = CBool(XmlTools.GetAttributeValue("useUpdateFile", node, False))
        CanCreateFile = CBool(XmlTools.GetAttributeValue("canCreateFile", node, True))
        CanDeleteFile = CBool(XmlTools.GetAttributeValue("canDeleteFile", node, True))
    End Sub

    Public Shared Function ContainsParameter(filePath As String) As Boolean
        ' Only an opening brace is looked for, so "a{b" counts as parameterised even with no
        ' closing brace.
        If (filePath.Contains("{")) Then
            Return True
        End If
        Return False
    End Function

    Public Shared Function FormatParameters(filePathFormat As String, parameterValues As Dictionary(Of DeviceFileComponentFormatParameter, String)) As String
        Dim path As String = filePathFormat

        For Each param As DeviceFileComponentFormatParameter In parameterValues.Keys
            ' A tag is the parameter's name, lowercased, in braces, and Replace is case-sensitive.
            ' A key named Index replaces "{index}" but leaves "{Index}", and tags with no
            ' dictionary entry stay in the result.
            dim tag as String = "{" & param.ToString.ToLower & "}"
            Path = path.Replace(tag, parameterValues(param))
        Next
        Return path
    End Function

    Public Function GetFormatedFilePath(parameterValues As Dictionary(Of DeviceFileComponentFormatParameter, String)) As String
        Return FormatParameters(FilePath, parameterValues)
    End Function

    Public Function GetAssociatedResourceType(platform As Platform) As Type
        For Each t As Type In platform.GetAllResourceTypes()
            If (t.IsDefined(GetType(ResourceConfigurationInfoAttribute), True)) Then
                ' Only the first attribute instance is compared, ignoring case against this
                ' component's Name, and the first matching type in the platform's order wins.
                Dim attr As ResourceConfigurationInfoAttribute = DirectCast(t.GetCustomAttributes(GetType(ResourceConfigurationInfoAttribute), True)(0), ResourceConfigurationInfoAttribute)
                If (String.Equals(attr.ComponentName, Me.Name, StringComparison.InvariantCultureIgnoreCase)) Then
                    Return t
                End If
            End If
        Next
        Return Nothing
    End Function

    Public Function CreateResource(platform As Platform) As AdvancedConfigurableResource
        Return CreateResource(platform, -1)
    End Function

    Public Function CreateResource(platform As Platform, index As Integer) As AdvancedConfigurableResource
        Dim resourceType As Type = GetAssociatedResourceType(platform)
        If (resourceType IsNot Nothing) Then
            ' The resource type needs a constructor taking one Integer; the single-argument
            ' overload passes -1.
            Return DirectCast(Activator.CreateInstance(resourceType, index), AdvancedConfigurableResource)
        End If
        Return Nothing
    End Function
End Class
End Namespace
