' Maps numbers to text labels through an ordered list of members, each either a single fixed value
' or a numeric range. An enumeration can be loaded from XML, saved back to XML, or turned into one
' compact string for serialization. Value lookups walk the members in order, so the first member
' that matches wins. Name and Key fill each other in when one is empty. Adding, removing or
' changing a member raises a "Members" PropertyChanged event. An attached manager supplies the
' manager key and the read-only state. After deserialization only the stored manager key remains,
' until SetManager attaches a manager again. GetObjectData and SetObjectData must agree on the
' "ManagerKey¤Key¤Name(members)" format.
Imports System.Globalization
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Runtime.Serialization
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml
Imports Braretix
Imports Braretix.Shared
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Xml

Namespace CustomEnumerations
    ''' <summary>
    ''' Every field is NonSerialized, so the runtime serializer keeps only the "EnumValue" string
    ''' built by GetObjectData. Tag and Manager do not survive serialization; only the manager's key
    ''' is kept, as text.
    ''' </summary>
    <Serializable()> _
    Public Class Enumeration
        Inherits SerializableObject
        Implements System.ICloneable
        Implements INotifyPropertyChanged
        Implements IReadableObject


#Region " Fields "

        <NonSerialized()> Private m_Name As String

        <NonSerialized()> Private m_Key As String

        ''' <summary>
        ''' The field initializer runs before each constructor body, the deserialization constructor
        ''' included, so the collection exists when SetObjectData adds members. Because the field is
        ''' WithEvents, the reassignment in New(name) moves the Inserted, Removed and
        ''' ItemPropertyChanged handlers onto the new collection.
        ''' </summary>
        <NonSerialized()> Private WithEvents m_Members As EnumerationMemberCollection = New EnumerationMemberCollection

        <NonSerialized()> Private m_Tag As Object

        <NonSerialized()> Private m_Manager As IEnumerationManager

        ''' <summary>
        ''' Holds a manager key only while no manager is attached. SetObjectData and Clone fill it,
        ''' and SetManager clears it.
        ''' </summary>
        <NonSerialized()> Private m_ManagerKey As String

#End Region


#Region " Properties "

        Public Property Name() As String
            Get
                Return m_Name
            End Get
            Set(ByVal value As String)
                Dim previousValue As String = m_Name
                ' VB string comparison treats Nothing and "" as equal, so replacing one with the
                ' other raises no event.
                If previousValue <> value Then
                    m_Name = value
                    ' When Key is empty it takes the new Name, and Key's setter then sees Name
                    ' already set, so the two setters do not loop. Observers receive the "Key"
                    ' change before the "Name" change.
                    If String.IsNullOrEmpty(Key) Then Key = m_Name
                    NotifyPropertyChanged("Name", previousValue, value)
                End If
            End Set
        End Property


        Public Property Key() As String
            Get
                Return m_Key
            End Get
            Set(ByVal value As String)
                Dim previousValue As String = m_Key
                If previousValue <> value Then
                    m_Key = value
                    ' This mirrors the Name setter: an empty Name takes the new Key, and the
                    ' "Name" event is raised before the "Key" event.
                    If String.IsNullOrEmpty(Name) Then Name = m_Key
                    NotifyPropertyChanged("Key", previousValue, value)
                End If
            End Set
        End Property


        ''' <summary>
        ''' Conserver une version read only de la proprit Members afin d'empcher les modifications directes, qui sont susceptibles de faire passer l'attachement d'un Enumeration  une
        ''' classe qui ne prend pas en charge la modification des valeurs de l'numration (exemple, BacnetEnumeration)
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly Property Members() As EnumerationMemberCollection
            Get
                Return m_Members
            End Get
        End Property


        ''' <summary>
        ''' Permet d'associer un tag  l'numration
        ''' </summary>
        Public ReadOnly Property Tag() As Object
            Get
                Return m_Tag
            End Get
        End Property


        ''' <summary>
        ''' Gestionnaire  qui appartient l'numration
        ''' </summary>
        Public ReadOnly Property Manager() As IEnumerationManager
            Get
                Return m_Manager
            End Get
        End Property


        ''' <summary>
        ''' Cl du managed attach aprs dsrialization, afin de rcuprer (normalement) le float correspondant aprs la phase de chargement, dans "PostObjectDeserialization".
        ''' </summary>
        Public ReadOnly Property ManagerKey() As String
            Get
                ' An attached manager's key takes precedence. Otherwise the key stored by
                ' deserialization or Clone is used, and the result is "" rather than Nothing when
                ' neither exists.
                If m_Manager IsNot Nothing Then
                    Return m_Manager.ManagerKey
                ElseIf m_ManagerKey Is Nothing Then
                    Return String.Empty
                Else
                    Return m_ManagerKey
                End If
            End Get
        End Property


        ''' <summary>
        ''' ManagerKey¤EnumerationKey (i.e. "Braretix.Bacnet¤EngineeringUnits")
        ''' </summary>
        Public ReadOnly Property FullKey() As String
            Get
                Return EnumerationHelper.GetEnumerationFullKey(ManagerKey, Key)
            End Get
        End Property


        Public ReadOnly Property IsReadOnly() As Boolean
            Get
                If Manager Is Nothing Then
                    Return False
                Else
                    ' Si l'numration est attache  un manager qui ne prend pas en charge le changement dynamique, on interdit aussi les modifications.
                    Return Manager.IsReadOnly
                End If
            End Get
        End Property

