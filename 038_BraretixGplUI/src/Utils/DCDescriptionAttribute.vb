' Description attribute that stores a resource id and swaps in the matching UI string resource
' text the first time the description is read.
Namespace Utils
''' <summary>
''' This attribute use the string resource initialized with the provided value
''' </summary>
<AttributeUsage(AttributeTargets.All)> _
Public Class DCDescriptionAttribute
    Inherits System.ComponentModel.DescriptionAttribute

    Private m_resxId As String
    ''' <summary>
    ''' Set after the first lookup, so the resource manager is asked only once per attribute
    ''' instance.
    ''' </summary>
    Private m_valueReplaced As Boolean

    Public Sub New(ByVal resxId As String)
        m_resxId = resxId
    End Sub

    Public Overrides ReadOnly Property Description() As String
        Get
            ' The lookup is deferred to the first read and its result stored in DescriptionValue,
            ' so later reads return the stored text.
            If (Not m_valueReplaced) Then
                DescriptionValue = My.Resources.UI_Strings.ResourceManager.GetString(m_resxId)
                m_valueReplaced = True
            End If
            Return MyBase.Description
        End Get
    End Property
End Class
End Namespace
