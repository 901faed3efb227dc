' Base for migration handlers that delete unused resources. A subclass fills a type-to-action map
' from the constructor, and Execute runs every action through CleanUp when IsProjectCompatible
' accepts the project. Actions report deletions through the shared m_RemovedResourceCount, which
' NumberOfRemovedResources exposes.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model
Imports Braretix.Shared.Collections

Namespace Configuration
    Public MustInherit Class UnusedResourceCleanUpHandler
        Implements Compatibility.IProjectMigrationHandler

#Region "Fields "
        Private m_CleanUpMethods As Dictionary(Of Type, Action(Of Type)) = New Dictionary(Of Type, Action(Of Type))
        Private m_Project As Project
        ''' <summary>
        ''' Protected so that subclass actions can increment it once per deletion. It is never
        ''' reset, so the count covers every CleanUp run on this instance.
        ''' </summary>
        Protected m_RemovedResourceCount As Integer = 0
#End Region

#Region "Properties "

        Public Property Project() As Project
            Get
                Return m_Project
            End Get
            Set(ByVal value As Project)
                m_Project = value
            End Set
        End Property

        Public ReadOnly Property CleanUpMethods() As Dictionary(Of Type, Action(Of Type))
            Get
                Return m_CleanUpMethods
            End Get
        End Property

        Public ReadOnly Property NumberOfRemovedResources As Integer
            Get
                Return m_RemovedResourceCount
            End Get
        End Property

#End Region

#Region "Constructor "

        Protected Sub New(ByVal project As Project)
            m_Project = project
            ' This overridable call from the constructor runs before the subclass's own field
            ' initializers and constructor body.
            Me.InitializationTypes()

        End Sub

#End Region

#Region "Methods "

        Protected MustOverride Sub InitializationTypes()
        ''' <summary>
        ''' Trailing digits and spaces are trimmed from both names before a case-insensitive
        ''' invariant comparison. So "Timer 3" and "timer12" reduce to "Timer" and "timer" and
        ''' match, while "Timer 3a" does not. A null name throws.
        ''' </summary>
        Protected Function IsNameEquivalent(ByVal name1 As String, ByVal name2 As String) As Boolean
            Dim numbers As Char() = New Char() {"0"c, "1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c, " "c}

            Return String.Equals(name1.TrimEnd(numbers), name2.TrimEnd(numbers), StringComparison.InvariantCultureIgnoreCase)
        End Function

        Public Sub CleanUp()
            ' Each action receives its own dictionary key as its argument.
            For Each cleanaction As KeyValuePair(Of Type, Action(Of Type)) In Me.CleanUpMethods
                cleanaction.Value.Invoke(cleanaction.Key)
            Next
        End Sub
        Protected Function HasResourceUsers(ByVal resource As AdvancedConfigurableResource) As Boolean
            Return resource.ResourceUsers.Count > 0
        End Function
        Public MustOverride Function IsProjectCompatible(ByVal project As Project) As Boolean

        ''' <summary>
        ''' As a migration handler, the clean-up runs on the projects of its platform only.
        ''' </summary>
        Public Sub Execute(ByVal project As Project) Implements Compatibility.IProjectMigrationHandler.Execute
            If IsProjectCompatible(project) Then CleanUp()
        End Sub

#End Region

    End Class
End Namespace
