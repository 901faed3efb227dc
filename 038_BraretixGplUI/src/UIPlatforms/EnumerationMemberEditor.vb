' Provides a dialog that edits one member of a custom enumeration, either as a single numeric
' value or as a low–high range, plus a list-view sorter that orders such members by value. The
' caller must set EnumerationMember, Enumeration and EnumerationManager before the form loads,
' because Load reads all three. Load copies the member's numbers into two bound properties, and
' the radio buttons switch the layout between one value editor and two. OK validates the name and
' numbers against the other members, then replaces EnumerationMember with a newly built member for
' the caller to read back.
Option Explicit On
Option Strict On
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.CustomEnumerations
Imports System.Windows.Forms
Imports DN = Braretix.Network.Win
Imports DS = Braretix.Shared
Imports DWC = Braretix.Win.Controls

Namespace UIPlatforms
Public Class EnumerationMemberEditor

#Region "Private Members"
    Private m_EnumerationMember As CustomEnumerations.IEnumerationMember
    Private m_Enumeration As CustomEnumerations.Enumeration
    Private m_EnumerationManager As CustomEnumerations.IEnumerationManager
    ''' <summary>
    ''' Hold the low and high limits that the npeLowLimit and npeHighLimit editors are bound to in
    ''' Load; btnOK_Click reads the values back from here rather than from the controls.
    ''' </summary>
    Private m_LowLimitProperty As New DS.Properties.GenericProperty(Of Double)(Nothing, "LowLimit")
    Private m_HighLimitProperty As New DS.Properties.GenericProperty(Of Double)(Nothing, "HighLimit")
#End Region

#Region "Public Members"
    Public Property EnumerationMember() As Model.CustomEnumerations.IEnumerationMember
        Get
            Return m_EnumerationMember
        End Get
        Set(ByVal value As Model.CustomEnumerations.IEnumerationMember)
            m_EnumerationMember = value
        End Set
    End Property

    Public Property Enumeration() As CustomEnumerations.Enumeration
        Get
            Return m_Enumeration
        End Get
        Set(ByVal value As CustomEnumerations.Enumeration)
            m_Enumeration = value
        End Set
    End Property

    Public Property EnumerationManager() As CustomEnumerations.IEnumerationManager
        Get
            Return m_EnumerationManager
        End Get
        Set(ByVal value As CustomEnumerations.IEnumerationManager)
            m_EnumerationManager = value
        End Set
    End Property
#End Region

