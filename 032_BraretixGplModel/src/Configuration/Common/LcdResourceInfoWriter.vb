' Serializes one resource's display record for an LCD screen configuration into a binary stream,
' using the owning manager's project and its shared string-page registry. WriteToStream drives
' everything. It asks the overridable getters for the measurement system, the source and
' destination units, the conversion factors and the enumeration page. It passes the units through
' a fix-up for custom unit id 261, then writes fixed-width fields in the platform's endianness.
' The caller sets the Allow flags and the Custom properties before WriteToStream, and they change
' what the getters return. Enumeration pages are created once per key and registered on the
' manager, so later writers with the same format reuse them.
Option Strict On
Option Explicit On
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Info.DataType
Imports System.Runtime.InteropServices
Imports Microsoft
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports System.Reflection
Imports Braretix.Gpl.Model.Configuration.Common.Behaviors
Imports Braretix.Shared.Xml
Imports Braretix.Network.Data.Lon
Imports Braretix.Shared.FileManagement
Imports System.Windows.Forms
Imports System.Linq
Imports Braretix.Gpl.Model.Network.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Configuration.Lon


Namespace Configuration.Common

    Public Class LcdResourceInfoWriter
        Public ReadOnly Property Manager As LcdScreenConfigurationManager

        Public ReadOnly Property Resource As ResourceUsageInfo

        ''' <summary>
        ''' Neither argument is checked. Resource is read by every getter, and Manager by
        ''' GetDefaultMeasurementSystem and GetEnumerationPage, so both must be set before
        ''' WriteToStream.
        ''' </summary>
        Public Sub New(manager As LcdScreenConfigurationManager, resource As ResourceUsageInfo)
            Me.Manager = manager
            Me.Resource = resource
        End Sub

        ''' <summary>
        ''' When False, all three unit getters return Nothing, the fix-up leaves them alone, and
        ''' each unit id is written as &amp;HFFFF.
        ''' </summary>
        Public Property AllowUnits As Boolean = True

        ''' <summary>
        ''' When False, GetEnumerationPage returns before touching the manager, so no page is
        ''' registered and the page byte is 0.
        ''' </summary>
        Public Property AllowEnumeration As Boolean = True

        ''' <summary>
        ''' When False, WriteToStream ignores the overridable conversion getters and writes the
        ''' identity pair: multiplier 1 and offset 0.
        ''' </summary>
        Public Property AllowConversionFactors As Boolean = True


        ''' <summary>
        ''' Replaces Resource.ResourceFormat in both GetSourceUnit and GetEnumerationPage. Left as
        ''' Nothing, the resource's own format is used.
        ''' </summary>
        Public Property CustomResourceFormat As PortFormat
        ''' <summary>
        ''' Written as the record's last byte, with 0 written when it has no value.
        ''' </summary>
        Public Property CustomResourceData As System.Nullable(Of Byte)

        ''' <summary>
        ''' Precedence: a resource carrying its own units wins over any format, even a custom one.
        ''' Next come an engineering-units format, then a DRF format mapped through
        ''' LonUnitMappingManager. Any other format gives Nothing.
        ''' </summary>
        Protected Overridable Function GetSourceUnit() As Units.Unit
            Dim f As PortFormat = Resource.ResourceFormat
            If CustomResourceFormat IsNot Nothing Then f = CustomResourceFormat

            If Not AllowUnits Then
                Return Nothing
            ElseIf TypeOf Resource Is IResourceWithUnits Then
                Return DirectCast(Resource, IResourceWithUnits).BaseUnits

            ElseIf TypeOf f Is EngineeringUnitsFormat Then
                Return DirectCast(f, EngineeringUnitsFormat).Units

            ElseIf TypeOf f Is DrfFormat Then
                Return LonUnitMappingManager.GetUnit(DirectCast(f, DrfFormat).Format)

            Else
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' Only resources implementing IResourceWithUnits have SI and US destinations; for all
        ''' others this method and GetDestinationUSUnit return Nothing.
        ''' </summary>
        Protected Overridable Function GetDestinationSIUnit() As Units.Unit
            If Not AllowUnits Then
                Return Nothing
            ElseIf TypeOf Resource Is IResourceWithUnits Then
                Return DirectCast(Resource, IResourceWithUnits).SIUnits
            Else
                Return Nothing
            End If
        End Function

        Protected Overridable Function GetDestinationUSUnit() As Units.Unit
            If Not AllowUnits Then
                Return Nothing
            ElseIf TypeOf Resource Is IResourceWithUnits Then
                Return DirectCast(Resource, IResourceWithUnits).USUnits
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Works on the three units in place through ByRef, so WriteToStream writes the adjusted
        ''' values, and nothing changes unless all three are set. For ids 261/261/120, the metric
        ''' branch sets source and SI to Celsius and clears US. Any other system sets source to unit
        ''' 121, clears SI and keeps US at 120. For any other triple, only a US unit with id 259 is
        ''' cleared, e.g. 261/261/259 ends as 261/261/Nothing. A cleared unit is later written as
        ''' &amp;HFFFF.
        ''' </summary>
        Private Sub DoCustomUnitsFixUp(defaultSystem As MeasurementSystem, ByRef sourceUnits As Units.Unit, ByRef destinationSI As Units.Unit, ByRef destinationUS As Units.Unit)
            ' This will fix conversion problems about the custom unit type, enum 261.
            If sourceUnits IsNot Nothing AndAlso destinationSI IsNot Nothing AndAlso destinationUS IsNot Nothing Then
                If sourceUnits.Id = 261 AndAlso destinationSI.Id = 261 AndAlso destinationUS.Id = 120 Then
                    ' We have a resource bound to a custom unit type to display.
                    If defaultSystem = MeasurementSystem.Metric Then
                        ' Units come from the networks and ARE Celsius. The metric system is set for the project.
                        ' We'll display everything with Celsius. The source and destination SI will be Celsius.
                        ' The destination US will be null. This will deactivate the "other" units in the TEX.
                        sourceUnits = UnitsManager.GetUnit(EngineeringUnits.DegreesCelsius)
                        destinationSI = UnitsManager.GetUnit(EngineeringUnits.DegreesCelsius)
                        destinationUS = Nothing
                    Else
                        ' Units come from the networks and ARE Celsius. The imperial system is set for the project.
                        sourceUnits = UnitsManager.GetUnit(CType(121, EngineeringUnits))
                        destinationSI = Nothing
                    End If
                Else
                    If destinationUS.Id = 259 Then destinationUS = Nothing
                End If
            End If
        End Sub

        ''' <summary>
        ''' The base pair is the identity conversion, multiplier 1 here and offset 0 below, so
        ''' values pass unchanged unless a subclass overrides them.
        ''' </summary>
        Protected Overridable Function GetConversionMultiplier() As Single
            Return 1
        End Function

        Protected Overridable Function GetConversionOffset() As Single
            Return 0
        End Function

        ''' <summary>
        ''' A resource with its own units supplies its own system; otherwise the project's setting
        ''' applies, which requires Manager.Project.
        ''' </summary>
        Protected Overridable Function GetDefaultMeasurementSystem() As MeasurementSystem
            If TypeOf Resource Is IResourceWithUnits Then
                Return DirectCast(Resource, IResourceWithUnits).DefaultMeasurementSystem
            Else
                Return Manager.Project.MeasurementSystem
            End If
        End Function


        ''' <summary>
        ''' Builds or reuses a string page for enumerated values. The manager lookup comes first, so
        ''' a page is built only once per key and every later resource with that key gets the same
        ''' page id. Returns Nothing for formats of other kinds, for an enum whose enumeration
        ''' cannot be resolved from the project, and for a DRF type whose root node is not an enum
        ''' node.
        ''' </summary>
        Protected Overridable Function GetEnumerationPage() As EnumStringPage
            If Not AllowEnumeration Then
                Return Nothing
            End If

            Dim result As EnumStringPage = Nothing
            Dim f As PortFormat = Resource.ResourceFormat

            If CustomResourceFormat IsNot Nothing Then f = CustomResourceFormat

            If TypeOf f Is EnumFormat Then
                Dim ef As EnumFormat = CType(f, EnumFormat)
                ' Combines the manager and enumeration keys and lowercases them, e.g. "Units" and
                ' "Fan" give "units:fan", so keys differing only in letter case share the first
                ' page built.
                Dim key As String = String.Format("{0}:{1}", ef.ManagerKey, ef.EnumerationKey).ToLower()
                Dim ce As Enumeration = ef.GetEnumeration(Manager.Project)

                result = CType(Manager.GetCustomStringPageFromKey(key), EnumStringPage)
                If result Is Nothing AndAlso ce IsNot Nothing Then
                    result = New EnumStringPage(Manager, CType(Manager.GetNextCustomStringPageId(), LcdStringPageId))

                    ' Fixed-value members map to their numeric value and range members to their
                    ' start value; members of any other kind get no entry on the page.
                    For Each member In ce.Members
                        If TypeOf member Is FixedValueEnumerationMember Then
                            result.AddMember(member.TextValue, CInt(DirectCast(member, FixedValueEnumerationMember).NumericValue))
                        ElseIf TypeOf member Is RangeEnumerationMember Then
                            result.AddMember(member.TextValue, CInt(DirectCast(member, RangeEnumerationMember).StartValue))
                        End If
                    Next

                    ' Registered under the same key, so the next lookup for this enumeration finds
                    ' it instead of building another page.
                    Manager.RegisterCustomStringPage(key, result)
                End If

            ElseIf TypeOf f Is DrfFormat Then
                Dim df As DrfFormat = CType(f, DrfFormat)
                ' DRF pages are keyed by the format name as is, without lowercasing.
                Dim key As String = df.Format.FormatName

                result = CType(Manager.GetCustomStringPageFromKey(key), EnumStringPage)
                If result Is Nothing Then
                    If TypeOf df.Format.TypeRootNode Is EnumTreeNode Then
                        Dim resourceEnumNode As EnumTreeNode = CType(df.Format.TypeRootNode, EnumTreeNode)

                        result = New EnumStringPage(Manager, CType(Manager.GetNextCustomStringPageId(), LcdStringPageId))

                        For Each memberInfo In resourceEnumNode.Members.Values
                            result.AddMember(memberInfo.FriendlyMemberName, memberInfo.MemberIndex)
                        Next

                        Manager.RegisterCustomStringPage(key, result)
                    End If
                End If

            ElseIf TypeOf f Is BooleanFormat Then
                Dim bf As BooleanFormat = CType(f, BooleanFormat)
                ' Keyed on both texts lowercased, so every boolean format with the same pair of
                ' texts, in any letter case, shares one page.
                Dim key As String = String.Format("{0}:{1}", bf.TrueText, bf.FalseText).ToLower()

                result = CType(Manager.GetCustomStringPageFromKey(key), EnumStringPage)
                If result Is Nothing Then
                    result = New EnumStringPage(Manager, CType(Manager.GetNextCustomStringPageId(), LcdStringPageId))

                    ' False is stored at value 0 and True at value 1.
                    result.AddMember(bf.FalseText, 0)
                    result.AddMember(bf.TrueText, 1)

                    Manager.RegisterCustomStringPage(key, result)
                End If
            End If

            Return result
        End Function

        ''' <summary>
        ''' Writes the resource's record (layout guessed, no file settles it): index (2 bytes), source,
        ''' SI and US unit ids (2 bytes each, &amp;HFFFF for none), default measurement system (1 byte),
        ''' conversion multiplier and offset (4-byte reals), enumeration page id (1 byte, 0 for none),
        ''' custom data (1 byte).
        ''' </summary>
        Public Sub WriteToStream(platform As Platforms.Platform, stream As System.IO.Stream)
            ' The units are read and fixed up before anything is written, and the fix-up may
            ' replace or clear units the getters returned.
            Dim defaultSystem As MeasurementSystem = GetDefaultMeasurementSystem()
            Dim sourceUnit As Units.Unit = GetSourceUnit()
            Dim destinationSI As Units.Unit = GetDestinationSIUnit()
            Dim destinationUS As Units.Unit = GetDestinationUSUnit()
            DoCustomUnitsFixUp(defaultSystem, sourceUnit, destinationSI, destinationUS)

            Dim page As EnumStringPage = GetEnumerationPage()
            Dim multiplier As Single = If(AllowConversionFactors, GetConversionMultiplier(), 1)
            Dim offset As Single = If(AllowConversionFactors, GetConversionOffset(), 0)

            ' The record totals 19 bytes: 2 for the index, 6 for three unit ids, 1 for the system,
            ' 4 each for multiplier and offset, 1 for the page id and 1 for custom data.
            stream.Write([Shared].Tools.BinaryConverter.GetBytes(CULng(Resource.Index), 2, platform.DefaultEndianness), 0, 2)
            For Each u As Units.Unit In New Units.Unit() {sourceUnit, destinationSI, destinationUS}
                ' A missing unit becomes &HFFFF, so a reader cannot tell it from a unit whose id
                ' is 65535.
                stream.Write([Shared].Tools.BinaryConverter.GetBytes(If(u Is Nothing, &HFFFFUL, CULng(u.Id)), 2, platform.DefaultEndianness), 0, 2)
            Next
            stream.WriteByte(CByte(defaultSystem))
            stream.Write([Shared].Tools.BinaryConverter.GetBytes(multiplier, platform.DefaultEndianness), 0, 4)
            stream.Write([Shared].Tools.BinaryConverter.GetBytes(offset, platform.DefaultEndianness), 0, 4)
            ' 0 stands for no page.
            stream.WriteByte(If(page Is Nothing, CByte(0), CByte(page.PageId)))
            stream.WriteByte(If(CustomResourceData.HasValue, CustomResourceData.Value, CByte(0)))
        End Sub

    End Class


End Namespace
