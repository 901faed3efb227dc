' Device template component that lists LonMark profile objects by id. It keeps the raw
' pipe-separated ids attribute and a main value from the template node, and splits the ids only
' when asked.
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates

Namespace Platforms.ShortStack
    Public Class LonMarkProfileComponent
        Inherits DeviceTemplateComponent

        Private m_LonMarkProfileObjectIds As String = String.Empty
        Private m_Main As Integer

        Public ReadOnly Property LonMarkProfileObjectIds As String
            Get
                Return m_LonMarkProfileObjectIds
            End Get
        End Property

        Sub New(ByVal node As System.Xml.XmlNode, ByVal template As DeviceTemplate)
            MyBase.New(node, template)
            m_LonMarkProfileObjectIds = template.TemplateManager.GetAttributeValue("ids", node, String.Empty)
            ' When main is absent, the fallback -1 is used; CInt converts whatever comes back, so
            ' non-integer text throws.
            m_Main = CInt(template.TemplateManager.GetAttributeValue("main", node, -1))
        End Sub

        ''' <summary>
        ''' Returns Nothing, not an empty array, when no ids were given. For example, "3|7" yields
        ''' {"3","7"}, and "3||7" keeps an empty middle element.
        ''' </summary>
        Public Function GetLonMarkProfileObjectIds() As String()
            If String.IsNullOrEmpty(LonMarkProfileObjectIds) Then
                Return Nothing
            Else
                Return LonMarkProfileObjectIds.Split("|"c)
            End If
        End Function

        Public ReadOnly Property Main As Integer
            Get
                Return m_Main
            End Get
        End Property

    End Class

End Namespace
