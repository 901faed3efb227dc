' Represents one element of an LNS configuration property array and moves its raw bytes between
' the root field node and LNS. The element's position in the interop array drives every read and
' write. Reads and writes go either through a data point or through whole raw value arrays,
' depending on whether the owner's object server is in turbo mode. An element has no format of its
' own until one is set or pinned, and until then it follows the owning property's format.
Imports Echelon.LNS.Interop
Imports Braretix.Shared.Runtime
Imports System
Imports System.Runtime.InteropServices

Namespace Lon.Lns
    Public Class LnsConfigurationPropertyElement
        Inherits ConfigurationPropertyElement

        ' Fields the members below read and write.
        Private m_Format As TypeFormatInfo

#Region " Properties "

        ''' <summary>
        ''' Position in the owner's Elements list, found by search; it can differ from m_Index,
        ''' which is the position passed to the interop calls.
        ''' </summary>
        Public Overrides ReadOnly Property Index() As Integer
            Get
                Return ConfigurationProperty.Elements.IndexOf(Me)
            End Get
        End Property

        ''' <summary>
        ''' Nothing in m_Format means the element inherits, so a change of the owner's format shows
        ''' here at once.
        ''' </summary>
        Public Overrides ReadOnly Property Format() As TypeFormatInfo
            Get
                If m_Format Is Nothing Then
                    ' Same as its owner.
                    Return ConfigurationProperty.Format
                End If
                Return m_Format
            End Get
        End Property

        Public Overrides ReadOnly Property MemoryOffset() As Integer
            Get
                Return m_MemoryOffset
            End Get
        End Property

#End Region

#Region " Fields "

        ''' <summary>
        ''' Position passed to every interop read and write for this element.
        ''' </summary>
        Private m_Index As Integer
        Private m_MemoryOffset As Integer

#End Region

        ''' <summary>
        ''' Leaves the memory offset at 0.
        ''' </summary>
        Public Sub New(ByVal configurationProperty As LnsConfigurationProperty, ByVal index As Integer)
            MyBase.New(configurationProperty)
            m_Index = index
        End Sub

        Public Sub New(ByVal configurationProperty As LnsConfigurationProperty, ByVal index As Integer, ByVal memoryOffset As Integer)
            MyBase.New(configurationProperty)
            m_Index = index
            m_MemoryOffset = memoryOffset
        End Sub

#Region " Private interface "

        ''' <summary>
        ''' Reads one value at m_Index, either fresh from the device or through GetRawValues, and
        ''' copies the returned COM array into a new byte array of the same length.
        ''' </summary>
        Private Function GetRawValue(ByVal forceReadFromDevice As Boolean) As Byte()
            Dim arrayValue As Array
            Try
                If forceReadFromDevice Then
                    arrayValue = CType(DirectCast(ConfigurationProperty, LnsConfigurationProperty).ae.GetRawValuesFromDevice(m_Index, 1), Array)
                Else
                    arrayValue = CType(DirectCast(ConfigurationProperty, LnsConfigurationProperty).ae.GetRawValues(m_Index, 1), Array)
                End If

                ' Copy into byte array.
                Dim result(arrayValue.Length - 1) As Byte
                ' Array.Copy handles the COM array whatever its lower bound is, so the result is
                ' always zero-based.
                Array.Copy(arrayValue, CType(result, Array), arrayValue.Length)
                Return result
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Function

        ''' <summary>
        ''' In turbo mode the bytes come from the element's data point instead of the raw value
        ''' array.
        ''' </summary>
        Private Function GetRawValueForTurbo(ByVal forceReadFromDevice As Boolean) As Byte()
            Dim lonDataPoint As LcaDataPoint
            Try
                If forceReadFromDevice Then
                    ' The force flag only chooses the second GetDataPoint argument, 1 or 0.
                    lonDataPoint = CType(DirectCast(ConfigurationProperty, LnsConfigurationProperty).ae.GetDataPoint(m_Index, 1), LcaDataPoint)
                Else
                    lonDataPoint = CType(DirectCast(ConfigurationProperty, LnsConfigurationProperty).ae.GetDataPoint(m_Index, 0), LcaDataPoint)
                End If
                Dim arrayValue As Array = CType(lonDataPoint.RawValue, Array)

                ' Copy into byte array.
                Dim result(arrayValue.Length - 1) As Byte
                Array.Copy(arrayValue, CType(result, Array), arrayValue.Length)
                Return result
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Writes the root field node's bytes, cut or sized to Length, as a one-value array at
        ''' m_Index.
        ''' </summary>
        Private Sub SetRawValue()
            Dim value() As Byte = RootFieldNode.GetRawValueOfSize(Length)

            Try
                ' Copy into byte array.
                Dim arrayValue As Array = Array.CreateInstance(GetType(Byte), New Integer() {value.Length}, New Integer() {1})
                ' The array built above has a lower bound of 1, not 0, before the copy fills it.
                Array.Copy(CType(value, Array), arrayValue, value.Length)
                ' COM exceptions that the object server classes as warnings are dropped here, so
                ' Save still goes on to save the value holder.
                DirectCast(ConfigurationProperty, LnsConfigurationProperty).ae.SetRawValues(m_Index, 1, arrayValue)
            Catch comException As COMException
                ' Swallow the warning messages
                If Not DirectCast(ObjectServer, LnsObjectServer).IsWarningMessage(comException) Then
                    ErrorManager.LogErrorBackgroundOnly(comException)
                    Throw
                End If
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Turbo counterpart of SetRawValue that assigns the bytes to the data point's RawValue
        ''' instead.
        ''' </summary>
        Private Sub SetRawValueForTurbo()
            Dim bValue() As Byte = RootFieldNode.GetRawValueOfSize(Length)
            Try
                Dim lonDataPoint As LcaDataPoint = CType(DirectCast(ConfigurationProperty, LnsConfigurationProperty).ae.GetDataPoint(m_Index, 0), LcaDataPoint)
                Dim arrayValue As Array

                ' Copy into array.
                arrayValue = Array.CreateInstance(GetType(Byte), New Integer() {bValue.Length}, New Integer() {1})
                Array.Copy(CType(bValue, Array), arrayValue, bValue.Length)
                lonDataPoint.RawValue = arrayValue
            Catch comException As COMException
                ' Swallow the warning messages
                If Not DirectCast(ObjectServer, LnsObjectServer).IsWarningMessage(comException) Then
                    ErrorManager.LogErrorBackgroundOnly(comException)
                    Throw
                End If
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Sub

