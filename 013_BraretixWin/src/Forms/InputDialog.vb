Imports System
Imports Braretix.Shared.Tools

Namespace Forms
''' <summary>
''' Generic input dialog box
''' </summary>
''' <remarks></remarks>
Public Class InputDialog
    Private m_DataType As Type
    Private m_DataValue As Object
    ''' <summary>
    ''' NaN means no bound. Any comparison with NaN is False, so a NaN minimum or maximum never
    ''' fails the range check, and each side is turned off on its own. A NaN input also passes the
    ''' range test and is caught only by the NaN check after it.
    ''' </summary>
    Private m_MinValue As Double = Double.NaN
    Private m_MaxValue As Double = Double.NaN
    Private m_RangeVisible As Boolean
    Private m_AcceptNull As Boolean

#Region "Properties"

    ''' <summary>
    ''' Type of input value
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property DataType() As Type
        Get
            Return m_DataType
        End Get
        Set(ByVal value As System.Type)
            m_DataType = value
        End Set
    End Property

    ''' <summary>
    ''' Value of input
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property DataValue() As Object
        Get
            Return m_DataValue
        End Get
        Set(ByVal value As Object)
            m_DataValue = value
        End Set
    End Property

    ''' <summary>
    ''' Minimum value accepted
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property MinimumValue() As Double
        Get
            Return m_MinValue
        End Get
        Set(ByVal value As Double)
            m_MinValue = value
        End Set
    End Property

    ''' <summary>
    ''' Maximum value accepted
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property MaximumValue() As Double
        Get
            Return m_MaxValue
        End Get
        Set(ByVal value As Double)
            m_MaxValue = value
        End Set
    End Property

    ''' <summary>
    ''' Indicates if the accepted values are displayed on the screen
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property RangeVisible() As Boolean
        Get
            Return m_RangeVisible
        End Get
        Set(ByVal value As Boolean)
            m_RangeVisible = value
        End Set
    End Property

    ''' <summary>
    ''' Indicates if the data can be empty, NaN or infinite
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property AcceptNull() As Boolean
        Get
            Return m_AcceptNull
        End Get
        Set(ByVal value As Boolean)
            m_AcceptNull = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Private constructor
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Form initialization event handler
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub InputDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If DataType IsNot GetType(String) AndAlso Single.IsNaN(CSng(DataValue)) Then
            ' Assigning Text raises TextChanged when it differs from the empty designer text, so
            ' the default is validated and DataValue rewritten before the dialog shows. A NaN
            ' default appears as "null". The String test comes first so that CSng never runs on
            ' text, which would throw for non-numeric strings.
            txtInput.Text = "null"
        Else
            txtInput.Text = CStr(DataValue)
        End If

        ' The range label is set after the text so it overrides whatever the first validation did
        ' to it. It appears only when both bounds are set and RangeVisible is True.
        If Not Double.IsNaN(MinimumValue) AndAlso Not Double.IsNaN(MaximumValue) AndAlso RangeVisible Then
            lblRange.Visible = True
            ' With bounds 0 and 100 this reads "[0 - 100]". Numbers are formatted with the current
            ' culture.
            lblRange.Text = String.Format("[{0} - {1}]", MinimumValue, MaximumValue)
        Else
            lblRange.Visible = False
            ' Empty text matters here, because SetError treats a blank label as no range and hides
            ' it once the input is valid.
            lblRange.Text = String.Empty
        End If
        ' Fit the height to the auto-sized table, which grows when the question wraps at 340
        ' pixels. With the table at 8 and 80 high and a bottom padding of 8, the client height
        ' becomes 96.
        Me.ClientSize = New System.Drawing.Size(Me.ClientSize.Width, Me.tblControls.Bottom + Me.Padding.Bottom)
    End Sub

    ''' <summary>
    ''' Form Shown event handler
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub InputDialog_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Focus only takes effect once the control is visible, so it is set here rather than in
        ' Load.
        txtInput.Focus()
    End Sub

    ''' <summary>
    ''' Ok button Clicked event handler
    ''' Accept the value if it is valid
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Invalid input leaves the dialog open with the error still beside the field.
        If Not IsDataValid() Then
            Return
        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Validate the data and set its value
    ''' </summary>
    ''' <returns>True if the value is valid, False otherwise</returns>
    ''' <remarks></remarks>
    Private Function IsDataValid() As Boolean
        ' Use a double to catch as much vales as possible
        Dim newDoubleValue As Double
        Dim errorMessage As String = String.Empty

        If DataType Is GetType(String) Then
            ' String values
            If Not AcceptNull AndAlso String.IsNullOrEmpty(txtInput.Text) Then
                errorMessage = "The value cannot be empty"
            Else
                m_DataValue = txtInput.Text
            End If
        ElseIf NumberTools.TryParseDouble(txtInput.Text, newDoubleValue) Then
            ' Numerical values
            If newDoubleValue < MinimumValue OrElse newDoubleValue > MaximumValue Then
                errorMessage = String.Format("The value must be between {0} and {1}", MinimumValue, MaximumValue)
            ElseIf Not AcceptNull AndAlso (Single.IsNaN(CSng(newDoubleValue)) OrElse Single.IsInfinity(CSng(newDoubleValue))) Then
                ' The value is checked as a Single, so a Double beyond the Single range, such as
                ' 1E+39, becomes infinite and is rejected unless AcceptNull is True, even though it
                ' parsed. Infinity and NaN are allowed only when AcceptNull is True.
                errorMessage = String.Format("The value ""{0}"" is invalid", txtInput.Text)
            Else
                ' For integer types the Double is rounded to the nearest even number on ties, so
                ' 2.5 gives 2 and 3.5 gives 4. DataValue changes only on valid input, so it always
                ' holds the last value that passed.
                Try
                    m_DataValue = Convert.ChangeType(newDoubleValue, DataType)
                Catch ex As OverflowException
                    errorMessage = String.Format("The value ""{0}"" is invalid", txtInput.Text)
                End Try
            End If
        Else
            ' Invalid input for the given data type
            errorMessage = String.Format("The value ""{0}"" is invalid", txtInput.Text)
        End If

        ' Display the error message (if any)
        SetError(errorMessage)

        ' Return the validation result
        Return String.IsNullOrEmpty(errorMessage)
    End Function

    ''' <summary>
    ''' Set the error message
    ''' </summary>
    ''' <param name="value">Error message, null or empty string to remove error message</param>
    ''' <remarks></remarks>
    Private Sub SetError(ByVal value As String)
        If String.IsNullOrEmpty(value) Then
            ' No error message, display the range if any
            lblRange.Visible = Not String.IsNullOrEmpty(lblRange.Text.Trim)
        Else
            ' Show the error message
            lblRange.Visible = True
            ' A single space keeps the label visible while an error shows, yet still trims to
            ' empty, so the next valid input hides it again instead of showing a stale range.
            lblRange.Text = If(String.IsNullOrEmpty(lblRange.Text.Trim), " ", lblRange.Text)
        End If

        ' Set or remove error message
        Me.epDataValue.SetError(txtInput, value)
    End Sub

    ''' <summary>
    ''' Cancel button click event handler
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Input Text changed event handler
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub txtInput_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInput.TextChanged
        ' Validate on every keystroke, so the error icon always matches the current text and
        ' DataValue tracks each valid entry.
        IsDataValid()
    End Sub

    ''' <summary>
    ''' Display an input dialog to the user
    ''' </summary>
    ''' <param name="formTitle">Form title</param>
    ''' <param name="labelText">Label text</param>
    ''' <param name="returnedValue">Returned value</param>
    ''' <param name="defaultValue">Default value</param>
    ''' <returns>DialogResult.OK if successful. DialogResult.Cancel otherwise</returns>
    ''' <remarks></remarks>
    Public Shared Function GetData(Of T)(ByVal formTitle As String, ByVal labelText As String, ByRef returnedValue As T, ByVal defaultValue As T) As Boolean
        ' NaN bounds turn the range check off.
        Return GetData(Of T)(formTitle, labelText, Double.NaN, Double.NaN, returnedValue, defaultValue, False, False)
    End Function

    ''' <summary>
    ''' Display an input dialog to the user
    ''' </summary>
    ''' <param name="formTitle">Form title</param>
    ''' <param name="labelText">Label text</param>
    ''' <param name="returnedValue">Returned value</param>
    ''' <param name="defaultValue">Default value</param>
    ''' <param name="acceptNull">Indicates if null, NaN and infinite values are accepted</param>
    ''' <returns>DialogResult.OK if successful. DialogResult.Cancel otherwise</returns>
    ''' <remarks></remarks>
    Public Shared Function GetData(Of T)(ByVal formTitle As String, ByVal labelText As String, ByRef returnedValue As T, ByVal defaultValue As T, ByVal acceptNull As Boolean) As Boolean
        Return GetData(Of T)(formTitle, labelText, Double.NaN, Double.NaN, returnedValue, defaultValue, False, acceptNull)
    End Function

    ''' <summary>
    ''' Display an input dialog to the user
    ''' </summary>
    ''' <param name="formTitle">Form title</param>
    ''' <param name="labelText">Label text</param>
    ''' <param name="minValue">Minimum value accepted</param>
    ''' <param name="maxValue">Maximum value accepted</param>
    ''' <param name="returnedValue">Returned value</param>
    ''' <param name="defaultValue">Default value</param>
    ''' <returns>DialogResult.OK if successful. DialogResult.Cancel otherwise</returns>
    ''' <remarks></remarks>
    Public Shared Function GetData(Of T)(ByVal formTitle As String, ByVal labelText As String, ByVal minValue As Double, ByVal maxValue As Double, ByRef returnedValue As T, ByVal defaultValue As T) As Boolean
        Return GetData(Of T)(formTitle, labelText, minValue, maxValue, returnedValue, defaultValue, True, False)
    End Function

    ''' <summary>
    ''' Display an input dialog to the user
    ''' </summary>
    ''' <param name="formTitle">Form title</param>
    ''' <param name="labelText">Label text</param>
    ''' <param name="minValue">Minimum value accepted</param>
    ''' <param name="maxValue">Maximum value accepted</param>
    ''' <param name="returnedValue">Returned value</param>
    ''' <param name="defaultValue">Default value</param>
    ''' <param name="rangeVisible">Show the accepted value range</param>
    ''' <returns>DialogResult.OK if successful. DialogResult.Cancel otherwise</returns>
    ''' <remarks></remarks>
    Public Shared Function GetData(Of T)(ByVal formTitle As String, ByVal labelText As String, ByVal minValue As Double, ByVal maxValue As Double, ByRef returnedValue As T, ByVal defaultValue As T, ByVal rangeVisible As Boolean) As Boolean
        Return GetData(Of T)(formTitle, labelText, minValue, maxValue, returnedValue, defaultValue, rangeVisible, False)
    End Function

    ''' <summary>
    ''' Display an input dialog to the user
    ''' </summary>
    ''' <param name="formTitle">Form title</param>
    ''' <param name="labelText">Label text</param>
    ''' <param name="minValue">Minimum value accepted</param>
    ''' <param name="maxValue">Maximum value accepted</param>
    ''' <param name="returnedValue">Returned value</param>
    ''' <param name="defaultValue">Default value</param>
    ''' <param name="rangeVisible">Show the accepted value range</param>
    ''' <param name="acceptNull">Indicates if null, NaN and infinite values are accepted</param>
    ''' <returns>DialogResult.OK if successful. DialogResult.Cancel otherwise</returns>
    ''' <remarks></remarks>
    Public Shared Function GetData(Of T)(ByVal formTitle As String, ByVal labelText As String, ByVal minValue As Double, ByVal maxValue As Double, ByRef returnedValue As T, ByVal defaultValue As T, ByVal rangeVisible As Boolean, ByVal acceptNull As Boolean) As Boolean
        ' The constructor is private, so these shared methods are the only way to create the
        ' dialog.
        Dim dlg As New InputDialog

        dlg.Text = formTitle
        dlg.lblInput.Text = labelText
        dlg.DataValue = defaultValue
        ' DataType must be set before ShowDialog, since Load and the first validation read it.
        dlg.DataType = GetType(T)
        dlg.MinimumValue = minValue
        dlg.MaximumValue = maxValue
        dlg.RangeVisible = rangeVisible
        dlg.AcceptNull = acceptNull

        dlg.ShowDialog()
        ' DataValue is backed by a field of this class, so it can still be read after Dispose.
        dlg.Dispose()

        If dlg.DialogResult = Windows.Forms.DialogResult.OK Then
            ' Obtention de la valeur saisie
            returnedValue = CType(dlg.DataValue, T)
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Display an input dialog to the user
    ''' Hide the typed characters
    ''' </summary>
    ''' <param name="formTitle">Form title</param>
    ''' <param name="labelText">Label text</param>
    ''' <param name="returnedValue">Returned value</param>
    ''' <param name="acceptEmptyPassword">Indicates if an empty password is accepted</param>
    ''' <returns>DialogResult.OK if successful. DialogResult.Cancel otherwise</returns>
    ''' <remarks></remarks>
    Public Shared Function GetPassword(ByVal formTitle As String, ByVal labelText As String, ByRef returnedValue As String, ByVal acceptEmptyPassword As Boolean) As Boolean
        Dim dlg As New InputDialog

        dlg.Text = formTitle
        dlg.lblInput.Text = labelText
        ' Typed characters are masked with the system password character.
        dlg.txtInput.UseSystemPasswordChar = True
        dlg.DataType = GetType(String)
        ' Strings never reach the range check, and NaN bounds keep the range label hidden.
        dlg.MinimumValue = Double.NaN
        dlg.MaximumValue = Double.NaN
        dlg.RangeVisible = False
        dlg.AcceptNull = acceptEmptyPassword

        dlg.ShowDialog()
        dlg.Dispose()

        If dlg.DialogResult = Windows.Forms.DialogResult.OK Then
            ' Obtention de la valeur saisie
            returnedValue = CStr(dlg.DataValue)
            Return True
        End If

        Return False
    End Function
End Class
End Namespace
