' Declares a field marker that carries an enable flag and an optional entry name, which the
' one-argument constructor leaves as Nothing. It also declares a serializable holder that pairs an
' entry name with a value. Because the holder implements IObjectReference, a formatter that
' deserializes it substitutes OuterValue, so references to the holder resolve to that value.
Imports System.Runtime.Serialization

Namespace Serialization.Xml

  <AttributeUsage(AttributeTargets.Field, AllowMultiple:=False, Inherited:=True)> _
  Public Class OuterableAttribute
    Inherits Attribute

    Private m_Enable As Boolean
    Private m_EntryName As String

    Public ReadOnly Property Enable As Boolean
      Get
        Return m_Enable
      End Get
    End Property

    Public ReadOnly Property EntryName As String
      Get
        Return m_EntryName
      End Get
    End Property

    Public Sub New(ByVal enable As Boolean)
      m_Enable = enable
    End Sub

    Public Sub New(ByVal enable As Boolean, ByVal entryName As String)
      m_Enable = enable
      m_EntryName = entryName
    End Sub

  End Class

  <Serializable()> _
  Public Class OuterableObject
    Implements IObjectReference

    Private m_OuterEntryName As String
    Private m_OuterValue As Object

    Public ReadOnly Property OuterEntryName As String
      Get
        Return m_OuterEntryName
      End Get
    End Property

    Public ReadOnly Property OuterValue As Object
      Get
        Return m_OuterValue
      End Get
    End Property

    Public Sub New(ByVal outerEntryName As String, ByVal outerValue As Object)
      m_OuterEntryName = outerEntryName
      m_OuterValue = outerValue
    End Sub

    ''' <summary>
    ''' The context is not consulted, and the same stored value is returned on every call.
    ''' </summary>
    Public Function GetRealObject(context As System.Runtime.Serialization.StreamingContext) As Object Implements System.Runtime.Serialization.IObjectReference.GetRealObject
      Return Me.OuterValue
    End Function

  End Class

End Namespace
