' Wraps a single value of type T as a configuration element persisted in a "value" attribute, and
' keys it by that value's text so keyed collections can look it up; conversion operators move
' between T and the wrapper.
Namespace Configuration


  Public Class GenericElement(Of T)
    Inherits Configuration.CustomConfigurationElement

    ' Methods

    Public Sub New()
    End Sub

    Public Sub New(value As T)
      Me.Value = value
    End Sub

    ''' <summary>
    ''' Two wrappers whose values print the same text get the same key, so a keyed collection treats
    ''' them as one entry.
    ''' </summary>
    Public Overrides ReadOnly Property ElementKey As String
      Get
        Return Me.Value.ToString
      End Get
    End Property

    Public Shared Narrowing Operator CType(value As T) As GenericElement(Of T)
      Return DirectCast(Activator.CreateInstance(GetType(GenericElement(Of T)), New Object() {value}), GenericElement(Of T))
    End Operator


    Public Shared Widening Operator CType(value As GenericElement(Of T)) As T
      Return value.Value
    End Operator

    ''' <summary>
    ''' One shared property descriptor named "value" of type T; Value reads and writes through the
    ''' base indexer with it, so the value round-trips as that attribute.
    ''' </summary>
    Private Shared _Value As System.Configuration.ConfigurationProperty = New System.Configuration.ConfigurationProperty("value", GetType(T))

    ' Properties
    <System.Configuration.ConfigurationProperty("value")>
    Public Property Value As T
      Get
        Return CType(Me(GenericElement(Of T)._Value), T)
      End Get
      Set(ByVal value As T)
        Me(GenericElement(Of T)._Value) = value
      End Set
    End Property

  End Class


End Namespace
