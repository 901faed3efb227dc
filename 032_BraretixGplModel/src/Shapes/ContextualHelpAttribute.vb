Namespace Shapes

  ''' <summary>
  ''' Gives the help topic (map id in the help file) shown when help is asked on a shape of this
  ''' class.
  ''' </summary>
  <AttributeUsage(AttributeTargets.Class, AllowMultiple:=False, Inherited:=True)>
  Public Class ContextualHelpAttribute
    Inherits Attribute

    Private m_Key As Integer

    Public ReadOnly Property Key As Integer
      Get
        Return m_Key
      End Get
    End Property

    Public Sub New(ByVal key As Integer)
      m_Key = key
    End Sub

  End Class

  ''' <summary>
  ''' Gives the help topic of a shape from the shape itself; a key of 0 falls back to the
  ''' ContextualHelpAttribute of the class.
  ''' </summary>
  <AttributeUsage(AttributeTargets.Class, AllowMultiple:=False, Inherited:=True)>
  Public MustInherit Class DynamicContextualHelpAttribute
    Inherits Attribute

    Public MustOverride Function GetKey(ByVal obj As Object) As Integer

  End Class

End Namespace
