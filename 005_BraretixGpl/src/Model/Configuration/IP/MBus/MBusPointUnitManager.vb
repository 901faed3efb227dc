Imports System.Linq
Imports Braretix.Network.Data
Imports Braretix.Shared.Properties

Namespace Model.Configuration.IP.MBus
    ''' <summary>
    ''' Shared lookups over the M-Bus unit table that give names and additional-info lists by
    ''' engineering unit id.
    ''' </summary>
    Public Class MBusPointUnitManager
        ''' <summary>
        ''' Id 0 means "no additional info". Other additional-info ids are 1-based positions in
        ''' AdditionalInfoMembers.
        ''' </summary>
        Public Const UnusedAdditionaInfoId As Integer = 0
        Public Const UnusedAdditionaInfoName As String = "N/A"

        Private Shared m_PointUnits As New MBusPointUnitInfoCollection

        ''' <summary>
        ''' Returns the list of M-Bus units
        ''' </summary>
        Public Shared Function GetUnits() As List(Of PropertyEnumMember)
            ' A new list is built on each call and sorted by short name, not by id.
            Dim units = New List(Of PropertyEnumMember)
            For Each pointUnit As MBusPointUnitInfo In m_PointUnits
                units.Add(New PropertyEnumMember(CDbl(pointUnit.EngineeringUnit.Id), pointUnit.EngineeringUnit.ShortName))
            Next

            units.Sort(Function(x, y) Comparer.Default.Compare(x.Name, y.Name))

            Return units
        End Function

        ''' <summary>
        ''' Returns the unit information of a specific unit
        ''' </summary>
        ''' <param name="unitId">Unit id</param>
        ''' <returns>MBusPointUnitInfo or nothing if not found</returns>
        Public Shared Function GetUnitInfo(unitId As Integer) As MBusPointUnitInfo
            Dim targetUnitInfo = m_PointUnits.Find(Function(u) u.EngineeringUnitId = unitId)

            If Not targetUnitInfo Is Nothing Then
                Return targetUnitInfo
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Returns the unit
        ''' </summary>
        ''' <param name="unitId">Unit id</param>
        ''' <returns>Unit or nothing if not found</returns>
        Public Shared Function GetUnit(unitId As Integer) As Braretix.Network.Data.Units.Unit
            Dim unitInfo As MBusPointUnitInfo = GetUnitInfo(unitId)

            If Not unitInfo Is Nothing Then
                Return unitInfo.EngineeringUnit
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Returns the unit group's name of a specific unit
        ''' </summary>
        ''' <param name="unitId">Unit id</param>
        ''' <returns>Unit group name</returns>
        Public Shared Function GetUnitGroupName(unitId As Integer) As String
            ' unitId must exist in the unit table, since the lookup result is used without a
            ' check.
            Return GetUnitInfo(unitId).EngineeringUnit.Group.Name
        End Function

        ''' <summary>
        ''' Returns the unit's programmatic name of a specific unit
        ''' </summary>
        ''' <param name="unitId">Unit id</param>
        ''' <returns>Unit programmatic name</returns>
        Public Shared Function GetUnitProgrammaticName(unitId As Integer) As String
            Return GetUnitProgrammaticName(unitId, UnusedAdditionaInfoId)
        End Function

        ''' <summary>
        ''' Returns the unit's programmatic name of a specific unit
        ''' </summary>
        ''' <param name="unitId">Unit id</param>
        ''' <returns>Unit programmatic name</returns>
        Public Shared Function GetUnitProgrammaticName(unitId As Integer, additionalInfoId As Integer) As String
            Dim unitName As String = "Not a valid M-Bus unit"
            Dim unitInfo As MBusPointUnitInfo = GetUnitInfo(unitId)

            If Not unitInfo Is Nothing Then
                ' The additional-info id is used only when it lies in 1..member count; otherwise
                ' the group name is used. Example: id 2 selects AdditionalInfoMembers(1).
                If additionalInfoId > 0 AndAlso unitInfo.HasAdditionalInfo AndAlso additionalInfoId <= unitInfo.AdditionalInfoMembers.Count Then
                    ' For kWhReverseRate3 the member name is used alone, without the unit suffix.
                    If unitInfo.EngineeringUnitId = Braretix.Network.Data.Units.EngineeringUnits.kWhReverseRate3 Then
                        unitName = unitInfo.AdditionalInfoMembers(additionalInfoId - 1).Name
                    Else
                        unitName = unitInfo.AdditionalInfoMembers(additionalInfoId - 1).Name + "_" + unitInfo.EngineeringUnit.ShortName
                    End If
                Else
                    ' Group G with short name S gives "G_S".
                    unitName = unitInfo.EngineeringUnit.Group.Name + "_" + unitInfo.EngineeringUnit.ShortName
                End If
            End If

            ' The fallback text also passes through here and becomes "Not_a_valid_M-Bus_unit".
            Return FixProgrammaticName(unitName)
        End Function

        ''' <summary>
        ''' Fix invalid programmatic name chars
        ''' </summary>
        ''' <param name="invalidName">Invalid programmatic name</param>
        ''' <returns>Fixed programmatic name</returns>
        Public Shared Function FixProgrammaticName(invalidName As String) As String
            Dim unitName As String = invalidName

            ' Only slash and space are replaced; all other characters are kept. Example: "m3/h"
            ' becomes "m3_h".
            Dim invalidChars As Char() = {"/"c, " "c}

            For Each invalidChar As Char In invalidChars
                unitName = unitName.Replace(invalidChar, "_")
            Next

            Return unitName
        End Function

        ''' <summary>
        ''' Returns the unit's full name of a specific unit
        ''' </summary>
        ''' <param name="unitId">Unit id</param>
        ''' <returns>Unit full name</returns>
        Public Shared Function GetUnitFullName(unitId As Integer) As String
            Return GetUnitFullName(unitId, UnusedAdditionaInfoId)
        End Function

        ''' <summary>
        ''' Returns the unit's full name of a specific unit
        ''' </summary>
        ''' <param name="unitId">Unit id</param>
        ''' <returns>Unit full name</returns>
        Public Shared Function GetUnitFullName(unitId As Integer, additionalInfoId As Integer) As String
            Dim unitName As String = "Not a valid M-Bus unit"
            Dim unitInfo As MBusPointUnitInfo = GetUnitInfo(unitId)

            If Not unitInfo Is Nothing Then
                ' When the unit has additional info, additionalInfoId is used only when it lies
                ' within 1..member count.
                If additionalInfoId > 0 AndAlso unitInfo.HasAdditionalInfo AndAlso additionalInfoId <= unitInfo.AdditionalInfoMembers.Count Then
                    unitName = unitInfo.AdditionalInfoMembers(additionalInfoId - 1).Name + " - " + unitInfo.EngineeringUnit.ShortName
                Else
                    unitName = unitInfo.EngineeringUnit.Group.Name + " - " + unitInfo.EngineeringUnit.ShortName
                End If
            End If

            ' Unlike the programmatic name, the full name uses " - " separators and keeps spaces
            ' and slashes.
            Return unitName
        End Function

        ''' <summary>
        ''' Returns the unit's additional information group name of a specific unit
        ''' </summary>
        ''' <param name="unitId">Unit id</param>
        ''' <returns>Unit additionnal information group name</returns>
        Public Shared Function GetUnitAdditionalInfoGroupName(unitId As Integer) As String
            Dim unitInfo As MBusPointUnitInfo = GetUnitInfo(unitId)

            If Not unitInfo Is Nothing Then
                Return unitInfo.AdditionalInfoGroupName
            Else
                Return String.Empty
            End If
        End Function

        ''' <summary>
        ''' Returns the unit's additional information of a specific unit
        ''' </summary>
        ''' <param name="unitId">Unit id</param>
        ''' <returns>Unit additionnal information</returns>
        Public Shared Function GetUnitAdditionalInfoList(unitId As Integer) As List(Of PropertyEnumMember)
            Dim unitInfo As MBusPointUnitInfo = GetUnitInfo(unitId)

            ' When no unit is found the null-conditional gives Nothing, which If treats as False,
            ' so the single N/A entry is returned.
            If unitInfo?.HasAdditionalInfo Then
                Return unitInfo.AdditionalInfoMembers
            Else
                Return New List(Of PropertyEnumMember) From {New PropertyEnumMember(UnusedAdditionaInfoId, UnusedAdditionaInfoName)}
            End If
        End Function

        ''' <summary>
        ''' Returns the unit's additional information name of a specific unit
        ''' </summary>
        ''' <param name="unitId">Unit id</param>
        ''' <returns>Unit additionnal information</returns>
        Public Shared Function GetUnitAdditionalInfoName(unitId As Integer, additionalInfoId As Integer) As String
            ' Matches by NumericValue rather than by position, unlike the name methods. unitId
            ' must exist in the unit table.
            Dim eumInfo As PropertyEnumMember = GetUnitInfo(unitId).AdditionalInfoMembers.Find(Function(i) i.NumericValue = additionalInfoId)

            If Not eumInfo Is Nothing Then
                Return eumInfo.Name
            End If

            Return String.Empty
        End Function
    End Class
End Namespace
