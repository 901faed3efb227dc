#Region " Imports "

Imports System.Diagnostics.CodeAnalysis
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Text.RegularExpressions
Imports Braretix.Network.Data.Lon.Drf

#End Region


Namespace Lon
    ''' <summary>
    ''' The <see cref="TypeFormatInfo"/> class wraps informations needed to identify Type and to retrieve Format.
    ''' </summary>
    Public Class TypeFormatInfo
        Implements ICloneable

#Region " Private members "

        ''' <summary>
        ''' The fulty qualified name of the Type or Format.
        ''' </summary>
        Private m_FullName As String

        ''' <summary>
        ''' The type file unique Program ID.
        ''' </summary>
        Private m_ProgramId As ProgramIdInfo

        ''' <summary>
        ''' The type file scope.
        ''' </summary>
        Private m_Scope As FileScope

        ''' <summary>
        ''' The type or format short name.
        ''' </summary>
        Private m_TypeName As String

        ''' <summary>
        ''' The type of format specification like "US", "SI", etc. or <see cref="String.Empty"/> if none is specified.
        ''' </summary>
        Private m_FormatSpecification As String

        ''' <summary>
        ''' Stores the format informations.
        ''' </summary>
        ''' <remarks>Loaded only on demand.</remarks>
        Private m_ConversionInfo As RootFormatConversionInfo

        ''' <summary>
        ''' Indicates if the current instance is based on a basic Lon type.
        ''' </summary>
        ''' <remarks>Basic type type name and format are the exact same. </remarks>
        Private m_IsBasicType As Boolean

#End Region

