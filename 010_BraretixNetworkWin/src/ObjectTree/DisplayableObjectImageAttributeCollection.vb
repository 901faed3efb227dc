Imports System.Drawing
Imports Braretix.Shared.Collections

Namespace ObjectTree

  ''' <summary>
  ''' Class DisplayableObjectImageAttributeCollection.
  ''' </summary>
  Public Class DisplayableObjectImageAttributeCollection
    Inherits PowerList(Of DisplayableObjectImageAttribute)

#Region "Methods"
    ''' <summary>
    ''' Gets the image by key.
    ''' </summary>
    ''' <param name="key">The key.</param>
    ''' <returns>[cref=DisplayableObjectImageAttribute].</returns>
    Public Function GetImageByKey(ByVal key As String) As DisplayableObjectImageAttribute
      ' String.Equals compares ordinally and case-sensitively, so keys differing only in case are
      ' distinct. The first match in list order is returned.
      Return Me.FirstOrDefault(Function(obj) String.Equals(obj.Key, key))
    End Function

    ''' <summary>
    ''' Handles the Inserting event of the [cref=PowerList].
    ''' </summary>
    ''' <param name="index">The zero-based index at which value will be inserted.</param>
    ''' <param name="value">The value to insert into the [cref=PowerList].</param>
    ''' <returns>true if value can be inserted into the list; otherwise, false.</returns>
    Protected Overrides Function OnInserting(ByVal index As Integer, ByVal value As DisplayableObjectImageAttribute) As Boolean
      ' Keys must be unique. A duplicate key throws instead of returning False, so a caller
      ' replacing an image must remove the old key first.
      If Me.GetImageByKey(value.Key) IsNot Nothing Then
        Throw New ArgumentException(String.Format("DisplayableObjectImageAttribute key '{0}' already exists.", value.Key))
      End If

      Return MyBase.OnInserting(index, value)
    End Function

    ''' <summary>
    ''' Removes by key. Returns the base Remove result when a match exists, otherwise False.
    ''' </summary>
    Public Shadows Function Remove(ByVal key As String) As Object
      Dim image = Me.GetImageByKey(key)
      If image IsNot Nothing Then
        Return MyBase.Remove(image)
      End If

      Return False
    End Function
#End Region

#Region "Initialization"
    ''' <summary>
    ''' Initializes a new instance of the [cref=DisplayableObjectImageAttributeCollection] class.
    ''' </summary>
    Public Sub New()

    End Sub
#End Region

  End Class

  ''' <summary>
  ''' Class DisplayableObjectImageAttribute.
  ''' </summary>
  Public Class DisplayableObjectImageAttribute

#Region "Properties"
    Private m_Key As String
    Public ReadOnly Property Key() As String
      Get
        Return m_Key
      End Get
    End Property

    Private m_Image As Image
    Public ReadOnly Property Image() As Image
      Get
        Return m_Image
      End Get
    End Property
#End Region

#Region "Fields"
    ''' <summary>
    ''' Decides for each object whether this image is shown. It is called with this attribute and
    ''' the object being displayed.
    ''' </summary>
    Private m_QueryCallback As Func(Of DisplayableObjectImageAttribute, IDisplayableObject, Boolean)
#End Region

#Region "Methods"
    Public Overridable Function ShouldDisplayImage(ByVal obj As IDisplayableObject) As Boolean
      Return m_QueryCallback.Invoke(Me, obj)
    End Function
#End Region

#Region "Initialization"
    Public Sub New(ByVal key As String, ByVal image As Image, ByVal queryCallback As Func(Of DisplayableObjectImageAttribute, IDisplayableObject, Boolean))
      MyBase.New()

      m_Key = key
      m_Image = image
      m_QueryCallback = queryCallback
    End Sub
#End Region

  End Class

End Namespace
