Namespace Shapes
  ''' <summary>
  ''' Marks a shape property whose changes are tracked.
  ''' </summary>
  <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
  Public Class TrackPropertyAttribute
    Inherits Attribute
  End Class
End Namespace
