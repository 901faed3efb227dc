Namespace Properties

    ''' <summary>
    ''' Signs a property as a value-pointer that should be merged into the parent.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=False)> _
	Public NotInheritable Class MergeInParentAttribute
		Inherits Attribute
		Implements IBooleanAttribute

        ''' <summary>
        ''' Fixed at construction; there is no setter.
        ''' </summary>
        Private m_MergeInParent As Boolean
        Public ReadOnly Property MergeInParent() As Boolean
            Get
                Return m_MergeInParent
            End Get
        End Property

        ''' <summary>
        ''' Creates a new instance of the attribute.
        ''' </summary>
        ''' <param name="mergeInParent">Indicates if the property must be merged into the parent object.</param>
        Public Sub New(Optional ByVal mergeInParent As Boolean = True)
            Me.m_MergeInParent = mergeInParent
        End Sub

#Region "IBooleanAttribute Implementation"

        ''' <summary>
        ''' Lets code working through IBooleanAttribute read MergeInParent without knowing this
        ''' type.
        ''' </summary>
        Private ReadOnly Property IBooleanAttribute_IsTrue As Boolean Implements IBooleanAttribute.IsTrue
            Get
                Return Me.MergeInParent
            End Get
        End Property

#End Region

    End Class

End Namespace
