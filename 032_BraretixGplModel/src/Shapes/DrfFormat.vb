Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Shared
Imports Braretix.Shared.Runtime

Namespace Shapes.Blocks
''' <summary>
''' Format driven by a TypeFormatInfo. Enumerations show the member name and number, structures show
''' the bare number, and other types show the number with units.
''' </summary>
Public Class DrfFormat
  Inherits PortFormat

  Private m_Format As TypeFormatInfo
  ''' <summary>
  ''' Automatic unit selection is on unless it is turned off explicitly.
  ''' </summary>
  Private m_AutoSelect As Boolean = True

  ''' <summary>
  ''' Gets the DRF format info.
  ''' </summary>
  ''' <value>The DRF format info.</value>
  Public Property Format() As TypeFormatInfo
    Get
      Return m_Format
    End Get
    Set(ByVal value As TypeFormatInfo)
      m_Format = value
    End Set
  End Property

  ''' <summary>
  ''' Indicates if the system will pick the appropriate unit automatically.
  ''' </summary>
  ''' <value>True if the system will pick the appropriate unit automatically.</value>
  Public Property AutoSelect() As Boolean
    Get
      Return m_AutoSelect
    End Get
    Set(ByVal value As Boolean)
      m_AutoSelect = value
    End Set
  End Property

  ''' <summary>
  ''' Valid only once a format info is set.
  ''' </summary>
  Public Overrides ReadOnly Property IsValid() As Boolean
    Get
      Return (m_Format IsNot Nothing)
    End Get
  End Property

  ''' <summary>
  ''' Creates a new DRF Format.
  ''' </summary>
  Public Sub New()

  End Sub

  ''' <summary>
  ''' Creates a new DRF Format.
  ''' </summary>
  ''' <param name="format">The format info.</param>
  Public Sub New(ByVal format As TypeFormatInfo)
    m_Format = format
  End Sub

  ''' <summary>
  ''' Creates a new DRF Format.
  ''' </summary>
  ''' <param name="format">The format info.</param>
  Public Sub New(ByVal format As String)
    m_Format = New TypeFormatInfo(format)
  End Sub

  ''' <summary>
  ''' Creates a new DRF Format.
  ''' </summary>
  ''' <param name="format">The format info.</param>
  ''' <param name="autoSelect">Should the system select automatically the appropriate unit?</param>
  Public Sub New(ByVal format As TypeFormatInfo, ByVal autoSelect As Boolean)
    m_Format = format
    Me.m_AutoSelect = autoSelect
  End Sub


  ''' <summary>
  ''' Creates a new DRF Format.
  ''' </summary>
  ''' <param name="format">The format info.</param>
  ''' <param name="autoSelect">Should the system select automatically the appropriate unit?</param>
  Public Sub New(ByVal format As String, ByVal autoSelect As Boolean)
    m_Format = New TypeFormatInfo(format)
    Me.m_AutoSelect = autoSelect
  End Sub

  Public Overrides Function GetFormattedText(ByVal value As Single, ByVal project As Project, ByVal precision As Integer, insertPlaceHolder As Boolean) As String
    ' Without format info, only the number is shown.
    If m_Format Is Nothing Then
      Return GetFormattedSingle(value, precision, insertPlaceHolder)
    End If

    Dim rootNode As Drf.TreeNodeBase = m_Format.TypeRootNode
    If TypeOf (m_Format.TypeRootNode) Is Drf.EnumTreeNode Then
      Try
        Dim enumNode As Drf.EnumTreeNode = CType(rootNode, Drf.EnumTreeNode)
        ' CInt rounds half to even, so 2.5 looks up member 2. NaN makes CInt throw, and the catch
        ' then falls back to the bare number.
        If enumNode.Members.ContainsKey(CInt(value)) Then
          Return enumNode.Members(CInt(value)).FriendlyMemberName & " (" & GetFormattedSingle(value, precision, insertPlaceHolder) & ")"
        End If
      Catch ex As Exception
        ' Nop.
      End Try
      ' Values with no matching member show as the bare number.
      Return GetFormattedSingle(value, precision, insertPlaceHolder)
    ElseIf rootNode IsNot Nothing AndAlso rootNode.IsStructure = True Then
      Return GetFormattedSingle(value, precision, insertPlaceHolder)
    Else
      ' Units come from GetUnits, which needs m_Format to be set.
      Return GetFormattedSingle(value, precision, insertPlaceHolder) & " " & GetUnits(project)
    End If

  End Function

  ''' <summary>
  ''' A missing project falls back to SI units.
  ''' </summary>
  Public Function GetUnits(ByVal project As Project) As String
    If project Is Nothing Then
      ' This case should only happen if in test mode.
      Return GetUnits(MeasurementSystem.Metric)
    Else
      Return GetUnits(project.MeasurementSystem)
    End If
  End Function

  Public Function GetUnits(ByVal measurementSystem As MeasurementSystem) As String
    ' Enumerations never show units.
    If (m_Format.TypeRootNode IsNot Nothing) AndAlso (m_Format.TypeRootNode.NodeInfo.Type = Drf.NodeType.ENUMERATION) Then
      Return String.Empty  ' Don't display unit for enumeration.
    End If
    Dim conversionInfo As Drf.RootFormatConversionInfo = m_Format.ConversionInfo
    ' With AutoSelect on, the stored conversion is replaced by the default for the measurement
    ' system. US gets the US default, and any other system gets SI.
    If m_AutoSelect Then
      ' Get the default SI or US conversion info.
      If measurementSystem = measurementSystem.US Then
        conversionInfo = m_Format.FormatConverter.GetDefaultUSConversion
      Else
        conversionInfo = m_Format.FormatConverter.GetDefaultSIConversion
      End If
    End If

    Dim units As String = conversionInfo.Units
    ' An empty unit string falls back to the root node's units.
    If String.IsNullOrEmpty(units) Then
      ' Get the default root format units.
      units = m_Format.TypeRootNode.Units
    End If

    Return units
  End Function

  Public Overrides Function GetTextToSerialize() As String
    If (m_Format Is Nothing) Then
      Return String.Empty
    Else
      ' Written as "FullFormatName;1" or "FullFormatName;0". A name containing ';' will not read
      ' back, because SetSerializedText needs exactly two parts.
      Return (m_Format.FullFormatName & ";") & IIf(m_AutoSelect, 1, 0)
    End If
  End Function

  Public Overrides Sub SetSerializedText(ByVal text As String)
    ' An empty text clears the format, which makes IsValid false.
    If String.IsNullOrEmpty(text) Then
      m_Format = Nothing
      Return
    End If

    Dim parts As String() = text.Split(";"c)

    ' Any other shape of text is ignored and leaves the current state unchanged.
    If parts.Length <> 2 Then Return

    Try
      ' If parsing fails, the error is logged and the previous format stays. AutoSelect is still
      ' applied below.
      m_Format = New TypeFormatInfo(parts(0))
    Catch exp As Exception
      ErrorManager.LogError(exp)
    End Try
    ' Any value other than "0" turns AutoSelect on.
    m_AutoSelect = IIf(parts(1) = "0", False, True)

  End Sub

  Public Overrides Function Clone() As PortFormat
    Return New DrfFormat With {
       .Format = Me.Format,
       .AutoSelect = Me.AutoSelect
    }
  End Function

  Public Overrides Function ToString() As String
    If m_Format Is Nothing Then
      Return "DRF Format: "
    End If
    Return "DRF Format: " & m_Format.FormatName
  End Function

  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    If TypeOf obj Is DrfFormat Then
      Dim drfShape As DrfFormat = CType(obj, DrfFormat)
      ' Equal only when both Format and AutoSelect match.
      Return (drfShape.Format = Me.Format) AndAlso (drfShape.AutoSelect = Me.AutoSelect)
    End If

    Return False
  End Function

End Class
End Namespace
