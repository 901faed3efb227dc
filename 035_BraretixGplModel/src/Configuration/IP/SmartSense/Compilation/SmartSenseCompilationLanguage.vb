' Collects the languages a SmartSense compilation needs, each SmartSenseCompilationLanguage
' pairing one SmartSenseLanguageInfo with the set of module resources that use it. AddLanguage
' keys entries by the language's display name value, so modules sharing a language end up on one
' entry. The collection writer ranks entries by display name. For each entry it marks the language
' file and its CRC as visible or hidden according to its two switches before the language itself
' is written. It then restores the visible-file, hidden-CRC marking in a Finally block.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Layout
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports System.Xml
Imports System.Linq

Namespace Configuration.IP.SmartSense.Compilation

    <ObjectXmlWriter(GetType(SmartSenseCompilationLanguageXmlWriter))>
    Public Class SmartSenseCompilationLanguage : Implements IWritableObject

        Public ReadOnly Property Language As SmartSenseLanguageInfo
            Get
                Return m_Language
            End Get
        End Property
        ''' <summary>
        ''' Set once by the constructor and never reassigned, so an entry keeps the same language
        ''' for its whole life.
        ''' </summary>
        Private m_Language As SmartSenseLanguageInfo

        Public ReadOnly Property Modules As HashSet(Of SmartSenseModuleResource)
            Get
                Return m_Modules
            End Get
        End Property
        ''' <summary>
        ''' A HashSet, so adding the same module twice leaves a single copy.
        ''' </summary>
        Private m_Modules As HashSet(Of SmartSenseModuleResource) = New HashSet(Of SmartSenseModuleResource)()


        Public Sub New(language As SmartSenseLanguageInfo)
            m_Language = language
        End Sub
    End Class

    <XmlElementName("Languages")>
    <ObjectXmlWriter(GetType(SmartSenseCompilationLanguageCollectionXmlWriter))>
    Public Class SmartSenseCompilationLanguageCollection : Implements ICollection(Of SmartSenseCompilationLanguage)
        Implements IWritableObject

        Private m_Elements As New List(Of SmartSenseCompilationLanguage)

        Public ReadOnly Property Count As Integer Implements ICollection(Of SmartSenseCompilationLanguage).Count
            Get
                Return m_Elements.Count
            End Get
        End Property

        Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of SmartSenseCompilationLanguage).IsReadOnly
            Get
                Return False
            End Get
        End Property

        Public Sub Add(element As SmartSenseCompilationLanguage) Implements ICollection(Of SmartSenseCompilationLanguage).Add
            If element Is Nothing Then
                Throw New ArgumentNullException("element", "Collection element cannot be null")
            End If

            ' Language not added yet
            If Not Contains(element) Then
                ' Duplicates are judged by display name text, not identity: two distinct entries
                ' whose languages carry the same name cannot coexist, and the second Add throws.
                Dim clanguage = m_Elements.FirstOrDefault(Function(v) v.Language.DisplayName.Value = element.Language.DisplayName.Value)
                If clanguage IsNot Nothing AndAlso Not clanguage Is element Then
                    Throw New InvalidOperationException("Invalid compilation language duplicate.")
                End If
                m_Elements.Add(element)
            End If
        End Sub

        Public Function AddLanguage(language As SmartSenseLanguageInfo, [module] As SmartSenseModuleResource) As SmartSenseCompilationLanguage
            ' A null language returns Nothing without changing the collection. For example,
            ' modules M1 and M2 using languages with the same display name produce one entry whose
            ' Modules holds M1 and M2, and the first SmartSenseLanguageInfo passed stays as its
            ' Language.
            If language Is Nothing Then
                Return Nothing
            End If
            Dim clanguage = GetCompilationLanguage(language.DisplayName.Value)
            If clanguage IsNot Nothing Then
                clanguage.Modules.Add([module])
                Return clanguage
            Else
                Dim lng = New SmartSenseCompilationLanguage(language)
                lng.Modules.Add([module])
                m_Elements.Add(lng)
                Return lng
            End If
        End Function

        Public Sub Clear() Implements ICollection(Of SmartSenseCompilationLanguage).Clear
            m_Elements.Clear()
        End Sub

        Public Function Remove(element As SmartSenseCompilationLanguage) As Boolean Implements ICollection(Of SmartSenseCompilationLanguage).Remove
            Return m_Elements.Remove(element)
        End Function

        Public Function Contains(element As SmartSenseCompilationLanguage) As Boolean Implements ICollection(Of SmartSenseCompilationLanguage).Contains
            Return m_Elements.Contains(element)
        End Function

        Public Function GetCompilationLanguage(displayName As String) As SmartSenseCompilationLanguage
            ' Plain string equality on the display name value; returns the first match in
            ' insertion order, or Nothing.
            Return m_Elements.FirstOrDefault(Function(v) v.Language.DisplayName.Value = displayName)
        End Function

        Public Function GetCompilationLanguage(language As SmartSenseLanguageInfo) As SmartSenseCompilationLanguage
            ' Reference match on the SmartSenseLanguageInfo object, unlike the name-based overload
            ' above.
            Return m_Elements.FirstOrDefault(Function(v) v.Language Is language)
        End Function

        Public Function GetCompilationLanguages(language As SmartSenseLanguageInfo) As List(Of SmartSenseCompilationLanguage)
            ' Walks this collection's own enumerator and returns, in a new list, every entry
            ' holding this exact language object.
            Return Me.Where(Function(v) v.Language Is language).ToList()
        End Function

        Public Sub CopyTo(array As SmartSenseCompilationLanguage(), arrayIndex As Integer) Implements ICollection(Of SmartSenseCompilationLanguage).CopyTo
            m_elements.CopyTo(array, arrayIndex)
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of SmartSenseCompilationLanguage) Implements IEnumerable(Of SmartSenseCompilationLanguage).GetEnumerator
            Return m_Elements.GetEnumerator()
        End Function

        Private Function IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return m_Elements.GetEnumerator()
        End Function
    End Class

    Public Class SmartSenseCompilationLanguageCollectionXmlWriter : Inherits GenericCollectionXmlWriter(Of SmartSenseCompilationLanguage)

        Public Sub New()
            ' Defaults: the language file is written and its CRC is left out.
            XmlIncludeLanguageFile = True
            XmlIncludeLanguageFileCrc = False
        End Sub

        Public Overrides Function WriteElementToXmlNode(node As XmlNode, element As SmartSenseCompilationLanguage) As XmlNode
            Try
                ' The null-conditional chain lets an element with no language, or a language
                ' lacking the file or CRC property, skip the marking and go straight to the write.
                If element?.Language?.LanguageFile IsNot Nothing Then
                    element.Language.LanguageFile.AddAttribute(New XmlVisibleAttribute(XmlIncludeLanguageFile))
                End If
                If element?.Language?.LanguageFileCrc IsNot Nothing Then
                    element.Language.LanguageFileCrc.AddAttribute(New XmlVisibleAttribute(XmlIncludeLanguageFileCrc))
                End If
                ' The visibility attributes are added before this call so that the write sees
                ' them.
                Return ObjectXmlHelper.WriteToXmlNode(element, node)
            Finally
                ' Runs even if the write throws. It leaves the language file marked visible and
                ' the CRC hidden, matching the constructor defaults, so later writes of the same
                ' language object do not keep this writer's switches.
                If element?.Language?.LanguageFile IsNot Nothing Then
                    element.Language.LanguageFile.AddAttribute(New XmlVisibleAttribute(True))
                End If
                If element?.Language?.LanguageFileCrc IsNot Nothing Then
                    element.Language.LanguageFileCrc.AddAttribute(New XmlVisibleAttribute(False))
                End If
            End Try
        End Function

        Public Property XmlIncludeLanguageFile As Boolean
        Public Property XmlIncludeLanguageFileCrc As Boolean

        Protected Overrides ReadOnly Property ComparisonPredicate As Comparison(Of SmartSenseCompilationLanguage)
            Get
                ' Ranks by display name using String.CompareTo, which follows the current
                ' culture's comparison rules.
                Return Function(item1 As SmartSenseCompilationLanguage, item2 As SmartSenseCompilationLanguage) item1.Language.DisplayName.Value.CompareTo(item2.Language.DisplayName.Value)
            End Get
        End Property

    End Class

    Public Class SmartSenseCompilationLanguageXmlWriter : Inherits SmartSenseObjectGenericXmlWriter(Of SmartSenseCompilationLanguage)

        Protected Overrides Function InternalWriteToXmlNode(node As XmlNode, createContainerNode As Boolean) As XmlNode
            ' Only the language is written. The Modules set is left out, and createContainerNode
            ' is not passed on.
            Return ObjectXmlHelper.WriteToXmlNode(ObjectToWrite.Language, node)
        End Function
    End Class

End Namespace