#Region " Ctor "

        ''' <summary>
        ''' Initializes a new instance of a <see cref="TypeFormatInfo"/> for standard type.
        ''' </summary>
        ''' <param name="basicType">The Lon Type.</param>
        ''' <remarks>Since a standard type is always in the standard file, there is no FileScope or ProgramId.</remarks>
        Public Sub New(ByVal basicType As NodeType)
            ' Delegates with the standard scope and ProgramIdInfo.Empty. Both are kept as given,
            ' because this path does not parse a name.
            Me.New(basicType, FileScope.Standard, ProgramIdInfo.Empty)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of a <see cref="TypeFormatInfo"/> for standard type.
        ''' </summary>
        ''' <param name="basicType">The Lon Type.</param>
        ''' <param name="typeFileScope">The scope of the file containing the basic type.</param>
        ''' <param name="typeFileProgramId">The ProgramId of the file containing the basic type.</param>
        ''' <remarks>This function is useful only when the basic type is defined only in another scope or ProgramId than the standard one.</remarks>
        Public Sub New(ByVal basicType As NodeType, ByVal typeFileScope As FileScope, ByVal typeFileProgramId As ProgramIdInfo)
            ' This constructor never looks up the type tree node and leaves the format
            ' specification unset. ExistsInDrf therefore stays False until TypeRootNode has been
            ' read once.
            m_ProgramId = typeFileProgramId
            ' The full name and the type name are both the enum's text. No scope or program id
            ' prefix is built into them.
            m_FullName = basicType.ToString
            m_Scope = typeFileScope
            m_TypeName = basicType.ToString
            ' Clone relies on this flag to copy the scope and program id instead of deriving them
            ' again from the name.
            m_IsBasicType = True
        End Sub

        ''' <summary>
        ''' Initializes a new instance of a <see cref="TypeFormatInfo"/> using a <see cref="FileScope"/>, a <see cref="ProgramIdInfo"/> and a type or format name.
        ''' </summary>
        ''' <param name="formatName">The type or format name.</param>
        ''' <param name="scope">A <see cref="FileScope"/> to identify the file containing the type or format.</param>
        ''' <param name="programId">A <see cref="ProgramIdInfo"/> to identify the file containing the type or format.</param>
        ''' <remarks>This is useful for short format name that change meaning depending which file is considered as <see cref="FileScope.First"/> file.</remarks>
        Public Sub New(ByVal formatName As String, ByVal scope As FileScope, ByVal programId As ProgramIdInfo)

            ' Check if the format name is given as a full long format name
            If formatName.StartsWith("#") Then
                ' A name starting with "#" is parsed as is, so the scope and programId arguments
                ' are ignored. Otherwise a long name is built with the scope written as its
                ' number. That name only parses if programId.ProgramId is sixteen hex digits; if
                ' not, it fails the pattern and ArgumentException is thrown.
                InitializeFromFullFormatName(formatName, Nothing)
            Else
                ' Set format name from short format name and ProgramId and scope
                InitializeFromFullFormatName("#" & programId.ProgramId & "[" & scope & "]." & formatName, Nothing)
            End If

        End Sub

        ''' <summary>
        ''' Initializes a new instance of a <see cref="TypeFormatInfo"/> using a <see cref="FileScope"/>, a <see cref="ProgramIdInfo"/> and a type or format index with a <see cref="TypeTreeSource"/> to indicate which type tree has to be used.
        ''' </summary>
        ''' <param name="typeIndex">the index of the type in the DRF file.</param>
        ''' <param name="scope">A <see cref="FileScope"/> to identify the file containing the type or format.</param>
        ''' <param name="programId">A <see cref="ProgramIdInfo"/> to identify the file containing the type or format.</param>
        ''' <param name="source">The <see cref="TypeTreeSource">source of types</see> containing the type.</param>
        ''' <exception cref="System.ArgumentException">The type name could not be retrieved. Thus, the type is not consistent.</exception>
        ''' <remarks>The use of this constructor will lead to the retrieval of the type name and the use of the 'current' formatName (see <see cref="TypeFormatInfo.ChangeToDefaultSI()"/> and <see cref="TypeFormatInfo.ChangeToDefaultUS()"/>).</remarks>
        Public Sub New(ByVal typeIndex As Integer, ByVal scope As FileScope, ByVal programId As ProgramIdInfo, ByVal source As TypeTreeSource)
            ' Get the type root
            m_TypeRootNode = DrfManager.GetTypeTreeRootNode(scope, programId, typeIndex, source)

            ' If the returned node is nothing, the type is not consistent (maybe a tool generated custom type)
            If m_TypeRootNode Is Nothing Then
                ' The lookup returns Nothing when the index does not resolve in the given scope,
                ' program id and source. No field has been set before this throw.
                Throw New ArgumentException("The type is invalid. Unable to find requested information in the resource files. TypeIndex=" & typeIndex & ", scope=" & scope & ", programid=" & programId.ToString & ", source=" & source)
            End If

            ' Associate type to format
            m_TypeRootNode.Format = Me

            ' Store parameters inside properties
            m_ProgramId = programId
            m_Scope = scope
            ' The type name must be set before IsStandardFormat is read below, because that check
            ' tests only its prefix.
            m_TypeName = m_TypeRootNode.Name
            ' This constructor never carries a format specification. The type's plain format is
            ' used until ChangeToDefaultSI or ChangeToDefaultUS sets one.
            m_FormatSpecification = String.Empty

            ' Build the full name of the type format
            m_FullName = "#" & programId.ProgramId & "[" & scope & "]." & m_TypeName

            ' Validate Standard format information
            If Me.IsStandardFormat Then
                ' SNVT and SCPT names are forced to the standard scope and an empty program id.
                ' m_FullName, built above, still keeps the given program id and scope.
                m_Scope = FileScope.Standard
                m_ProgramId = ProgramIdInfo.Empty
            End If
        End Sub

        ''' <summary>
        ''' Initializes a new instance of a <see cref="TypeFormatInfo"/> using a type or format full name.
        ''' </summary>
        ''' <param name="fullName">The full type or format name.</param>
        ''' <param name="deviceProgramId">If the <paramref name="fullName"/> does not contains Pid information, uses the program id of the device.</param>
        Public Sub New(ByVal fullName As String, ByVal deviceProgramId As ProgramIdInfo)
            ' Initialize this class from the fullname
            InitializeFromFullFormatName(fullName, deviceProgramId)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of a <see cref="TypeFormatInfo"/> using a type or format full name.
        ''' </summary>
        ''' <param name="fullName">The full type or format name.</param>
        Public Sub New(ByVal fullName As String)
            ' Call the other ctor
            Me.New(fullName, Nothing)
        End Sub

        ''' <summary>
        ''' Initializes this <see cref="TypeFormatInfo"/> from the complete type or format full name.
        ''' </summary>
        ''' <param name="fullName">The full type or format name.</param>
        Private Sub InitializeFromFullFormatName(ByVal fullName As String, ByVal deviceProgramId As ProgramIdInfo)

            ' Initialize the type name with the passed string
            m_FullName = fullName

            ' In case an empty string is given, fix what has to be done
            If String.IsNullOrEmpty(m_FullName) Then
                ' An empty name yields an instance with no type node. No lookup is attempted, so
                ' ExistsInDrf returns False.
                m_ProgramId = ProgramIdInfo.Empty
                m_Scope = FileScope.First
                m_TypeName = String.Empty
                m_FormatSpecification = String.Empty
            Else
                ' Match the format full name
                ' ex: #0080002100000000[1].SNVT_lev_disc 
                '      #0080002100000000[1].SNVT_lev_disc # US
                Dim match = Regex.Match(m_FullName, "^(\#(?<Pid>[0-9a-fA-F]{16})\[(?<Scope>-?\d)\]\.)?(?<Type>[^\#]+)(\#(?<Format>.+))?")

                ' Example: "#0080002100000000[1].SNVT_lev_disc#US" gives Pid, Scope 1, Type
                ' "SNVT_lev_disc" and Format "US", while "SNVT_lev_disc" alone gives only Type.
                ' Spaces around "#" stay part of Type and Format.
                If match.Success Then
                    ' By default, the format is related to the resource
                    ' "#" and "[0-x]" is optional.
                    If match.Groups("Pid").Success Then
                        ' A program id written in the name wins over deviceProgramId.
                        m_ProgramId = New ProgramIdInfo(match.Groups("Pid").Value)
                    Else
                        ' deviceProgramId is Nothing when called from New(fullName) or from the
                        ' scope and program id constructor.
                        If deviceProgramId IsNot Nothing Then
                            m_ProgramId = deviceProgramId
                        Else
                            m_ProgramId = ProgramIdInfo.Empty
                        End If
                    End If
                    ' The type name must be set before IsStandardFormat and Source are read below,
                    ' because both test only its prefix.
                    m_TypeName = match.Groups("Type").Value
                    m_FormatSpecification = match.Groups("Format").Value

                    ' Validate Standard format information
                    If Me.IsStandardFormat() Then
                        ' Standard names drop any parsed or device program id and scope, so every
                        ' spelling of a standard type compares equal.
                        m_Scope = FileScope.Standard
                        m_ProgramId = ProgramIdInfo.Empty
                    Else
                        If match.Groups("Scope").Success Then
                            ' The pattern allows one digit with an optional minus, so only -9 to 9
                            ' reach this cast.
                            m_Scope = CType(CInt(match.Groups("Scope").Value), FileScope)
                        Else
                            ' First is a placeholder. ReadFormatConversion and ChangeScope replace
                            ' it with the scope of the resolved file.
                            m_Scope = FileScope.First
                        End If
                    End If

                    ' Index the type root in order to merge it with this format Info
                    m_TypeRootNode = DrfManager.GetTypeTreeRootNode(m_Scope, m_ProgramId, m_TypeName, Me.Source)

                    ' Associate type to format
                    If m_TypeRootNode IsNot Nothing Then
                        ' A missing node is not an error here; callers check ExistsInDrf.
                        m_TypeRootNode.Format = Me
                    End If
                Else
                    ' This is reached only when the name starts with "#" and the long prefix is
                    ' malformed, or when no type name follows the prefix. The type group cannot
                    ' start with "#", so such names never match. A malformed prefix means one
                    ' without sixteen hex digits, or with a scope of more than one digit.
                    Throw New ArgumentException("The format name """ _
                        & m_FullName _
                        & """ is invalid." & vbCrLf _
                        & "It does not look like a long format neither a short format.")
                End If
            End If
        End Sub
#End Region

#Region " Properties "

#Region " TypeFormatInfo "

#Region " FullFormatName Property"
        ''' <summary>
        ''' With a program id the result is "#&lt;pid&gt;[&lt;scope&gt;].&lt;type&gt;#&lt;spec&gt;";
        ''' without one it is "&lt;type&gt;#&lt;spec&gt;". The "#&lt;spec&gt;" part is omitted when
        ''' no specification is set. Equality compares this string.
        ''' </summary>
        Public ReadOnly Property FullFormatName() As String
            Get
                ' If the Program Id is valid, returns a long format
                If Not m_ProgramId.IsEmpty Then
                    FullFormatName = "#" & m_ProgramId.ToString(m_Scope) & "[" & m_Scope & "]." & m_TypeName

                    ' Add the format specification to the name if one exists
                    If Not String.IsNullOrEmpty(m_FormatSpecification) Then
                        FullFormatName &= "#" & m_FormatSpecification
                    End If
                Else
                    ' Otherwise returns the short format name
                    If String.IsNullOrEmpty(m_FormatSpecification) Then
                        FullFormatName = m_TypeName
                    Else
                        FullFormatName = m_TypeName & "#" & m_FormatSpecification
                    End If
                End If
            End Get
        End Property
