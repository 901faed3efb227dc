Option Strict On
Option Explicit On
Option Infer On

Imports System.Reflection

Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

''' <summary>
''' This type resolver can be used to walk in the reader type on the class attributes of a specified assembly.
'''</summary>
Public Class JsonReaderTypeResolver

  Private m_TypeMatches As List(Of JsonReaderTypeMatch) = New List(Of JsonReaderTypeMatch)
  ''' <summary>
  '''  Return the list of supported reader for the specified assembly and namespace
  '''</summary>
  Public ReadOnly Property TypeMatches As IEnumerable(Of JsonReaderTypeMatch)
    Get
      ' The live list in scan order: later ReadFromAssembly calls show up here.
      Return m_TypeMatches
    End Get
  End Property

  Private m_RegisteredAssemblies As List(Of Tuple(Of Reflection.Assembly, String)) = New List(Of Tuple(Of Reflection.Assembly, String))

  ''' <summary>
  ''' Create a reader type resolver with no reader for now.
  ''' It's possible after construct to register mapping or registering assembly
  ''' </summary>
  Public Sub New()
  End Sub

  ''' <summary>
  ''' Create a reader type resolver for the specified assembly
  ''' </summary>
  Public Sub New(ByVal asm As Assembly)
    ReadFromAssembly(asm)
  End Sub

  ''' <summary>
  ''' Create a reader type resolver for the specified assembly and namespace filter
  ''' </summary>
  Public Sub New(ByVal asm As Assembly, namespaceFilter As String)
    ReadFromAssembly(asm, namespaceFilter)
  End Sub

  ''' <summary>
  ''' Add the reader found in the class attributes of the specified assembly
  ''' </summary>
  Public Sub ReadFromAssembly(ByVal asm As Assembly)
    ' The overload without a filter passes "*" to TextTools.IsTextLike.
    ReadFromAssembly(asm, "*")
  End Sub

  ''' <summary>
  ''' Add the reader found in the class attributes of the specified assembly with the namespace filter
  ''' </summary>
  Public Sub ReadFromAssembly(ByVal asm As Assembly, namespaceFilter As String)
    ' Repeated calls with the same assembly instance and the same filter (ordinal compare) do
    ' nothing; a different filter on the same assembly scans it again.
    If Not m_RegisteredAssemblies.Any(Function(t) t.Item1 Is asm AndAlso String.Equals(t.Item2, namespaceFilter)) Then

      m_RegisteredAssemblies.Add(New Tuple(Of Assembly, String)(asm, namespaceFilter))

      For Each objecType In asm.GetTypes

        ' A type that already has a match keeps its first reader, so a later scan never adds a
        ' second match for it.
        If TextTools.IsTextLike(objecType.FullName, namespaceFilter) AndAlso objecType.IsClass AndAlso GetMatchFromType(objecType) Is Nothing Then

          ' Inherit is False, so a subclass does not pick up its base class's reader attribute.
          Dim readerAttribute = DirectCast(objecType.GetCustomAttributes(GetType(ObjectJsonReaderAttribute), False).FirstOrDefault(), ObjectJsonReaderAttribute)

          ' With no attribute this is Nothing, which the If treats as False.
          If readerAttribute?.HasReader Then
            m_TypeMatches.Add(New JsonReaderTypeMatch(objecType, readerAttribute.ReaderType))
          End If

        End If

      Next

    End If
  End Sub

  ''' <summary>
  ''' Try to retreive the first match for the specified type
  ''' </summary>
  Public Function GetMatchFromType(objectType As Type) As JsonReaderTypeMatch
    ' Exact type identity only; a derived type without its own match gets Nothing.
    Return Me.TypeMatches.FirstOrDefault(Function(m) m.ObjectType Is objectType)
  End Function

  ''' <summary>
  ''' Get the collection of reader ordered depending on th the distance from the collection element type and the type resolver
  ''' </summary>
  Public Shared Function GetReadersCollectionElementType(collectionElementType As Type, typeResolver As JsonReaderTypeResolver) As List(Of JsonReaderTypeMatch)
    ' Find all factory that can read the element type
    Dim factoriesList = typeResolver.TypeMatches.Where(Function(m) collectionElementType.IsAssignableFrom(m.ObjectType)).ToList()
    ' Sort the list starting with the common base
    factoriesList.Sort(Function(x, y) (ReflectionTools.ComputeTypeRelationDepth(y.ObjectType, collectionElementType) - ReflectionTools.ComputeTypeRelationDepth(x.ObjectType, collectionElementType)).Value)

    ' Only matches assignable to the element type are kept. The comparison is depth(y) - depth(x),
    ' so the larger ComputeTypeRelationDepth comes first: depths 0 and 2 order the depth-2 match
    ' first. List.Sort is unstable, so equal depths keep no fixed order.
    Return factoriesList
  End Function

End Class
