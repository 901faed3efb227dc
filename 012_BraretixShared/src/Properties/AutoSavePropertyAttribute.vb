Namespace Properties


    ''' <summary>
    ''' Marks the property as one that commands a parameter that should be kept within the object 
    ''' after the user changes it and confirms that she wants to save it. 
    ''' </summary>
    ''' <remarks>
    ''' This "auto-save" feature automatically performs the upload of the parameter that changed. 
    ''' Use this feature carefully. It should only be applied to parameters whose change cannot 
    ''' have any critical effect on the state of the connected device.
    ''' </remarks>
    <AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=False)> _
    Public NotInheritable Class AutoSavePropertyAttribute
        Inherits Attribute
        Implements IBooleanAttribute

        ''' <summary>
        ''' Set only by the constructor and never changed, so each marker keeps the answer it was
        ''' declared with.
        ''' </summary>
        Private m_AutoSave As Boolean

        Public ReadOnly Property AutoSave As Boolean
            Get
                Return m_AutoSave
            End Get
        End Property

        ''' <summary>
        ''' Default constructor
        ''' </summary>
        ''' <param name="autoSave">Indicates whether the parameter should be saved automatically</param>
        Public Sub New(Optional ByVal autoSave As Boolean = True)
            m_AutoSave = autoSave
        End Sub

#Region "IBooleanAttribute Implementation"

        ''' <summary>
        ''' Explicit implementation, so code that handles any IBooleanAttribute reads AutoSave
        ''' without knowing this type.
        ''' </summary>
        Private ReadOnly Property IBooleanAttribute_IsTrue As Boolean Implements IBooleanAttribute.IsTrue
            Get
                Return AutoSave
            End Get
        End Property

#End Region

    End Class

End Namespace