#End Region


#Region " Constructors "

        Public Sub New()
            Me.New(String.Empty)
        End Sub


        ''' <summary>
        ''' Assigns the fields directly, so Name and Key both equal the argument and no
        ''' PropertyChanged event is raised.
        ''' </summary>
        Public Sub New(ByVal name As String)
            m_Name = name
            m_Key = name
            m_Members = New EnumerationMemberCollection
        End Sub


        Public Sub New(ByVal node As XmlNode)
            Me.New(node, True)
        End Sub


        ''' <summary>
        ''' Accepts two layouts. In the older one, Range and Fixed child elements sit under a
        ''' Members element and are read with the legacy flag set to True. In the newer one, Range,
        ''' Fixed or Member elements are direct children and are read with the flag False. Element
        ''' names are matched without regard to case, and any other element is ignored. When
        ''' replaceEmptyKeyByName is False, Key can stay empty even though Name is set.
        ''' </summary>
        Public Sub New(ByVal node As XmlNode, ByVal replaceEmptyKeyByName As Boolean)
            m_Name = XmlTools.GetAttributeValue("name", node, String.Empty)
            m_Key = XmlTools.GetAttributeValue("key", node, String.Empty)

            If replaceEmptyKeyByName AndAlso String.IsNullOrEmpty(m_Key) Then
                m_Key = m_Name
            End If

            ' If the Members wrapper has at least one child, only those children are read. The
            ' direct-children layout is tried only when the wrapper is missing or empty.
            Dim listNode As XmlNodeList = node.SelectNodes("child::Members/*")
            If listNode.Count > 0 Then
                ' Pour chaque limite
                For Each xmlMember As XmlNode In listNode
                    If String.Equals(xmlMember.Name, "Range", StringComparison.InvariantCultureIgnoreCase) Then
                        Me.Members.Add(New RangeEnumerationMember(xmlMember, True))
                    ElseIf String.Equals(xmlMember.Name, "Fixed", StringComparison.InvariantCultureIgnoreCase) Then
                        Me.Members.Add(New FixedValueEnumerationMember(xmlMember, True))
                    End If
                Next
            Else
                listNode = node.SelectNodes("child::*")
                For Each xmlMember As XmlNode In listNode
                    If String.Equals(xmlMember.Name, "Range", StringComparison.InvariantCultureIgnoreCase) Then
                        Me.Members.Add(New RangeEnumerationMember(xmlMember, False))
                    ElseIf String.Equals(xmlMember.Name, "Fixed", StringComparison.InvariantCultureIgnoreCase) OrElse String.Equals(xmlMember.Name, "Member", StringComparison.InvariantCultureIgnoreCase) Then
                        Me.Members.Add(New FixedValueEnumerationMember(xmlMember, False))
                    End If
                Next
            End If
        End Sub


        ''' <summary>
        ''' Only the base class is called here. Name, Key, the manager key and the members are
        ''' filled by the SetObjectData override.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub


