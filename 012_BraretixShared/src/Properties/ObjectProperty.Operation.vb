Namespace Properties
  Partial Public MustInherit Class ObjectProperty

    ''' <summary>
    ''' True when the property is shown to the user: it carries no <see cref="OperationalAttribute"/>,
    ''' is operational, or is shown read-only.
    ''' </summary>
    Public ReadOnly Property IsOperationDisplayable As Boolean
      Get
        Dim opAttr As OperationalAttribute = CType(Me.GetAttribute(GetType(OperationalAttribute), True), OperationalAttribute)
        Return opAttr Is Nothing OrElse opAttr.Operational OrElse
               {PropertyOperationState.ReadOnly, PropertyOperationState.ReadWrite, PropertyOperationState.DisplayedReadOnly}.Contains(opAttr.OperationState)
      End Get
    End Property

  End Class
End Namespace
