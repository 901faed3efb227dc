Imports Braretix.Gpl.UI.UIPlatforms.IP
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers

Namespace Global.Braretix.Gpl.UI
    ''' <summary>
    ''' This class represents a resource wrapped by a resource usage information with properties that can be updated
    ''' at run time.
    ''' </summary>
    ''' <remarks>
    ''' The purpose of this class is to provide additional properties that can be updated at run time.
    ''' </remarks>
    Public Class DynamicResourceWrapper
        Inherits ResourceWrapper

#Region "Fields"

        Private m_DynamicProperties As Dictionary(Of String, Object)

#End Region

#Region "Constructor"

        Public Sub New(ByVal resource As ResourceUsageInfo)
            MyBase.New(resource)
            ' Keys ignore case under the invariant culture, so "Value" and "value" name the same
            ' dynamic property.
            m_DynamicProperties = New Dictionary(Of String, Object)(StringComparer.InvariantCultureIgnoreCase)
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Inserts a new name or overwrites an existing one, so a later refresh replaces the
        ''' earlier value.
        ''' </summary>
        Public Sub AddPropertyValue(ByVal propertyName As String, ByVal propertyValue As Object)
            If Not m_DynamicProperties.ContainsKey(propertyName) Then
                m_DynamicProperties.Add(propertyName, propertyValue)
            Else
                m_dynamicProperties(propertyName) = propertyValue
            End If
        End Sub

        Public Function GetPropertyValue(ByVal propertyName As String, ByVal applyResourceFormat As Boolean) As Object
            If m_DynamicProperties.ContainsKey(propertyName) Then
                Dim propertyValue As Object = m_DynamicProperties(propertyName)
                Dim fValue As Single

                ' Formatting applies only when the stored value parses as a Single and the
                ' resource has both a format and a project; otherwise the raw value is returned.
                If applyResourceFormat AndAlso Single.TryParse(CStr(propertyValue), fValue) AndAlso Resource.ResourceFormat IsNot Nothing AndAlso Resource.Project IsNot Nothing Then
                    Return Resource.ResourceFormat.GetFormattedText(CSng(propertyValue), Resource.Project)
                Else
                    Return propertyValue
                End If
            End If

            ' An unknown property name returns Nothing rather than throwing.
            Return Nothing
        End Function

#End Region

    End Class
End Namespace
