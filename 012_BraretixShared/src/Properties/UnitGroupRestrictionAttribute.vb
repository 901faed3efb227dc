Namespace Properties

    ''' <summary>
    ''' Attribute used to define one or more "unit groups" to restrict the allowed units of a parameter.
    ''' </summary>
    ''' <remarks></remarks>
    <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, AllowMultiple:=False)> _
    Public NotInheritable Class UnitGroupRestrictionAttribute : Inherits Attribute

#Region " Private Members "

        ''' <summary>
        ''' The group names list.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_GroupNames As List(Of String)

#End Region 'Private Members

#Region " Properties "

        ''' <summary>
        ''' Gets the group names list.
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly Property GroupNames() As List(Of String)
            Get
                ' Returns the stored list itself, so a caller that edits it changes this attribute
                ' instance.
                Return Me.m_GroupNames
            End Get
        End Property

#End Region 'Properties

#Region " Public Methods "

        ''' <summary>
        ''' Initializes a new instance of the GroupRestriction class.
        ''' </summary>
        ''' <param name="groupNames">A list of group names (in an array)</param>
        Public Sub New(ByVal groupNames As String)

            Me.m_GroupNames = New List(Of String)

            ' Trimming happens after splitting, so "a, ,b" gives "a", "" and "b", while "a,,b"
            ' gives only "a" and "b". Passing Nothing throws NullReferenceException.
            For Each groupName As String In groupNames.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
                Me.m_GroupNames.Add(groupName.Trim())
            Next 'groupName

        End Sub 'New

#End Region 'Public Methods

    End Class 'UnitGroupRestrictionAttribute

End Namespace 'Braretix.Shared.Properties