#Region " Methods "

        Public Sub NotifyPropertyChanged(ByVal propertyName As String, ByVal oldValue As Object, ByVal newValue As Object)
            Me.OnPropertyChanged(New PropertyChangedEventArgs(Me, propertyName, oldValue, newValue))
        End Sub
        Protected Overridable Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
            RaiseEvent PropertyChanged(Me, e)
        End Sub


        ''' <summary>
        ''' Rcupre la valeur textuelle associe  une valeur numrique (started=1,stopped=0)
        ''' </summary>
        ''' <param name="value">Valeur numrique de la proprit</param>
        Public Function GetMemberFromNumericValue(ByVal value As Double) As IEnumerationMember
            Return Me.GetMemberFromNumericValue(value, EnumLookupMethod.ByMemberValue)
        End Function


        ''' <summary>
        ''' Rcupre la valeur textuelle associe  une valeur numrique (started=1,stopped=0)
        ''' </summary>
        ''' <param name="value">Valeur numrique de la proprit</param>
        Public Function GetMemberFromNumericValue(ByVal value As Double, ByVal lookupMethod As EnumLookupMethod) As IEnumerationMember
            ' ByMemberValue returns the first member whose ContainsValue accepts the value.
            ' ByMemberIndex is zero-based and ByMemberNumber is one-based, for example 2 returns
            ' Members(1) with ByMemberNumber. CInt rounds half to even, so 2.5 becomes 2 and 3.5
            ' becomes 4.
            Select Case lookupMethod
                Case EnumLookupMethod.ByMemberValue
                    For Each member As IEnumerationMember In Me.m_Members
                        If member.ContainsValue(value) Then Return member
                    Next

                Case EnumLookupMethod.ByMemberIndex
                    ' A value outside the Integer range makes CInt throw. The exception is
                    ' swallowed and the method falls through to return Nothing.
                    Try
                        Dim index As Integer = CInt(value)
                        If index >= 0 AndAlso index < Me.m_Members.Count Then
                            Return Me.m_Members.Item(index)
                        End If
                    Catch ex As Exception
                    End Try

                Case EnumLookupMethod.ByMemberNumber
                    Try
                        Dim index As Integer = CInt(value)
                        If index >= 1 AndAlso index <= Me.m_Members.Count Then
                            Return Me.m_Members.Item(index - 1)
                        End If
                    Catch ex As Exception
                    End Try
            End Select

            ' This is reached when no member matches, the index is out of range, or the lookup
            ' method is not one of the three handled.
            Return Nothing
        End Function


        ''' <summary>
        ''' Rcupre la valeur textuelle associe  une valeur numrique (started=1,stopped=0)
        ''' </summary>
        ''' <param name="value">Valeur numrique de la proprit</param>
        Public Function GetTextValueFromNumericValue(ByVal value As Double) As String
            Return Me.GetTextValueFromNumericValue(value, EnumLookupMethod.ByMemberValue)
        End Function


        ''' <summary>
        ''' Rcupre la valeur textuelle associe  une valeur numrique (started=1,stopped=0)
        ''' </summary>
        ''' <param name="value">Valeur numrique de la proprit</param>
        Public Function GetTextValueFromNumericValue(ByVal value As Double, ByVal lookupMethod As EnumLookupMethod) As String
            ' When no member matches, the number itself is returned as text in the current
            ' culture, so 3.5 appears as "3,5" under a French culture.
            Dim member As IEnumerationMember = Me.GetMemberFromNumericValue(value, lookupMethod)
            If member IsNot Nothing Then
                Return member.TextValue
            Else
                Return value.ToString()
            End If
        End Function


        ''' <summary>
        ''' Remplira les informations d'inialisation dans 'info' pour obtenir une srialization partielle (sans membre)
        ''' </summary>
        Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' Builds "ManagerKey¤Key¤Name(members)", or "Key¤Name(members)" when there is no
            ' manager key. Example: "Braretix.Bacnet¤Units¤Units(s=0,e=10,t=Low|v=20,t=High)".
            ' Numbers use invariant culture, so the decimal separator is always ".".
            Dim enumValue As String = String.Empty

            If Not String.IsNullOrEmpty(Me.ManagerKey) Then
                enumValue += String.Concat(Me.ManagerKey, "¤")
            End If

            enumValue += String.Concat(Me.Key, "¤", Me.Name, "(")

            ' On met toutes les limites dans la liste pour dfinir l'numration (suivant ce format : s=x,e=y,t=Text1|s=z,e=w,t=Texte2|v=v,t=Text3| ... )
            For Each member As IEnumerationMember In Me.Members
                Select Case True
                    Case TypeOf member Is RangeEnumerationMember
                        Dim rangeMember As RangeEnumerationMember = CType(member, RangeEnumerationMember)
                        ' SetObjectData reads each text up to the next "|" or ")". Member texts,
                        ' like the key and name around "¤" and "(", are therefore expected to
                        ' avoid those characters.
                        enumValue += String.Format("s={0},e={1},t={2}", Convert.ToString(rangeMember.StartValue, CultureInfo.InvariantCulture), Convert.ToString(rangeMember.EndValue, CultureInfo.InvariantCulture), rangeMember.TextValue)
                    Case TypeOf member Is FixedValueEnumerationMember
                        Dim fixedMember As FixedValueEnumerationMember = CType(member, FixedValueEnumerationMember)
                        enumValue += String.Format("v={0},t={1}", Convert.ToString(fixedMember.NumericValue, CultureInfo.InvariantCulture), fixedMember.TextValue)
                End Select

                ' A "|" follows every member, including a member of any other type that adds
                ' nothing else. TrimEnd then strips the trailing separators, and with no members
                ' the result ends in "Name()".
                enumValue += "|"
            Next

            enumValue = enumValue.TrimEnd("|"c)
            enumValue += ")"

            info.AddValue("EnumValue", enumValue)
        End Sub


        ''' <summary>
        ''' Rebuilds the enumeration from the string written by GetObjectData. ManagerKey matches
        ''' only when a second "¤" follows before any "(". So "A¤B¤C(" gives manager A, key B and
        ''' name C, while "B¤C(" gives key B only, and "C(" gives the name alone, with Key then set
        ''' equal to it.
        ''' </summary>
        Protected Overrides Sub SetObjectData(ByVal info As SerializationInfo)
            Dim patternEnum As String = String.Empty

            patternEnum += "\s*"
            patternEnum += "((?<ManagerKey>[^\(\¤)]*)¤(?=[^\(\¤)]*¤))?"
            patternEnum += "((?<EnumKey>[^\(\¤)]*)¤)?"
            patternEnum += "(?<EnumName>[^\(\)]*)\("

            ' A member value is a decimal number with an optional exponent, Infinity or NaN.
            Dim patternNumber As String = "(?:-?\d*\.?\d*(?:E[+-]?\d+)?|-?Infinity|NaN)"

            ' The Member group repeats, and each member ends at "|" or the closing ")". .NET keeps
            ' every capture of a repeated group, so the n-th Range capture lines up with the n-th
            ' RangeStart, RangeEnd and RangeText captures.
            patternEnum += "((?<Member>(?<Range>\s*s=(?<RangeStart>" + patternNumber + ")\s*,\s*e=(?<RangeEnd>" + patternNumber + ")\s*,\s*t=(?<RangeText>[^\|\)]*))" + _
                           "|(?<Fixed>\s*v=(?<Value>" + patternNumber + ")\s*,\s*t=(?<Text>[^\|\)]*)))(\||\)))*"

            ' Any conversion failure stops processing silently. Members already added stay in
            ' place, while Name, Key and the manager key are left unset, because they are assigned
            ' only after both member loops.
            Try

                Dim currentEnum As String = info.GetString("EnumValue")
                Dim matchEnum As Match = Regex.Match(currentEnum, patternEnum, RegexOptions.IgnoreCase)
                If matchEnum.Success Then
                    Dim startValue As Double
                    Dim endValue As Double
                    Dim textValue As String
                    Dim captureIndex As Integer

                    ' All ranges are added before all fixed members, whatever order was written.
                    ' For example, "v=1,t=A|s=2,e=5,t=B" reloads as range B and then fixed A,
                    ' which changes the positions that index lookups see.
                    For Each currentRange As Capture In matchEnum.Groups("Range").Captures
                        startValue = Convert.ToDouble(matchEnum.Groups("RangeStart").Captures(captureIndex).Value, CultureInfo.InvariantCulture)
                        endValue = Convert.ToDouble(matchEnum.Groups("RangeEnd").Captures(captureIndex).Value, CultureInfo.InvariantCulture)
                        textValue = matchEnum.Groups("RangeText").Captures(captureIndex).Value
                        captureIndex += 1

                        Me.Members.Add(New RangeEnumerationMember(textValue, startValue, endValue))
                    Next

                    captureIndex = 0
                    For Each fixed As Capture In matchEnum.Groups("Fixed").Captures
                        startValue = Convert.ToDouble(matchEnum.Groups("Value").Captures(captureIndex).Value, CultureInfo.InvariantCulture)
                        textValue = matchEnum.Groups("Text").Captures(captureIndex).Value
                        captureIndex += 1

                        Me.Members.Add(New FixedValueEnumerationMember(textValue, startValue))
                    Next

                    Me.m_Name = matchEnum.Groups("EnumName").Value
                    If matchEnum.Groups("EnumKey").Success Then
                        Me.m_Key = matchEnum.Groups("EnumKey").Value
                    Else
                        Me.m_Key = Me.m_Name
                    End If

                    ' Without a manager part, m_ManagerKey stays Nothing, and ManagerKey then
                    ' reports "".
                    If matchEnum.Groups("ManagerKey").Success Then
                        Me.m_ManagerKey = matchEnum.Groups("ManagerKey").Value
                    End If

                End If
            Catch ex As Exception
            End Try
        End Sub


        ''' <summary>
        ''' A missing directory is created, and any failure to create it is logged and rethrown. An
        ''' existing file has its attributes reset first, so that a read-only file can still be
        ''' overwritten.
        ''' </summary>
        Public Sub SaveToXmlFile(ByVal fileName As String)
            If Not Directory.Exists(Path.GetDirectoryName(fileName)) Then
                Try
                    Directory.CreateDirectory(Path.GetDirectoryName(fileName))
                Catch ex As Exception
                    ErrorManager.LogError(ex)
                    Throw
                End Try
            End If

            ' On force l'criture mme si le fichier existe dj, et ce mme si il est marqu en lecture seule
            If File.Exists(fileName) Then File.SetAttributes(fileName, FileAttributes.Normal)

            File.WriteAllText(fileName, GetSerializationXml())
        End Sub


        Public Function GetSerializationXml() As String
            Dim settings As New XmlWriterSettings()
            settings.Indent = True

            Return GetSerializationXml(settings)
        End Function


        ''' <summary>
        ''' The declaration is written by hand as the first node and declares UTF-8, which matches
        ''' the default encoding File.WriteAllText uses in SaveToXmlFile.
        ''' </summary>
        Public Function GetSerializationXml(ByVal settings As XmlWriterSettings) As String
            Dim xmlString As New StringBuilder()

            Using writer As XmlWriter = XmlWriter.Create(xmlString, settings)
                writer.WriteProcessingInstruction("xml", "version=""1.0"" encoding=""UTF-8""")

                Me.WriteXml(writer)

                writer.WriteEndDocument()
                ' Close flushes buffered output into the StringBuilder before it is read.
                writer.Close()
            End Using

            Return xmlString.ToString()
        End Function


        ''' <summary>
        ''' Writes the newer attribute-based layout, which New(node) reads back with the legacy flag
        ''' False. Numbers use invariant culture, and every member that is not fixed is treated as a
        ''' range.
        ''' </summary>
        Public Sub WriteXml(ByVal writer As XmlWriter)
            writer.WriteStartElement("Enumeration")
            writer.WriteAttributeString("name", Me.m_Name)
            writer.WriteAttributeString("key", Me.m_Key)
            For Each member As IEnumerationMember In Members
                If TypeOf member Is FixedValueEnumerationMember Then
                    writer.WriteStartElement("Fixed")
                    writer.WriteAttributeString("value", DirectCast(member, FixedValueEnumerationMember).NumericValue.ToString(CultureInfo.InvariantCulture))
                    writer.WriteAttributeString("text", DirectCast(member, FixedValueEnumerationMember).TextValue)
                    writer.WriteEndElement()
                Else
                    writer.WriteStartElement("Range")
                    writer.WriteAttributeString("start", DirectCast(member, RangeEnumerationMember).StartValue.ToString(CultureInfo.InvariantCulture))
                    writer.WriteAttributeString("end", DirectCast(member, RangeEnumerationMember).EndValue.ToString(CultureInfo.InvariantCulture))
                    writer.WriteAttributeString("text", DirectCast(member, RangeEnumerationMember).TextValue)
                    writer.WriteEndElement()
                End If
            Next

            writer.WriteEndElement()
        End Sub


        ''' <summary>
        ''' The element is produced by serializing to text and reparsing it, so its content matches
        ''' GetSerializationXml exactly.
        ''' </summary>
        Public Function WriteToXmlNode(ByVal parentNode As XmlNode) As XmlNode
            Dim doc As New XmlDocument()
            doc.LoadXml(Me.GetSerializationXml())
            XmlTools.ImportNodeIntoNode(doc.DocumentElement, parentNode)

            Return doc.DocumentElement
        End Function


        ''' <summary>
        ''' Name and Key are copied, and the ManagerKey value, even one coming from an attached
        ''' manager, becomes the clone's stored key. Every member must implement ICloneable and is
        ''' cloned individually. Tag and Manager are not copied, so the clone is detached and not
        ''' read-only.
        ''' </summary>
        Public Function Clone() As Enumeration
            Dim clonedEnumeration As New Enumeration(Me.Name())
            clonedEnumeration.Key = Me.Key()
            clonedEnumeration.m_ManagerKey = Me.ManagerKey
            For Each member As IEnumerationMember In Members
                clonedEnumeration.Members.Add(DirectCast(DirectCast(member, ICloneable).Clone(), IEnumerationMember))
            Next

            Return clonedEnumeration
        End Function
        Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
            Return Me.Clone()
        End Function

#End Region

#Region "NextValue"
        ''' <summary>
        ''' Returns one more than the largest of startValue - 1, every fixed value and every range
        ''' end, so the result is never below startValue. For example, startValue 0 with fixed 3 and
        ''' range 5 to 8 gives 8 + 1 = 9, and with no members it gives startValue.
        ''' </summary>
        Public Function GetNextValue(ByVal startValue As Double) As Double
            Dim maxValue As Double = startValue - 1

            For Each member As IEnumerationMember In Members
                If TypeOf (member) Is FixedValueEnumerationMember Then
                    Dim FixedMember As FixedValueEnumerationMember = DirectCast(member, FixedValueEnumerationMember)
                    maxValue = Math.Max(FixedMember.NumericValue, maxValue)
                ElseIf TypeOf (member) Is RangeEnumerationMember Then
                    Dim RangeMember As RangeEnumerationMember = DirectCast(member, RangeEnumerationMember)

                    maxValue = Math.Max(RangeMember.EndValue, maxValue)
                End If

            Next

            Return maxValue + 1
        End Function
