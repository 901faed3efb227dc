' Loads engineering-unit definitions from XML into groups and looks units up by id or name.
' UnitsManager keeps one shared list of UnitGroup objects, filled lazily on the first read of
' Groups, from the source UnitsSource names. Each UnitGroup is built from a Group node: it creates
' its Unit children, then resolves its SI and US base units by the ids in its baseSi and baseUs
' attributes. Every lookup scans groups and units in document order and returns the first match or
' Nothing. UnitsSource and UnitsFileCustomPath matter only if set before that first load.
Imports System.Xml

Namespace Units
    <DebuggerDisplayAttribute("UnitGroup, Name={Name}, Units={Units.Count}")>
    Public Class UnitGroup
        Private m_Name As String

        ''' <summary>
        ''' Filled in XML order, so a duplicate id or name resolves to the earliest unit.
        ''' </summary>
        Private m_Units As New List(Of Unit)

        Private m_BaseSiUnit As Unit
        Private m_BaseUsUnit As Unit

        Public ReadOnly Property Name As String
            Get
                Return m_Name
            End Get
        End Property

        Public ReadOnly Property Units As List(Of Unit)
            Get
                Return m_Units
            End Get
        End Property

        Public ReadOnly Property BaseSiUnit As Unit
            Get
                Return m_BaseSiUnit
            End Get
        End Property

        Public ReadOnly Property BaseUsUnit As Unit
            Get
                Return m_BaseUsUnit
            End Get
        End Property

        ''' <summary>
        ''' Tells whether the SI and US base units of this group differ.
        ''' </summary>
        Public ReadOnly Property HasDifferentBaseUnits As Boolean
            Get
                ' Compares references, not ids. Equal baseSi and baseUs ids resolve to the same
                ' Unit and give False, and two unresolved (Nothing) base units also give False.
                Return m_BaseSiUnit IsNot m_BaseUsUnit
            End Get
        End Property

        Public Sub New()

        End Sub

        Friend Sub New(node As XmlNode)
            m_Name = [Shared].Xml.XmlTools.GetAttributeValue("name", node, String.Empty)

            Dim unitNodes = node.SelectNodes("child::Unit")
            For Each unitNode As XmlNode In unitNodes
                ' Units are created before the base ids are resolved, because GetUnit searches
                ' m_Units.
                Dim unit As New Unit(Me, unitNode)
                m_Units.Add(unit)
            Next

            Dim id As EngineeringUnits
            ' A missing attribute yields "-1", which normally matches no unit and leaves the base
            ' unit Nothing. Text that cannot be parsed makes TryParse write 0 into id.
            Dim baseSiId As String = [Shared].Xml.XmlTools.GetAttributeValue("baseSi", node, -1)
            Int32.TryParse(baseSiId, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, id)

            m_BaseSiUnit = GetUnit(id)

            Dim baseUsId As String = [Shared].Xml.XmlTools.GetAttributeValue("baseUs", node, -1)

            ' Reuses id; TryParse overwrites it on success and on failure, so the SI value does
            ' not carry over.
            Int32.TryParse(baseUsId, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, id)

            m_BaseUsUnit = GetUnit(id)
        End Sub

        Public Function GetUnit(id As EngineeringUnits) As Unit
            For Each unit In Me.Units
                If unit.Id = id Then
                    Return unit
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Name and ShortName are both checked case-insensitively for each unit in turn, so an
        ''' earlier unit matching by ShortName beats a later one matching by Name.
        ''' </summary>
        Public Function GetUnit(name As String) As Unit
            For Each unit In Me.Units
                If String.Equals(unit.Name, name, StringComparison.InvariantCultureIgnoreCase) Then
                    Return unit
                End If

                If String.Equals(unit.ShortName, name, StringComparison.InvariantCultureIgnoreCase) Then
                    Return unit
                End If
            Next
            Return Nothing
        End Function
    End Class

    Public Class UnitsManager
        Public Const UnitsFileName As String = "EngineeringUnits.xml"
        ''' <summary>
        ''' Also serves as the lock object for loading.
        ''' </summary>
        Private Shared _Groups As New List(Of UnitGroup)
        Private Shared _UnitsSource As UnitsFileSource = UnitsFileSource.EmbeddedResource
        Private Shared _UnitsFileCustomPath As String = String.Empty
        Private Shared _Loaded As Boolean

        Public Shared ReadOnly Property Groups As List(Of UnitGroup)
            Get
                ' Every read goes through LoadUnits and takes its lock, even after loading has
                ' finished.
                LoadUnits()

                Return _Groups
            End Get
        End Property

        Public Shared Property UnitsSource As UnitsFileSource
            Get
                Return _UnitsSource
            End Get
            Set(value As UnitsFileSource)
                _UnitsSource = value
            End Set
        End Property

        Public Shared Property UnitsFileCustomPath As String
            Get
                Return _UnitsFileCustomPath
            End Get
            Set(value As String)
                _UnitsFileCustomPath = value
            End Set
        End Property

        Private Sub New()
        End Sub

        Private Shared Sub LoadUnits()
            SyncLock _Groups
                ' Checked inside the lock so concurrent first callers load the file only once.
                If _Loaded Then Return

                Select Case _UnitsSource
                    Case UnitsFileSource.EmbeddedResource : LoadUnitsFromEmbeddedResource()
                    Case UnitsFileSource.ApplicationDirectory : LoadUnitsFile(IO.Path.Combine(My.Application.Info.DirectoryPath, UnitsFileName))
                    Case UnitsFileSource.UnitsSubDirectory : LoadUnitsFile(IO.Path.Combine(My.Application.Info.DirectoryPath, "Units\EngineeringUnits.xml"))
                    Case UnitsFileSource.CustomPath : LoadUnitsFile(_UnitsFileCustomPath)
                    Case Else : LoadUnitsFromEmbeddedResource()
                End Select

                ' Set only after the load completes.
                _Loaded = True
            End SyncLock
        End Sub

        Private Shared Sub LoadUnitsFromEmbeddedResource()
            Dim xml As String
            Using s = Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("Braretix.Network.Data.EngineeringUnits.xml")
                Dim data(s.Length - 1) As Byte
                s.Read(data, 0, data.Length)
                ' The resource bytes are decoded as UTF-8 before being parsed.
                xml = Text.Encoding.UTF8.GetString(data)
            End Using

            LoadUnitsXml(xml)
        End Sub

        Private Shared Sub LoadUnitsFile(filePath As String)
            ' A missing file, including an empty custom path, for which File.Exists returns False,
            ' falls back to the embedded resource.
            If Not IO.File.Exists(filePath) Then
                LoadUnitsFromEmbeddedResource() : Return
            End If

            LoadUnitsXml(IO.File.ReadAllText(filePath))
        End Sub

        Private Shared Sub LoadUnitsXml(xml As String)
            Dim doc As New XmlDocument
            doc.LoadXml(xml)

            ' Only Group elements directly under a root Groups element are read.
            Dim groupNodes = doc.SelectNodes("/Groups/child::Group")
            For Each groupNode As XmlNode In groupNodes
                Dim unitGroup As New UnitGroup(groupNode)
                _Groups.Add(unitGroup)
            Next
        End Sub

        Public Shared Function GetUnit(id As EngineeringUnits) As Unit
            Dim returnValue As Unit = Nothing

            For Each unitGroup In Groups
                returnValue = unitGroup.GetUnit(id)
                If returnValue IsNot Nothing Then Return returnValue
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' For callers holding a numeric unit code (a BACnet units property value).
        ''' </summary>
        Public Shared Function GetUnit(id As Double) As Unit
            ' CInt rounds to the nearest integer with ties to even, so 95.0 gives 95 and 2.5 gives
            ' 2.
            Return GetUnit(CType(CInt(id), EngineeringUnits))
        End Function

        Public Shared Function GetUnit(name As String) As Unit
            Dim returnValue As Unit = Nothing

            For Each unitGroup In Groups
                returnValue = unitGroup.GetUnit(name)
                If returnValue IsNot Nothing Then Return returnValue
            Next

            Return Nothing
        End Function

        Public Shared Function GetAllUnits() As List(Of Unit)
            Dim returnValue As New List(Of Unit)
            For Each unitGroup In Groups
                For Each unit In unitGroup.Units
                    returnValue.Add(unit)
                Next
            Next
            Return returnValue
        End Function

        Public Shared Function FormatValue(value As Double, unitId As EngineeringUnits) As String
            Dim unit = UnitsManager.GetUnit(unitId)
            If unit Is Nothing Then
                ' An unknown unit id still returns the bare number, formatted by CStr with the
                ' current culture.
                Return CStr(value)
            End If

            Return unit.FormatValue(value)
        End Function

        Public Shared Function ConvertValue(value As Double, fromUnit As Unit, toUnit As Unit) As Double
            ' Calls fromUnit directly with no lookup. The id overload below is the one that
            ' handles unknown units.
            Return fromUnit.ConvertValue(value, toUnit)
        End Function

        Public Shared Function ConvertValue(value As Double, fromUnitId As EngineeringUnits, toUnitId As EngineeringUnits) As Double
            Dim fromUnit = UnitsManager.GetUnit(fromUnitId)
            Dim toUnit = UnitsManager.GetUnit(toUnitId)

            ' If either id is unknown, the input comes back unchanged: 20 from an unknown unit
            ' stays 20.
            If fromUnit Is Nothing OrElse toUnit Is Nothing Then Return value

            Return fromUnit.ConvertValue(value, toUnit)
        End Function
    End Class

End Namespace