#Region "Private Methods"
    Private Sub EnumerationMemberEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If TypeOf EnumerationMember Is FixedValueEnumerationMember Then
            ' A fixed value has no high limit, so the high limit starts one above it: a value of 7
            ' gives 7..8 if the user then switches to Range.
            m_LowLimitProperty.Value = DirectCast(m_EnumerationMember, FixedValueEnumerationMember).NumericValue
            m_HighLimitProperty.Value = m_LowLimitProperty.Value + 1
            rbFixedValue.Checked = True
        ElseIf TypeOf EnumerationMember Is RangeEnumerationMember Then
            m_LowLimitProperty.Value = DirectCast(m_EnumerationMember, RangeEnumerationMember).StartValue
            m_HighLimitProperty.Value = DirectCast(m_EnumerationMember, RangeEnumerationMember).EndValue
            rbRange.Checked = True
        End If

        ' EnumerationMember must not be Nothing here, since its TextValue is read without a check.
        txtEnumMemberName.Text = m_EnumerationMember.TextValue
        npeLowLimit.ObjectToBind = m_LowLimitProperty
        npeHighLimit.ObjectToBind = m_HighLimitProperty
        ' Name length and the numeric range of both editors come from the manager, so the editors
        ' cannot hold values outside MinValue..MaxValue.
        txtEnumMemberName.MaxLength = EnumerationManager.MaximumMemberNameLength
        npeLowLimit.MinimumValue = m_EnumerationManager.MinValue
        npeLowLimit.MaximumValue = m_EnumerationManager.MaxValue
        npeHighLimit.MinimumValue = m_EnumerationManager.MinValue
        npeHighLimit.MaximumValue = m_EnumerationManager.MaxValue

        ' GroupBox2 shares the form's error provider; btnOK_Click then asks GroupBox2.IsInError
        ' for the state of the value editors.
        GroupBox2.ErrorProvider = ErrorProvider1

        rbRange.Enabled = EnumerationManager.SupportsRangeMembers

        ' When member values must be consecutive, the value group is hidden and disabled, and
        ' btnOK_Click skips its error check and always builds a fixed-value member.
        If EnumerationManager.MemberValuesMustBeConsecutive Then
            GroupBox2.Enabled = False
            GroupBox2.Visible = False
        End If

        ' Applies the layout for whichever kind was selected above; if the member was neither
        ' type, nothing is checked and the layout is left as designed.
        If rbRange.Checked Then
            UpdateRangeDisplay()
        ElseIf rbFixedValue.Checked Then
            UpdateFixedValueDisplay()
        End If

    End Sub

    Private Sub rbRange_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbRange.CheckedChanged

        If rbRange.Checked Then
            UpdateRangeDisplay()
        End If

    End Sub

    ''' <summary>
    ''' The range layout shows both limit editors and makes the group and the form taller to fit the
    ''' second one.
    ''' </summary>
    Private Sub UpdateRangeDisplay()

        npeLowLimit.PropertyName = "Low Limit (>=) :"
        npeLowLimit.ProgrammerVisible = True
        npeHighLimit.ProgrammerVisible = True

        GroupBox2.Height = 113
        Me.Height = 227

    End Sub

    Private Sub rbFixedValue_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbFixedValue.CheckedChanged

        If rbFixedValue.Checked Then
            UpdateFixedValueDisplay()
        End If

    End Sub

    ''' <summary>
    ''' The fixed-value layout reuses the low-limit editor as the single value and hides the
    ''' high-limit editor, shrinking the group and the form.
    ''' </summary>
    Private Sub UpdateFixedValueDisplay()

        npeLowLimit.PropertyName = "Value:"
        npeLowLimit.ProgrammerVisible = True
        npeHighLimit.ProgrammerVisible = False

        GroupBox2.Height = 80
        Me.Height = 200

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        Dim isError As Boolean
        Dim enumMemberTemp As CustomEnumerations.IEnumerationMember
        If Not EnumerationManager.MemberValuesMustBeConsecutive Then
            isError = GroupBox2.IsInError()
        End If
        ' Members is looked up by the typed name; a hit on a different object means a duplicate,
        ' while a hit on the member being edited (compared by reference with Is) lets an unchanged
        ' name pass.
        enumMemberTemp = Enumeration.Members(txtEnumMemberName.Text)

        If (enumMemberTemp IsNot Nothing) AndAlso (Not (enumMemberTemp Is m_EnumerationMember)) Then
            ErrorProvider1.SetError(txtEnumMemberName, "Member already present in the enumeration")
            isError = True
        ElseIf String.IsNullOrEmpty(txtEnumMemberName.Text.Trim()) Then
            ErrorProvider1.SetError(txtEnumMemberName, "Member name must contain at least one character")
            isError = True
        End If

        ' Checks whether the low limit, or the single value, already belongs to another member;
        ' this only raises an error when nothing has failed so far.
        enumMemberTemp = Enumeration.GetMemberFromNumericValue(m_LowLimitProperty.Value)
        If (Not isError) AndAlso (enumMemberTemp IsNot Nothing) AndAlso (Not (enumMemberTemp Is m_EnumerationMember)) Then
            ErrorProvider1.SetError(npeLowLimit, "Value already present in the enumeration")
            isError = True
        End If

        ' For a range, each other member is tested for overlap, e.g. a new range 10..20 clashes
        ' with a member at 15 because RangeEnclosesMember finds 15 inside [10, 20).
        If rbRange.Checked Then
            For Each enumMember As CustomEnumerations.IEnumerationMember In m_Enumeration.Members

                If (Not enumMember Is m_EnumerationMember) Then
                    ' Every other member is tested for containing either limit, or for starting
                    ' inside the new range. The first clash stops the loop.
                    If (((Not isError) AndAlso (enumMember.ContainsValue(m_LowLimitProperty.Value))) OrElse (enumMember.ContainsValue(m_HighLimitProperty.Value)) OrElse ((Not isError) AndAlso RangeEnclosesMember(enumMember))) Then
                        ErrorProvider1.SetError(npeHighLimit, "Value already present in the enumeration")
                        isError = True
                        Exit For
                    End If
                End If

            Next
        End If

        ' The edited member is not changed in place; a new object replaces m_EnumerationMember, so
        ' the caller must read EnumerationMember after the dialog returns OK. On any error the
        ' dialog stays open with the error marks shown.
        If Not isError Then

            If rbFixedValue.Checked Or EnumerationManager.MemberValuesMustBeConsecutive Then
                m_EnumerationMember = New FixedValueEnumerationMember(txtEnumMemberName.Text, m_LowLimitProperty.Value)
            Else
                m_EnumerationMember = New RangeEnumerationMember(txtEnumMemberName.Text, m_LowLimitProperty.Value, m_HighLimitProperty.Value)
            End If
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Returns True when the other member begins inside the new range, counting the lower limit but
    ''' not the higher one: for a new range 10..20, a member starting at 10 gives True and one
    ''' starting at 20 gives False. Members of any other type never match.
    ''' </summary>
    Private Function RangeEnclosesMember(ByVal member As CustomEnumerations.IEnumerationMember) As Boolean
        Dim memberStart As Double
        If TypeOf member Is FixedValueEnumerationMember Then
            memberStart = DirectCast(member, FixedValueEnumerationMember).NumericValue
        ElseIf TypeOf member Is RangeEnumerationMember Then
            Dim range As RangeEnumerationMember = DirectCast(member, RangeEnumerationMember)
            memberStart = Math.Min(range.StartValue, range.EndValue)
        Else
            Return False
        End If
        ' A range runs from its lower to its higher limit, in whichever order they were given.
        Return memberStart >= Math.Min(m_LowLimitProperty.Value, m_HighLimitProperty.Value) AndAlso memberStart < Math.Max(m_LowLimitProperty.Value, m_HighLimitProperty.Value)
    End Function

    ''' <summary>
    ''' Setting DialogResult on a modally shown form closes it, so no explicit Close is needed here.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub
#End Region

End Class

''' <summary>
''' Sorts list-view rows by the Tag of the sub-item at SortIndex: Double arrays of one element
''' (fixed values) or two (ranges) use the numeric rules below, and any other tag uses the default
''' comparer.
''' </summary>
Public Class EnumMemberComparer
    Inherits DWC.ListViewSorter