#End Region

#Region " Internal Methods "

        Friend Sub SetTag(ByVal tag As Object)
            Me.m_Tag = tag
        End Sub


        ''' <summary>
        ''' Clearing the stored key makes ManagerKey come from the manager. Passing Nothing
        ''' therefore leaves ManagerKey as "".
        ''' </summary>
        Friend Sub SetManager(ByVal manager As IEnumerationManager)
            Me.m_Manager = manager
            Me.m_ManagerKey = Nothing
        End Sub

#End Region

#End Region


#Region " Private Methods "

        ''' <summary>
        ''' These handlers relay collection changes as a "Members" property change. An insertion
        ''' reports the new element, a removal reports the old one, and a member property change
        ''' carries the modified object as both old and new value.
        ''' </summary>
        Private Sub OnEnumerationMemberInserted(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.PowerListEventArgs(Of IEnumerationMember)) Handles m_Members.Inserted
            Me.OnPropertyChanged(New PropertyChangedEventArgs(Me, "Members", Nothing, e.Element))
        End Sub


        Private Sub OnEnumerationMemberItemPropertyChanged(ByVal sender As Object, ByVal e As ItemPropertyChangedEventArgs) Handles m_Members.ItemPropertyChanged
            Me.OnPropertyChanged(New PropertyChangedEventArgs(Me, "Members", e, e.ModifiedObject, e.ModifiedObject))
        End Sub


        Private Sub OnEnumerationMemberRemoved(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.PowerListEventArgs(Of IEnumerationMember)) Handles m_Members.Removed
            Me.OnPropertyChanged(New PropertyChangedEventArgs(Me, "Members", e.Element, Nothing))
        End Sub

#End Region


#Region " Interface "

        ''' <summary>
        ''' The event is raised only through OnPropertyChanged, which subclasses can override to
        ''' intercept every notification.
        ''' </summary>
        Public Event PropertyChanged As INotifyPropertyChanged.PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

    End Class

End Namespace