#End Region

#Region " TypeFullName Property"

        ''' <summary>
        ''' Gets the full name of the type, without the format specification.
        ''' </summary>
        Public ReadOnly Property FullTypeName() As String
            Get
                ' If the Program Id is valid, returns a long format
                If Not m_ProgramId.IsEmpty Then
                    ' This is the same as FullFormatName without the "#<spec>" suffix.
                    Return "#" & m_ProgramId.ToString(m_Scope) & "[" & m_Scope & "]." & m_TypeName
                End If

                Return m_TypeName
            End Get
        End Property

#End Region

#Region " FormatName Property"
        ''' <summary>
        ''' Gets the short format name, made of the type name and the format specification if one exists.
        ''' </summary>
        ''' <value>The short format name.</value>
        Public ReadOnly Property FormatName() As String
            Get
                If String.IsNullOrEmpty(m_FormatSpecification) Then
                    Return m_TypeName
                Else
                    Return m_TypeName & "#" & m_FormatSpecification
                End If
            End Get
        End Property
#End Region

#Region " TypeName Property"
        Public ReadOnly Property TypeName() As String
            Get
                Return m_TypeName
            End Get
        End Property
#End Region

#Region " Type Property"
        Public ReadOnly Property Type() As TypeFormatInfo
            Get
                ' Each call builds a fresh instance from FullTypeName. The format specification
                ' and IsBasicType are dropped, and a new type tree lookup runs.
                Return New TypeFormatInfo(Me.FullTypeName)
            End Get
        End Property
#End Region

#Region " ProgramId Property"
        Public ReadOnly Property ProgramId() As ProgramIdInfo
            Get
                Return m_ProgramId
            End Get
        End Property
#End Region

#Region " Scope Property"
        Public ReadOnly Property Scope() As FileScope
            Get
                Return m_Scope
            End Get
        End Property
#End Region

#Region " FormatSpecification Property"
        Public ReadOnly Property FormatSpecification() As String
            Get
                Return m_FormatSpecification
            End Get
        End Property

#End Region

#Region " IsStandardFormat Property"
        Public ReadOnly Property IsStandardFormat() As Boolean
            Get
                ' This is a case-sensitive prefix test on the type name only; the scope and
                ' program id do not matter.
                If TypeName.StartsWith("SCPT") OrElse TypeName.StartsWith("SNVT") Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property
#End Region

#Region " ConversionInfo Property"
        ''' <summary>
        ''' Gets the format conversion informations used inside this <see cref="TypeFormatInfo" />.
        ''' </summary>
        ''' <value>The <see cref="RootFormatConversionInfo" />.</value>
        Public ReadOnly Property ConversionInfo() As RootFormatConversionInfo
            Get
                ' The first read resolves the format file and may change Scope from First to the
                ' file's scope. That also changes FullFormatName and equality.
                If m_ConversionInfo Is Nothing Then ReadFormatConversion()

                ' A Nothing left by ChangeToDefaultSI or ChangeToDefaultUS is replaced on the next
                ' read by the conversion matching the current FormatName.
                Return m_ConversionInfo
            End Get
        End Property
#End Region

#Region " IsLongFormat Property"
        Public ReadOnly Property IsLongFormat() As Boolean
            Get
                ' A Nothing program id counts as short, the same as an empty one.
                If m_ProgramId Is Nothing OrElse m_ProgramId.IsEmpty Then Return False
                Return True
            End Get
        End Property
#End Region

#Region " Source Property"
        ''' <summary>
        ''' Gets the <see cref="TypeTreeSource">source of type</see> indicating if this type is in the Network Variable type list or in the Configuration property list.
        ''' </summary>
        ''' <value>A <see cref="TypeTreeSource"/> value.</value>
        Public ReadOnly Property Source() As TypeTreeSource
            Get
                ' Only the SNVT and UNVT prefixes select network variables. SCPT names, other
                ' names and empty names fall to configuration properties.
                If TypeName.StartsWith("SNVT") OrElse
                   TypeName.StartsWith("UNVT") Then
                    Return TypeTreeSource.NetworkVariable
                End If
                Return TypeTreeSource.ConfigurationProperty
            End Get
        End Property
#End Region

#Region " IsBasicType Property"
        Public ReadOnly Property IsBasicType() As Boolean
            Get
                Return m_IsBasicType
            End Get
        End Property
#End Region

#Region " TypeSource Property"
        ''' <summary>
        ''' Gets the <see cref="TypeTreeSource">source of type</see> of this type.
        ''' </summary>
        ''' <value>The same value as <see cref="Source"/>.</value>
        Public ReadOnly Property TypeSource() As TypeTreeSource
            Get
                Return Source
            End Get
        End Property
#End Region

#Region " Units Property"
        ''' <summary>
        ''' Gets the units of this type format.
        ''' </summary>
        ''' <value>The units of the conversion information, or the units of the type root node if the conversion has none.</value>
        Public ReadOnly Property Units() As String
            Get
                ' Reading ConversionInfo here may load the format file. The type node units are
                ' only a fallback when the format gives none.
                If String.IsNullOrEmpty(ConversionInfo.Units) Then
                    Return TypeRootNode.Units
                End If
                Return ConversionInfo.Units
            End Get
        End Property
#End Region

#End Region

#End Region

#Region " Methods "

#Region " ToString "

        ''' <summary>
        ''' Returns the full format name of this instance.
        ''' </summary>
        ''' <returns>A <see cref="String" /> containing the full format name.</returns>
        Public Overrides Function ToString() As String
            ' Standard formats always print the short name, even when a program id is held.
            If IsStandardFormat Then
                Return FormatName
            Else
                Return FullFormatName
            End If
        End Function

#End Region

#Region " ReadFormatConversion "

        ''' <summary>
        ''' Fills the property  <see cref="ConversionInfo"/> with the Format informations.
        ''' </summary>
        ''' <remarks>Validate first if a format is related to this instance then load the <see cref="FormatFile"/> containing the format and retrieve the associated <see cref="FormatConverter"/>. Then, cache the <see cref="RootFormatConversionInfo"/>.</remarks>
        Private Sub ReadFormatConversion()
            ' Try to resolve the format file
            Dim formatFile = DrfManager.GetFileFromProgramId(Of FormatFile)(m_Scope, m_ProgramId, True)

            ' Update the scope automatically if it was set to first before
            ' this allows to get access in sync to a type format infos
            If m_Scope = FileScope.First Then
                ' Resolving First here keeps later lookups on the same file but changes
                ' FullFormatName. An instance can therefore compare unequal to a clone taken
                ' before this call.
                m_Scope = formatFile.Scope
            End If

            ' Get the format converter
            m_FormatConverter = formatFile.GetFormatConverter(m_TypeName)

            ' Get the format conversion associated to this typeFormatInfo
            m_ConversionInfo = CType(m_FormatConverter.GetFormatConversion(FormatName), RootFormatConversionInfo)
        End Sub

#End Region

#Region " ChangeScope "

        Friend Sub ChangeScope(ByVal newScope As FileScope)
            ' An explicit scope is never overwritten; only the First placeholder is replaced.
            If m_Scope = FileScope.First Then
                m_Scope = newScope
            End If
        End Sub

#End Region


#Region "Change DefaultSI or DefaultUS"

        ''' <summary>
        ''' Changes the Format of this type to the DefaultSI Format.
        ''' </summary>
        Public Sub ChangeToDefaultSI()

            ' Declare Types Variables
            Dim defaultSIRootFormatConv As RootFormatConversionInfo
            ' The file is looked up with the current scope, which may still be First. Unlike in
            ' ReadFormatConversion, m_Scope and m_FormatConverter are not updated here.
            Dim currentFormat As FormatConverter

            ' Load the current FormatFile
            Dim fmtFile = DrfManager.GetFileFromProgramId(Of FormatFile)(m_Scope, m_ProgramId, True)

            ' Load the format converter
            currentFormat = fmtFile.GetFormatConverter(m_TypeName)

            ' Get the Default SI format
            defaultSIRootFormatConv = CType(currentFormat.GetDefaultSIConversion(), RootFormatConversionInfo)
            ' This is assigned even when no default exists. A Nothing here makes the next
            ' ConversionInfo read reload the current format.
            m_ConversionInfo = defaultSIRootFormatConv

            ' Update the format specification if a new defaultSIRootFormatConv was found.
            If m_ConversionInfo Is Nothing Then Exit Sub

            ' Get the index of the RootFormat to update the formatSpecification
            Dim result As Integer = m_ConversionInfo.FormatName.LastIndexOf("#")
            ' Change the FormatSpecification if there is something to change
            If result > -1 Then
                ' The specification is the text after the last "#", so a default named
                ' "SNVT_lev_disc#SI" sets "SI". A name without "#" leaves the specification
                ' unchanged.
                m_FormatSpecification = m_ConversionInfo.FormatName.Substring(result + 1)
            End If
        End Sub

        ''' <summary>
        ''' Changes the Format of this type to the DefaultUS Format.
        ''' </summary>
        Public Sub ChangeToDefaultUS()

            ' Declare Types Variables
            Dim defaultUSRootFormatConv As RootFormatConversionInfo
            ' These are the same steps as ChangeToDefaultSI, using the US default instead.
            Dim currentFormat As FormatConverter

            ' Load the current FormatFile
            Dim fmtFile = DrfManager.GetFileFromProgramId(Of FormatFile)(m_Scope, m_ProgramId, True)

            ' Load the format converter
            currentFormat = fmtFile.GetFormatConverter(m_TypeName)

            ' Get the Default US format
            defaultUSRootFormatConv = CType(currentFormat.GetDefaultUSConversion(), RootFormatConversionInfo)
            m_ConversionInfo = defaultUSRootFormatConv

            ' Update the format specification if a new defaultUSRootFormatConv was found.
            If m_ConversionInfo Is Nothing Then Exit Sub

            ' Get the index of the RootFormat to update the formatSpecification
            Dim result As Integer = m_ConversionInfo.FormatName.LastIndexOf("#")
            ' Change the FormatSpecification if there is something to change
            If result > -1 Then
                m_FormatSpecification = m_ConversionInfo.FormatName.Substring(result + 1)
            End If
        End Sub

#End Region

#Region "Equals"
        Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
            ' This delegates to the = operator, so equality depends on FullFormatName only.
            Return TypeOf (obj) Is TypeFormatInfo AndAlso Me = CType(obj, TypeFormatInfo)
        End Function

        ''' <summary>
        ''' Returns a hash code matching <see cref="Equals"/>, based on <see cref="FullFormatName"/> ignoring case.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return StringComparer.InvariantCultureIgnoreCase.GetHashCode(Me.FullFormatName)
        End Function

        ''' <summary>
        ''' Determines of two instances of <see cref="TypeFormatInfo"/> are equal.
        ''' </summary>
        Public Shared Overloads Operator =(ByVal format1 As TypeFormatInfo, ByVal format2 As TypeFormatInfo) As Boolean
            ' Only one of the instances is Nothing
            If (format1 Is Nothing AndAlso format2 IsNot Nothing) OrElse
               (format1 IsNot Nothing AndAlso format2 Is Nothing) Then
                Return False
            End If

            ' Both instances are Nothing
            If format1 Is Nothing AndAlso format2 Is Nothing Then
                Return True
            End If

            ' The comparison ignores case. Scope and program id are part of the long name, so the
            ' same type held with scope First and with its resolved scope compares unequal.
            Return String.Equals(format1.FullFormatName, format2.FullFormatName, StringComparison.InvariantCultureIgnoreCase)
        End Operator

        ''' <summary>
        ''' Determines of two instances of <see cref="TypeFormatInfo"/> are different.
        ''' </summary>
        Public Shared Overloads Operator <>(ByVal format1 As TypeFormatInfo, ByVal format2 As TypeFormatInfo) As Boolean
            ' Only one of the instances is Nothing
            If (format1 Is Nothing AndAlso format2 IsNot Nothing) OrElse
               (format1 IsNot Nothing AndAlso format2 Is Nothing) Then
                Return True
            End If

            ' Both instances are Nothing
            If format1 Is Nothing AndAlso format2 Is Nothing Then
                Return False
            End If

            ' This must stay the exact negation of the = operator.
            Return Not String.Equals(format1.FullFormatName, format2.FullFormatName, StringComparison.InvariantCultureIgnoreCase)
        End Operator
#End Region

#Region " Clone() "

        Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
            Return Me.Clone()
        End Function

        ''' <summary>
        ''' Performs a deep copy by creating a new instance of <see cref="TypeFormatInfo"/> and initializing it with the properties of this instance.
        ''' </summary>
        ''' <returns>A new instance of <see cref="TypeFormatInfo"/>.</returns>
        Public Overloads Function Clone() As TypeFormatInfo
            ' Parsing the name again would force SNVT and SCPT types to the standard scope and
            ' others to First. A basic type therefore copies its own scope and program id over the
            ' parsed values. The type node is looked up during parsing, before those fields are
            ' overwritten. The cached conversion and converter are never copied; the clone reloads
            ' them lazily.
            If IsBasicType Then
                ' Create clone with all information from base type (scope and progid)
                Clone = New TypeFormatInfo(Me.FullFormatName)
                Clone.m_ProgramId = m_ProgramId
                Clone.m_FullName = m_FullName
                Clone.m_Scope = m_Scope
                Clone.m_TypeName = m_TypeName
                Clone.m_IsBasicType = True
            Else
                ' clone like a regular type.
                Clone = New TypeFormatInfo(Me.FullFormatName)
            End If
        End Function

#End Region

#End Region

#Region " Misc functions "

#Region " ExistsInDrf "

#Region " TypeRootNode Field"
        Private m_TypeRootNode As TreeNodeBase
#End Region

#Region " TypeRootNode Property"
        Public ReadOnly Property TypeRootNode() As TreeNodeBase
            Get
                If m_TypeRootNode Is Nothing Then
                    ' A Nothing result is not cached, so each read retries the lookup until a node
                    ' is found.
                    m_TypeRootNode = DrfManager.GetTypeTreeRootNode(Me)
                    If m_TypeRootNode IsNot Nothing Then m_TypeRootNode.Format = Me

                End If
                Return m_TypeRootNode
            End Get
        End Property
#End Region

#Region " ExistsInDrf Method"
        ''' <summary>
        ''' Checks if this type is properly defined from the set of known resource files.
        ''' </summary>
        ''' <returns><see langword="True"/> if the type is correctly defined; otherwise <see langword="False"/>.</returns>
        Public Function ExistsInDrf() As Boolean
            ' This reads the field directly, without the lazy lookup of TypeRootNode. An instance
            ' built by the basic-type constructors reports False until TypeRootNode has been read.
            Return Not m_TypeRootNode Is Nothing

        End Function
#End Region

#End Region

#End Region

#Region " Format Selector property"
        ''' <summary>
        ''' Gets the <see cref="FormatConverter"/> used inside this class. 
        ''' </summary>
        ''' <remarks>If the member variable was not initialized, validates first if a format is related to this instance then load the <see cref="FormatFile"/> containing the format and retrieve the associated <see cref="FormatConverter"/>. </remarks>
        Public ReadOnly Property FormatConverter() As FormatConverter
            Get
                ' If the converter was never loaded, this also reloads ConversionInfo from the
                ' current FormatName. That replaces any value set by ChangeToDefaultSI or
                ' ChangeToDefaultUS.
                If m_FormatConverter Is Nothing Then
                    ' Read the format information
                    ReadFormatConversion()
                End If
                Return m_FormatConverter
            End Get
        End Property
        Private m_FormatConverter As FormatConverter
#End Region

    End Class
End Namespace
