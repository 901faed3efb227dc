Namespace Configuration.IP

    ''' <summary>
    ''' Names the class that picks the editor of a property in the property grid.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False)>
    Public NotInheritable Class EditorTypeResolverAttribute
        Inherits Attribute

        Private ReadOnly m_ResolverType As Type

        Public Sub New(ByVal resolverType As Type)
            m_ResolverType = resolverType
        End Sub

        Public ReadOnly Property ResolverType As Type
            Get
                Return m_ResolverType
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Picks the editor of a schedule's XML configuration; the UI supplies the editor itself.
    ''' </summary>
    Public Class ScheduleXmlResourcePropertyEditorTypeResolver
    End Class

End Namespace