#Region "Constructor"
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region "Exposed Methods and Properties"
    Public Overrides Function Compare(ByVal x As Object, ByVal y As Object) As Integer

        Dim listViewItemX As ListViewItem = TryCast(x, ListViewItem)
        Dim listViewItemY As ListViewItem = TryCast(y, ListViewItem)

        ' Items that are not ListViewItems sort before real items, and two of them compare equal.
        If (listViewItemX Is Nothing) Then
            Return CType(IIf(listViewItemY Is Nothing, 0, -1), Integer)
        End If

        If (listViewItemY Is Nothing) Then
            Return 1
        End If

        ' Only X's tag is tested, so when it is an array, Y's tag in the same column must also be
        ' a Double array for the casts to succeed. Descending order is produced by swapping the
        ' arguments rather than negating the result.
        If TypeOf listViewItemX.SubItems(SortIndex).Tag Is Array Then
            If SortOrder = DWC.ColumnSortOrder.Ascending Then
                Return ArrayCompare(CType(listViewItemX.SubItems(SortIndex).Tag, Double()), CType(listViewItemY.SubItems(SortIndex).Tag, Double()))
            Else
                Return ArrayCompare(CType(listViewItemY.SubItems(SortIndex).Tag, Double()), CType(listViewItemX.SubItems(SortIndex).Tag, Double()))
            End If
        Else
            If SortOrder = DWC.ColumnSortOrder.Ascending Then
                Return Collections.Comparer.Default.Compare(listViewItemX.SubItems(SortIndex).Tag, listViewItemY.SubItems(SortIndex).Tag)
            Else
                Return Collections.Comparer.Default.Compare(listViewItemY.SubItems(SortIndex).Tag, listViewItemX.SubItems(SortIndex).Tag)
            End If
        End If

    End Function
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Nothing sorts first. A two-element array whose ends are equal is rewritten as a one-element
    ''' array and compared again. Lengths other than 1 or 2 fall through and compare equal.
    ''' </summary>
    Private Function ArrayCompare(ByVal value1() As Double, ByVal value2() As Double) As Integer

        If value1 Is Nothing Then
            Return CType(IIf(value2 Is Nothing, 0, -1), Integer)
        End If

        If value2 Is Nothing Then
            Return 1
        End If

        Select Case value1.Length
            Case 1
                Select Case value2.Length
                    Case 1
                        Return CompareWithSingleValues(value1(0), value2(0))
                    Case 2
                        Return CompareValueWithRange(value1(0), value2, True)
                End Select

            Case 2
                Select Case value2.Length
                    Case 1
                        Return CompareValueWithRange(value2(0), value1, False)
                    Case 2
                        If value1(0) = value1(1) Then
                            Return ArrayCompare(New Double() {value1(0)}, value2)
                        ElseIf value2(0) = value2(1) Then
                            Return ArrayCompare(value1, New Double() {value2(0)})
                        Else
                            Return CompareWithTwoRanges(value1, value2)
                        End If
                End Select
        End Select

        Return 0

    End Function

    Private Function CompareWithSingleValues(ByVal value1 As Double, ByVal value2 As Double) As Integer

        If value1 < value2 Then
            Return -1
        ElseIf value1 = value2 Then
            Return 0
        Else
            Return 1
        End If

    End Function

    ''' <summary>
    ''' A value below the range's start gives -1, one above its end gives 1, and one inside gives
    ''' -1, so a value sorts before a range that contains it: 5 against {3, 8} gives -1. Only a
    ''' range whose ends are equal can give 0 here. When the value was the second argument, the sign
    ''' is flipped.
    ''' </summary>
    Private Function CompareValueWithRange(ByVal value As Double, ByVal range() As Double, ByVal valueAsFirst As Boolean) As Integer
        Dim resultValue As Integer

        Select Case value
            Case Is < range(0)
                resultValue = -1
            ' A To clause in Select Case matches only when range(0) <= value <= range(1).
            Case range(0) To range(1)
                If range(0) = range(1) Then
                    resultValue = 0
                Else
                    resultValue = -1
                End If
            Case Else
                resultValue = 1
        End Select

        If Not valueAsFirst Then
            resultValue *= -1
        End If

        Return resultValue

    End Function

    ''' <summary>
    ''' Ranges that only touch are ordered by position: {1, 3} against {3, 5} gives -1. With the
    ''' same start, the shorter range sorts first. With different starts, a range that encloses the
    ''' other sorts after it: {1, 5} against {2, 4} gives 1, while {1, 4} against {2, 6} gives -1.
    ''' </summary>
    Private Function CompareWithTwoRanges(ByVal value1() As Double, ByVal value2() As Double) As Integer

        If value1(1) <= value2(0) Then
            Return -1
        ElseIf value2(1) <= value1(0) Then
            Return 1
        Else
            If value1(0) = value2(0) Then
                Return CompareWithSingleValues(value1(1), value2(1))
            ElseIf value1(0) < value2(0) Then
                Return CType(IIf(value2(1) <= value1(1), 1, -1), Integer)
            Else
                Return CType(IIf(value1(1) <= value2(1), -1, 1), Integer)
            End If

        End If

    End Function

    ''' <summary>
    ''' Ignores surrounding spaces and letter case. Both arguments must be non-Nothing, since Trim
    ''' is called on each.
    ''' </summary>
    Friend Shared Function IsStringEqual(ByVal value1 As String, ByVal value2 As String) As Boolean

        Return String.Equals(value1.Trim.ToLower, value2.Trim.ToLower)

    End Function

#End Region
End Class
End Namespace