#End Region

        ''' <summary>
        ''' The owner's object server decides between the data point path and the raw value array
        ''' path.
        ''' </summary>
        Protected Overrides Function GetRawValueFromServer(ByVal forceReadFromDevice As Boolean) As Byte()
            If DirectCast(ConfigurationProperty.ObjectServer, LnsObjectServer).IsTurbo Then
                Return GetRawValueForTurbo(forceReadFromDevice)
            End If
            Return GetRawValue(forceReadFromDevice)
        End Function

        ''' <summary>
        ''' Writes the element to LNS first and only then saves the root field's value holder, so a
        ''' failed write leaves the holder unsaved.
        ''' </summary>
        Public Overrides Sub Save(ByVal force As Boolean)
            ' Without a root field node there are no edited bytes to write.
            If Not RootFieldCreated Then
                Return
            End If

            ' Unless forced, an unchanged value causes no interop traffic.
            If Not force AndAlso Not IsValueChanged() Then
                Return
            End If

            If DirectCast(ConfigurationProperty.ObjectServer, LnsObjectServer).IsTurbo Then
                SetRawValueForTurbo()
            Else
                SetRawValue()
            End If

            RootFieldNode.RawValueHolder.Save()
        End Sub

        ''' <summary>
        ''' Applies the same size guard as the owning property: a format whose root node is missing
        ''' or of another size is ignored.
        ''' </summary>
        Public Overrides Sub ChangeFormat(ByVal newFormat As TypeFormatInfo, ByVal permanent As Boolean)
            If newFormat IsNot Nothing AndAlso (newFormat.TypeRootNode Is Nothing OrElse newFormat.TypeRootNode.NodeInfo.Size <> Length) Then
                Return
            End If

            ' Compares against the effective format, so setting the format the element already
            ' inherits does nothing.
            If Format <> newFormat Then
                m_Format = newFormat
                If permanent AndAlso m_Format IsNot Nothing Then
                    ' The format name is stored on the owning property's interop object, which all
                    ' elements of that property share.
                    DirectCast(ConfigurationProperty, LnsConfigurationProperty).ae.FormatName = m_Format.FullFormatName
                End If
                ' The root field is dropped so the value is rebuilt with the new format on next
                ' access.
                ResetRootField()
            End If
        End Sub

        ''' <summary>
        ''' Passing Nothing makes the element follow the owning property's format again.
        ''' </summary>
        Public Overrides Sub ResetFormat()
            ChangeFormat(Nothing)
        End Sub

        '''--------------------------------------------------------------------------------
        ''' <summary>
        ''' Keeps the current format once the root field node has been created.
        ''' </summary>
        '''--------------------------------------------------------------------------------
        Protected Overrides Sub AfterRootFieldNodeCreated()
            ' Pins the format that was in effect when the node was built, so later owner format
            ' changes no longer reach this element unless it is reset.
            m_Format = Format
        End Sub

    End Class
End Namespace
