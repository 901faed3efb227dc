' Rebuilds an existing network tree field as a new field node shaped by a port format. Constant
' text becomes a scalar with custom units, boolean becomes a two-member enum, an enumeration
' format becomes an enum node built from the project's enumeration, and a DRF format becomes
' either an unbound configuration property root or goes through the text path. The public entry
' point picks a builder by the format's runtime type. Each builder that makes a new node finishes
' with SetFieldValue, which copies the source field's value and limits into it.
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Data.Lon.Unbound

Namespace UIPlatforms.NeuronChip
Public Class NetworkFieldGenerator
    ''' <summary>
    ''' Select Case True checks the TypeOf cases in order and takes the first match. A format type
    ''' not listed, or an enumeration format with no usable enumeration, gets back the original
    ''' field unchanged.
    ''' </summary>
    Public Shared Function GenerateNetworkFieldFromFormat(application As GplApplication, currentField As TreeNodeBase, format As PortFormat) As TreeNodeBase
        Select Case True
            Case TypeOf format Is ConstantTextFormat
                Return GenerateNetworkFieldFromTextFormat(currentField, CType(format, ConstantTextFormat))
            Case TypeOf format Is BooleanFormat
                Return GenerateNetworkFieldFromBooleanFormat(currentField, CType(format, BooleanFormat))
            Case TypeOf format Is EnumFormat
                Return GenerateNetworkFieldFromEnumFormat(application, currentField, CType(format, EnumFormat))
            Case TypeOf format Is DrfFormat
                Return GenerateNetworkFieldFromDrfFormat(application, currentField, CType(format, DrfFormat))
            Case Else
                Return currentField
        End Select
    End Function

    Private Shared Function GenerateNetworkFieldFromTextFormat(currentField As TreeNodeBase, format As ConstantTextFormat) As TreeNodeBase
        Dim userNodeInfo As New UserNodeInfo
        userNodeInfo.SetName(currentField.Name)
        userNodeInfo.SetSize(3)
        userNodeInfo.SetType(NodeType.UnsignedChar)
        userNodeInfo.SetCustomUnits(format.Text)
        ' These defaults span a signed 24-bit value (-2^23 to 2^23-1). They are kept only when the
        ' field has no limited range.
        Dim minimum As Double = -8388608
        Dim maximum As Double = 8388607
        Dim scale As New ScaleInfo(1, -2, 0)
        If TypeOf currentField Is ILimitedRange Then
            minimum = CType(currentField, ILimitedRange).TypeLimits.MinimumBase
            maximum = CType(currentField, ILimitedRange).TypeLimits.MaximumBase
            If TypeOf currentField Is IScalable Then
                Dim sc As ScaleInfo = CType(currentField, IScalable).Scale
                ' Divides each base limit by ScaleA*10^ScaleB and subtracts ScaleC. For example,
                ' with A=1, B=-1 and C=0, a base maximum of 255 becomes 2550. The default scale
                ' (1,-2,0) is used only when the field is not scalable.
                minimum = (-sc.ScaleC) + (minimum / (sc.ScaleA * Math.Pow(10, sc.ScaleB)))
                maximum = (-sc.ScaleC) + (maximum / (sc.ScaleA * Math.Pow(10, sc.ScaleB)))
                scale = sc
            End If
        End If

        ' CInt rounds to the nearest integer. A limit beyond the Integer range raises an overflow
        ' here, which is not caught.
        Dim setField As New ScalarTreeNode(Nothing, userNodeInfo, CInt(minimum), CInt(maximum), scale.ScaleA, scale.ScaleB, scale.ScaleC)

        SetFieldValue(currentField, setField, False)
        Return setField
    End Function

    Private Shared Function GenerateNetworkFieldFromBooleanFormat(currentField As TreeNodeBase, format As BooleanFormat) As TreeNodeBase
        Dim userNodeInfo As New UserNodeInfo()
        userNodeInfo.SetName(currentField.Name)
        userNodeInfo.SetSize(1)
        userNodeInfo.SetType(NodeType.BitField)
        Dim enumerationInfo As New EnumerationInfo()
        ' Keys 0 and 1 match the only two values SetFieldValue writes when isBoolean is True.
        enumerationInfo.Members.Add(0, New EnumMemberInfo(0, format.FalseText))
        enumerationInfo.Members.Add(1, New EnumMemberInfo(1, format.TrueText))
        Dim enumNode As TreeNodeBase = New EnumTreeNode(Nothing, userNodeInfo, -128, 127, enumerationInfo)

        SetFieldValue(currentField, enumNode, True)

        Return enumNode
    End Function

    Private Shared Function GenerateNetworkFieldFromDrfFormat(application As GplApplication, currentField As TreeNodeBase, format As DrfFormat) As TreeNodeBase
        Dim typeformat As TypeFormatInfo = format.Format.Clone

        ' With AutoSelect set, the project's measurement system picks between the US and SI
        ' defaults on the cloned type format.
        If format.AutoSelect Then
            If application.ProjectManager.Project.MeasurementSystem = Network.Data.MeasurementSystem.US Then
                typeformat.ChangeToDefaultUS()
            Else
                typeformat.ChangeToDefaultSI()
            End If
        End If

        'Si le TreeNode a un lien BACNet, ces champs sont utilisé autant par GPL que BACnet et doivent avoir un format neutre
        If currentField.OwnerEntity IsNot Nothing Then
            Dim configProperty = New UnboundConfigurationProperty(typeformat)

            SetFieldValue(currentField, configProperty.RootFieldNode, False)

            Return configProperty.RootFieldNode
        Else
            ' Without an owner entity, only the units text of the type format is kept, and the
            ' result is a scalar node from the text builder.
            Return GenerateNetworkFieldFromTextFormat(currentField, New ConstantTextFormat(typeformat.Units))
        End If
    End Function

    Private Shared Function GenerateNetworkFieldFromEnumFormat(application As GplApplication, currentField As TreeNodeBase, format As EnumFormat) As TreeNodeBase
        Dim enumInfo As New EnumerationInfo()

        Dim enumeration As Enumeration = format.GetEnumeration(application.ProjectManager.Project)

        If enumeration Is Nothing OrElse enumeration.Members.Count = 0 Then
            Return currentField
        End If

        Dim userNodeInfo As New UserNodeInfo()
        userNodeInfo.SetName(currentField.Name)
        ' The size comes from the existing field, unlike the fixed sizes used by the text and
        ' boolean builders.
        userNodeInfo.SetSize(currentField.NodeInfo.Size)
        userNodeInfo.SetType(NodeType.BitField)

        'Preserve the order of enumeration
        enumeration.Members.SortByValue()

        ' Any exception while adding members ends the loop silently, and the members added so far
        ' are kept.
        Try
            For Each member In enumeration.Members
                If TypeOf member Is FixedValueEnumerationMember Then
                    Dim memValue As Double = CType(member, FixedValueEnumerationMember).NumericValue
                    ' A fractional value such as 2.7 is rounded by CInt, so the member is keyed 3.
                    enumInfo.Members.Add(CInt(memValue), New EnumMemberInfo(CInt(memValue), member.TextValue))
                ElseIf TypeOf member Is RangeEnumerationMember Then
                    Dim range As RangeEnumerationMember = CType(member, RangeEnumerationMember)
                    ' A range member is keyed by its StartValue and labelled with its bounds, for
                    ' example "Low (>=0 and <10)".
                    enumInfo.Members.Add(CInt(range.StartValue), New EnumMemberInfo(CInt(range.StartValue), String.Format("{0} (>={1} and <{2})", member.TextValue, range.StartValue, range.EndValue)))
                End If
            Next
        Catch ex As Exception

        End Try

        Dim enumNode As TreeNodeBase
        If TypeOf currentField Is ILimitedRange Then
            ' The node's bounds come from the source field's absolute limits when it has them,
            ' otherwise from -128 to 127.
            enumNode = New EnumTreeNode(Nothing, userNodeInfo, CInt(CType(currentField, ILimitedRange).AbsoluteMinimum), CInt(CType(currentField, ILimitedRange).AbsoluteMaximum), enumInfo)
        Else
            enumNode = New EnumTreeNode(Nothing, userNodeInfo, -128, 127, enumInfo)
        End If
        CType(enumNode, EnumTreeNode).ValidateNumericValues = False

        SetFieldValue(currentField, enumNode, False)

        'find if the value is a Range. In case that the value is directly from a member formatted as a range, we must find the acutal Min
        If enumeration IsNot Nothing Then
            ' If the copied numeric value resolves to a range member, the value is moved to that
            ' range's StartValue, which is the key the member was stored under. A value of 7 in a
            ' range starting at 5 becomes 5.
            Dim member = enumeration.GetMemberFromNumericValue(CType(enumNode, EnumTreeNode).NumericValue)

            If TypeOf member Is RangeEnumerationMember Then
                CType(enumNode, EnumTreeNode).Value = CType(member, RangeEnumerationMember).StartValue
            End If
        End If

        Return enumNode
    End Function

    Private Shared Sub SetFieldValue(sourceField As TreeNodeBase, destinationField As TreeNodeBase, isBoolean As Boolean)
        ' Failures while assigning the value are swallowed, but the limit copy below still runs.
        Try
            Dim sourceValue As Object

            ' For an enum source, the numeric value is read instead of Value.
            If TypeOf sourceField Is EnumTreeNode Then
                sourceValue = CType(sourceField, EnumTreeNode).NumericValue
            Else
                sourceValue = sourceField.Value
            End If

            If isBoolean Then
                ' Any nonzero source value becomes 1.
                If sourceValue = 0 Then
                    destinationField.Value = 0
                Else
                    destinationField.Value = 1
                End If
            ElseIf destinationField.IsStructure AndAlso sourceField.IsStructure = False Then
                'Only numeric field to structure is force here by raw value is on all nodes
                destinationField.RawValue = sourceField.RawValue
            Else
                destinationField.Value = sourceValue
            End If
        Catch ex As Exception

        End Try

        ' This runs outside the Try, so an exception while copying limits reaches the caller. The
        ' destination's custom limits are set to the source's absolute bounds.
        If TypeOf sourceField Is ILimitedRange AndAlso TypeOf destinationField Is ILimitedRange Then
            CType(destinationField, ILimitedRange).CustomLimits.Maximum = CType(sourceField, ILimitedRange).AbsoluteMaximum
            CType(destinationField, ILimitedRange).CustomLimits.Minimum = CType(sourceField, ILimitedRange).AbsoluteMinimum
        End If
    End Sub
End Class
End Namespace
