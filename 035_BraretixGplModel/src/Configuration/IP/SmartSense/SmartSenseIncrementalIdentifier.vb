Namespace Configuration.IP.SmartSense


  ''' <summary>
  ''' This class represent an object name which may be auto incremented 
  ''' for instance after a copy/paste.
  ''' </summary>
  ''' <remarks>
  ''' For instance, instanciating an <see cref="SmartSenseIncrementalIdentifier"/> from this name
  ''' "MyObject 1" leads to an identifier composed as follow :
  ''' * <see cref="BaseName"/> = MyObject
  ''' * <see cref="Separator"/> = ' '
  ''' * <see cref="Index"/> = 1
  ''' 
  ''' From that, the next incremented version of this identifier will be "MyObject 2".
  ''' </remarks>
  Public NotInheritable Class SmartSenseIncrementalIdentifier

#Region "Public Constants"

    ''' <summary>
    ''' A digit is not accepted as a separator, and Initialize falls back to this value when given
    ''' one.
    ''' </summary>
    Public Const DefaultSeparator As Char = " "c

#End Region 'Public Constants


#Region "Public Properties"

    ''' <summary>
    ''' Get/Set the object basename to increment
    ''' </summary>
    Public Property BaseName() As String
      Get
        Return Me.m_BaseName
      End Get
      Set(ByVal value As String)
        Me.m_BaseName = value
      End Set
    End Property

    ''' <summary>
    ''' get the character to use as the index separator between 
    ''' the object BaseName and the number of increment
    ''' </summary>
    Public ReadOnly Property Separator() As Char
      Get
        Return Me.m_Separator
      End Get
    End Property

    ''' <summary>
    ''' Get/Set the number of incremented version of the identifier
    ''' </summary>
    Public Property Index() As System.Nullable(Of Integer)
      Get
        Return Me.m_Index
      End Get
      Set(ByVal value As System.Nullable(Of Integer))
        Me.m_Index = value
      End Set
    End Property

#End Region 'Public Properties


#Region "Private Variables"

    Private m_BaseName As String

    Private m_Separator As String

    Private m_Index As System.Nullable(Of Integer)

#End Region 'Private Variables


#Region "Constructor"

    ''' <summary>
    ''' Default constructor
    ''' </summary>
    Public Sub New()
      Me.Initialize(String.Empty, DefaultSeparator, Nothing)
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="name">The input object name</param>
    Public Sub New(ByVal name As String)
      ' Parses with the default separator. For example, "Room 3" gives BaseName "Room" and Index
      ' 3.
      Dim incrementalIdentifier As SmartSenseIncrementalIdentifier = SmartSenseIncrementalIdentifier.GetIncrementalIdentifier(name)
      Me.Initialize(incrementalIdentifier.BaseName, incrementalIdentifier.Separator, incrementalIdentifier.Index)
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="name">The input object name</param>
    ''' <param name="separator">The index separator</param>
    Public Sub New(ByVal name As String, ByVal separator As Char)
      ' A digit separator throws ArgumentException here, while the three-argument constructor
      ' silently replaces it with DefaultSeparator.
      Dim incrementalIdentifier As SmartSenseIncrementalIdentifier = SmartSenseIncrementalIdentifier.GetIncrementalIdentifier(name, separator)
      Me.Initialize(incrementalIdentifier.BaseName, incrementalIdentifier.Separator, incrementalIdentifier.Index)
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="baseName">The object name</param>
    ''' <param name="separator">The index separator</param>
    ''' <param name="index">The object increment</param>
    Public Sub New(ByVal baseName As String, ByVal separator As Char, ByVal index As System.Nullable(Of Integer))
      Me.Initialize(baseName, separator, index)
    End Sub

#End Region 'Constructor


#Region "Private Methods"

    ''' <summary>
    ''' Initialize the object
    ''' </summary>
    ''' <param name="baseName">The basename to set</param>
    ''' <param name="separator">The separator to set</param>
    ''' <param name="index">The index to set</param>
    Private Sub Initialize(ByVal baseName As String, ByVal separator As Char, ByVal index As System.Nullable(Of Integer))
      Me.m_BaseName = If(String.IsNullOrEmpty(baseName), String.Empty, baseName)
      ' A digit separator would make the trailing number ambiguous, so it is replaced. A Nothing
      ' base name is stored as String.Empty.
      Me.m_Separator = If(String.IsNullOrEmpty(separator) OrElse Char.IsDigit(separator), DefaultSeparator, separator)
      Me.m_Index = index
    End Sub

#End Region 'Private Methods


#Region "Public Methods"

    ''' <summary>
    ''' Return the object to string
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function ToString() As String
      ' Examples: ("Obj", ' ', 2) gives "Obj 2". ("Obj", ' ', no index) gives "Obj " with a
      ' trailing separator. ("", ' ', 5) gives "5", and an empty identifier gives "".
      If String.IsNullOrEmpty(Me.BaseName) Then
        '' baseName is void
        If Not Me.Index.HasValue Then
          Return String.Empty
        End If

        '' index is valuated
        Return String.Format("{0}", Me.Index)

      Else
        '' baseName is not void
        If Not Me.Index.HasValue Then
          Return String.Format("{0}{1}", Me.BaseName, Me.Separator)
        End If

        '' index is valuated
        Return String.Format("{0}{1}{2}", Me.BaseName, Me.Separator, Me.Index)

      End If


    End Function

    ''' <summary>
    ''' Build a new incremental identifier using the default separator
    ''' </summary>
    ''' <param name="name">The input name used to build the identifier</param>
    ''' <returns>The incremental identifier built from the input name with default separator</returns>
    Public Shared Function GetIncrementalIdentifier(ByVal name As String) As SmartSenseIncrementalIdentifier
      Return GetIncrementalIdentifier(name, DefaultSeparator)
    End Function

    ''' <summary>
    ''' Build a new incremental identifier from the given input name and 
    ''' separator whether it is compliant or not.
    ''' </summary>
    ''' <param name="name">The input name to use to build the incremental identifier</param>
    ''' <param name="separator">The separator to use to build the incremental identifier</param>
    ''' <returns>Incremental identifier built from name and separator</returns>
    ''' <exception cref="ArgumentException">Need a non null separator</exception>
    ''' <exception cref="ArgumentException">Separator must not be a digit</exception>
    Public Shared Function GetIncrementalIdentifier(ByVal name As String, ByVal separator As Char) As SmartSenseIncrementalIdentifier
      ' For a Char, Nothing is the null character, so this rejects Chr(0).
      If separator = Nothing Then
        Throw New ArgumentException("Invalid separator argument (null)")
      End If
      If Char.IsDigit(separator) Then
        Throw New ArgumentException(String.Format("Invalid separator argument ({0})", separator))
      End If

      Dim baseName As String = String.Empty
      Dim index As Integer? = Nothing

      If Not String.IsNullOrEmpty(name) Then
        Dim indexAsString As String = String.Empty
        ' Only the last separator splits the name. For example, "Room 1 12" gives BaseName "Room
        ' 1" and Index 12.
        Dim stringIndex As Integer = name.LastIndexOf(separator)
        If stringIndex < 0 Then
          '' The separator doesn't exist within the given name
          '' We look for an integer which may be attached to the name

          Dim isInteger As Boolean = True
          ' Without a separator, a name made only of digits is a bare index. "42" gives an empty
          ' BaseName and Index 42, while "Room42" gives BaseName "Room42" and no index.
          For k As Integer = 0 To (name.Length - 1)
            If Not Char.IsDigit(name.Chars(k)) Then
              isInteger = False
              Exit For
            End If
          Next

          If isInteger Then
            '' There is no basename
            baseName = String.Empty
            indexAsString = name

          Else
            '' There is no integer hence no index
            baseName = name
            indexAsString = String.Empty

          End If

        Else
          '' The separator exists within the given name
          '' We look for an integer index which may lies at the end of the given name

          Dim isInteger As Boolean = True
          baseName = name.Substring(0, stringIndex)
          ' For "Room " the suffix is empty, so the digit loop never runs. The result is BaseName
          ' "Room" with no index.
          indexAsString = name.Substring(stringIndex + 1)
          For k As Integer = 0 To (indexAsString.Length - 1)
            If Not Char.IsDigit(indexAsString.Chars(k)) Then
              isInteger = False
              Exit For
            End If
          Next

          ' A non-numeric suffix keeps the whole name. "Room A" gives BaseName "Room A" and no
          ' index.
          If Not isInteger Then
            '' There is no integer at the end of the string
            baseName = name
            indexAsString = String.Empty
          End If

        End If

        If Not String.IsNullOrEmpty(indexAsString) Then
          '' We try to get an integer increment from the segmented name
          Try
            ' A value too large for Integer, such as "Obj 99999999999", makes CInt throw. It is
            ' caught, leaving BaseName "Obj 99999999999" with no index.
            index = CInt(indexAsString)
          Catch
            baseName = name
          End Try
        End If

      End If

      Return New SmartSenseIncrementalIdentifier(baseName, separator, index)

    End Function

#End Region 'Public Methods


  End Class

End Namespace
