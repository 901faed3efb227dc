Namespace Properties

   ' <summary>
   ' Specifies the validation mode of a collection.
   ' </summary>
   <AttributeUsageAttribute(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=True)> _
   Public Class CollectionValidationModeAttribute
      Inherits Attribute

      ''' <summary>
      ''' AllowMultiple is True, so one field or property can carry several modes. Each instance
      ''' holds the single mode it was constructed with.
      ''' </summary>
      Private m_ValidationMode As CollectionValidationMode

      ' <summary>
      ' Gets the validation mode.
      ' </summary>
      ' <value>The validation mode.</value>
      Public ReadOnly Property ValidationMode() As CollectionValidationMode
         Get
            Return Me.m_ValidationMode
         End Get
      End Property

      ' <summary>
      ' Creates a new instance of the <see cref="CollectionValidationModeAttribute"/> class.
      ' </summary>
      ' <param name="validationMode">The validation mode.</param>
      Public Sub New(ByVal validationMode As CollectionValidationMode)
         Me.m_ValidationMode = validationMode
      End Sub

   End Class
End Namespace
