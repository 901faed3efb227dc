''' <summary>
''' Property change arguments that also carry the index of the changed item inside a collection
''' property.
''' </summary>
Public Class ItemPropertyChangedEventArgs
	Inherits PropertyChangedEventArgs

	Private m_ItemIndex As Integer

	''This is probably loopback, but hopefully the design will allow people to check what has changed in a property
	''Without it being an interface or adding useless code to GPL.
	Public ReadOnly Property ItemIndex As Integer
		Get
			' The index is stored exactly as given; no range check is made, so negative values
			' pass through.
			Return m_ItemIndex
		End Get
	End Property

       ''' <summary>
       ''' Initializes a new instance of the <see cref="ItemPropertyChangedEventArgs"/> class.
       ''' </summary>
       ''' <param name="modifiedObject">The object that holds the changed property.</param>
       ''' <param name="propertyName">The name of the changed property.</param>
       ''' <param name="oldValue">The previous value of the property.</param>
       ''' <param name="newValue">The new value of the property.</param>
       Public Sub New(ByVal modifiedObject As Object, ByVal propertyName As String, ByVal oldValue As Object, _
                      ByVal newValue As Object, ByVal itemIndex As Integer)
           ' Same as the full overload, with no source event (Nothing).
           Me.New(modifiedObject, propertyName, Nothing, oldValue, newValue, itemIndex)
       End Sub

       ''' <summary>
       ''' Initializes a new instance of the <see cref="ItemPropertyChangedEventArgs"/> class.
       ''' </summary>
       ''' <param name="modifiedObject">The object that holds the changed property.</param>
       ''' <param name="propertyName">The name of the changed property.</param>
       ''' <param name="sourceEvent">The event that caused the original property change.</param>
       ''' <param name="oldValue">The previous value of the property.</param>
       ''' <param name="newValue">The new value of the property.</param>
       Public Sub New(ByVal modifiedObject As Object, ByVal propertyName As String, ByVal sourceEvent As PropertyChangedEventArgs, _
                      ByVal oldValue As Object, ByVal newValue As Object, ByVal itemIndex As Integer)
           ' The base class receives every argument except itemIndex, which is kept only here.
           MyBase.New(modifiedObject, propertyName, sourceEvent, oldValue, newValue)
           m_ItemIndex = itemIndex
       End Sub


End Class
