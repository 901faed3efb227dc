''' <summary>
''' A description attribute that resolves a resource key the first time Description is read. It
''' falls back to the key itself when the lookup gives nothing or an empty string.
''' </summary>
<AttributeUsage(AttributeTargets.All)> _
Public Class DCDescriptionAttribute
    Inherits System.ComponentModel.DescriptionAttribute

    Public Sub New(ByVal resxId As String)
        m_ResxId = resxId
    End Sub

    Private m_ResxId As String

    Private m_ValueReplaced As Boolean

    Public Overrides ReadOnly Property Description() As String
        Get
            If Not m_ValueReplaced Then
                Dim s As String = My.Resources.Model_Strings.ResourceManager.GetString(m_ResxId)
                If String.IsNullOrEmpty(s) Then
                    DescriptionValue = m_ResxId
                Else
                    DescriptionValue = s
                End If
                ' This is set once, so the lookup runs only on the first read.
                m_ValueReplaced = True
            End If
            Return MyBase.Description
        End Get
    End Property

End Class
