Namespace Configuration.Common


    ''' <summary>
    ''' Marks a class as usable by the resource configurator, at most once per class.
    ''' ManageRelations is fixed when the attribute is created.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)>
    Public Class ResourceConfiguratorEligibilityAttribute
        Inherits Attribute

        Public ReadOnly Property ManageRelations As Boolean
            Get
                Return m_ManageRelations
            End Get
        End Property

        Private m_ManageRelations As Boolean

        ''' <summary>
        ''' Creates a new instance of the ResourceConfiguratorEligibilityAttribute class with the specified parameters.
        ''' </summary>
        Public Sub New(manageRelations As Boolean)
            Me.m_ManageRelations = manageRelations
        End Sub
    End Class


    ''' <summary>
    ''' Gives the component name a configuration class belongs to, at most once per class. The name
    ''' is stored as passed, including Nothing.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)>
    Public Class ResourceConfigurationInfoAttribute
        Inherits Attribute

        Public ReadOnly Property ComponentName As String
            Get
                Return m_ComponentName
            End Get
        End Property
        Private m_ComponentName As String

        ''' <summary>
        ''' Creates a new instance of the ResourceConfigurationInfoAttribute class with the specified parameters.
        ''' </summary>
        ''' <param name="componentName">The name of the shape</param>
        Public Sub New(componentName As String)
            m_ComponentName = componentName
        End Sub
    End Class

End Namespace
