' Maps each ResourceType number to the class in the executing assembly that declares it through a
' LegacyTypeSupported attribute. The shared constructor scans every type once, before the class is
' first used, and fills a shared dictionary. After that, lookups only read the dictionary.
Namespace Configuration
  Public NotInheritable Class LegacyResourceTypeManager
    Private Shared _LegacyTypesCorrelation As New Dictionary(Of ResourceType, Type)

    Shared Sub New()
      ScanLegacyTypesInformation()
    End Sub

    Private Sub New()

    End Sub

    Private Shared Sub ScanLegacyTypesInformation()
      Dim assemblyTypes() As Type = System.Reflection.Assembly.GetExecutingAssembly().GetTypes()

      Dim results As Object()
      For Each currentType As Type In assemblyTypes

        ' Passing False excludes inherited attributes, so a subclass of an attributed class is not
        ' registered under its parent's number.
        results = currentType.GetCustomAttributes(GetType(LegacyTypeSupportedAttribute), False)
        If results.Length > 0 Then
          For Each attrib As LegacyTypeSupportedAttribute In results
            ' Dictionary.Add throws on a repeated key, so two classes claiming the same number
            ' make the type initializer fail. Every later use of this class then throws
            ' TypeInitializationException.
            _LegacyTypesCorrelation.Add(attrib.SupportedLegacyType, currentType)
          Next
        End If
      Next
    End Sub

    Public Shared Function GetResourceTypeFromLegacyTypeNumber(ByVal legacyType As ResourceType) As Type
      ' For example, ResourceType.CodeScanTime returns the CodeScanTimeResource type. A number
      ' that no class claims returns Nothing, so callers must check the result.
      If _LegacyTypesCorrelation.ContainsKey(legacyType) Then

        Return _LegacyTypesCorrelation.Item(legacyType)
      End If

      Return Nothing
    End Function
  End Class

  ''' <summary>
  ''' Represents an attribute that allows to associates a resource type to a <see cref="ResourceType"/> number.
  ''' </summary>
  <AttributeUsage(AttributeTargets.Class)> _
  Public Class LegacyTypeSupportedAttribute
    Inherits Attribute

    Private m_SupportedLegacyType As ResourceType
    ''' <summary>
    ''' Gets the <see cref="ResourceType"/> supported by the attribute.
    ''' </summary>
    Public ReadOnly Property SupportedLegacyType() As ResourceType
      Get
        Return m_SupportedLegacyType
      End Get
    End Property

    Public Sub New(ByVal supportedLegacyType As ResourceType)
      m_SupportedLegacyType = supportedLegacyType
    End Sub
  End Class
End Namespace
