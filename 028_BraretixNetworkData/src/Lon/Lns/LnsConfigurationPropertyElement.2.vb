' Reads and writes the raw bytes of one element of an LNS configuration property, and lets the
' element carry its own type format. Save checks that the root field exists and has changed, then
' takes the node's bytes, writes them through the property's Configurationblock, and calls the
' holder's Save. GetRawValueFromServer reads along the same two routes. The object server's
' IsTurbo flag chooses the route: direct raw-value calls on the block, or an LcaDataPoint fetched
' from it. All reads and writes use the m_Index given to the constructor.
Imports Braretix.Shared.Runtime
Imports System.Runtime.InteropServices
Imports NLog
Imports Echelon.LNS.Interop

Namespace Lon.Lns

    ''' <summary>
    ''' Define a LNS specific element. 
    ''' </summary>
    Public Class LnsConfigurationPropertyElement
        Inherits ConfigurationPropertyElement

        ''' <summary>
        ''' Computed from the element's position in the owning property's Elements list, not from
        ''' the m_Index used for LNS reads and writes.
        ''' </summary>
        Public Overrides ReadOnly Property Index() As Integer
            Get
                Return Me.ConfigurationProperty.Elements.IndexOf(Me)
            End Get
        End Property

        Public Overrides ReadOnly Property Format() As TypeFormatInfo
            Get
                ' An element with no format of its own falls back to the owning property's format.
                Return If(m_Format Is Nothing, Me.ConfigurationProperty.Format, m_Format)
            End Get
        End Property

        Public Overrides ReadOnly Property MemoryOffset() As Integer
            Get
                ' Only the three-argument constructor assigns this offset.
                Return m_MemoryOffset
            End Get
        End Property

        Public Sub New(ByVal configurationProperty As LnsConfigurationProperty, ByVal index As Integer)
            MyBase.New(configurationProperty)
            m_Index = index
        End Sub

        Public Sub New(ByVal configurationProperty As LnsConfigurationProperty, ByVal index As Integer, ByVal memoryOffset As Integer)
            MyBase.New(configurationProperty)
            m_Index = index
            m_MemoryOffset = memoryOffset
        End Sub


#Region "Read / Write values"

        ''' <summary>
        ''' Reads one element at m_Index, from the device when forced and from the block otherwise.
        ''' Copying into a new zero-based Byte array means callers do not depend on the bounds of
        ''' the array returned over COM.
        ''' </summary>
        Private Function GetRawValue(ByVal forceReadFromDevice As Boolean) As Byte()
            Try
                Dim anyValue As [Array]
                If forceReadFromDevice Then
                    anyValue = CType(CType(Me.ConfigurationProperty, LnsConfigurationProperty).Configurationblock.GetRawValuesFromDevice(Me.m_Index, 1), [Array])
                Else
                    anyValue = CType(CType(Me.ConfigurationProperty, LnsConfigurationProperty).Configurationblock.GetRawValues(Me.m_Index, 1), [Array])
                End If

                Dim byteArray As Byte() = New Byte(anyValue.Length - 1) {}
                Array.Copy(anyValue, byteArray, anyValue.Length)

                Return byteArray

            Catch exception As Exception
                ' Logged in the background and rethrown, so callers still see the failure.
                ErrorManager.LogErrorBackgroundOnly(exception)
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Same result as GetRawValue, but through an LcaDataPoint: the second GetDataPoint
        ''' argument is 1 when a device read is forced and 0 otherwise.
        ''' </summary>
        Private Function GetRawValueForTurbo(ByVal forceReadFromDevice As Boolean) As Byte()
            Try
                Dim lnsElement As LcaDataPoint
                If forceReadFromDevice Then
                    lnsElement = CType(CType(Me.ConfigurationProperty, LnsConfigurationProperty).Configurationblock.GetDataPoint(Me.m_Index, 1), LcaDataPoint)
                Else
                    lnsElement = CType(CType(Me.ConfigurationProperty, LnsConfigurationProperty).Configurationblock.GetDataPoint(Me.m_Index, 0), LcaDataPoint)
                End If
                Dim anyValue As [Array] = CType(lnsElement.RawValue, [Array])

                Dim byteArray As Byte() = New Byte(anyValue.Length - 1) {}
                Array.Copy(anyValue, byteArray, anyValue.Length)

                Return byteArray

            Catch exception As Exception
                ErrorManager.LogErrorBackgroundOnly(exception)
                Throw
            End Try
        End Function

        Private Sub SetRawValue()
            ' Takes exactly Length bytes from the root field node, so the write size matches the
            ' element size.
            Dim byteArray As Byte() = Me.RootFieldNode.GetRawValueOfSize(Me.Length)

            Try
                ' Builds a one-based byte array for the interop call; for 4 bytes its indices run
                ' 1 to 4.
                Dim anyValue As [Array] = [Array].CreateInstance(GetType(Byte), New Integer() {byteArray.Length}, New Integer() {1})
                Array.Copy(byteArray, anyValue, byteArray.Length)
                CType(Me.ConfigurationProperty, LnsConfigurationProperty).Configurationblock.SetRawValues(m_Index, 1, anyValue)

            Catch comException As COMException
                ' COM errors that the object server classes as warnings are swallowed, so Save
                ' still goes on to save the holder.
                If Not (CType(ObjectServer, LnsObjectServer)).IsWarningMessage(comException) Then
                    ErrorManager.LogErrorBackgroundOnly(comException)
                    Throw
                End If
            Catch exception As Exception
                ErrorManager.LogErrorBackgroundOnly(exception)
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Turbo route: writes by assigning RawValue on a data point fetched with 0, instead of
        ''' calling SetRawValues on the block.
        ''' </summary>
        Private Sub SetRawValueForTurbo()
            Dim byteArray As Byte() = Me.RootFieldNode.GetRawValueOfSize(Me.Length)

            Try
                Dim lnsElement As LcaDataPoint
                lnsElement = CType(CType(Me.ConfigurationProperty, LnsConfigurationProperty).Configurationblock.GetDataPoint(Me.m_Index, 0), LcaDataPoint)

                Dim anyValue As [Array] = [Array].CreateInstance(GetType(Byte), New Integer() {byteArray.Length}, New Integer() {1})
                Array.Copy(byteArray, anyValue, byteArray.Length)


                lnsElement.RawValue = anyValue

            Catch comException As COMException
                If Not (CType(ObjectServer, LnsObjectServer)).IsWarningMessage(comException) Then
                    ErrorManager.LogErrorBackgroundOnly(comException)
                    Throw
                End If
            Catch exception As Exception
                ErrorManager.LogErrorBackgroundOnly(exception)
                Throw
            End Try
        End Sub


        Protected Overrides Function GetRawValueFromServer(ByVal forceReadFromDevice As Boolean) As Byte()
            If (CType(CType(Me.ConfigurationProperty, LnsConfigurationProperty).ObjectServer, LnsObjectServer)).IsTurbo Then
                Return Me.GetRawValueForTurbo(forceReadFromDevice)
            Else
                Return Me.GetRawValue(forceReadFromDevice)
            End If
        End Function


        ''' <summary>
        ''' Writes nothing until the root field node exists. A write happens when the value changed
        ''' or when force is set.
        ''' </summary>
        Public Overrides Sub Save(ByVal force As Boolean)
            If Me.RootFieldCreated Then
                If force OrElse Me.HasValueChanged() Then
                    If (CType(CType(Me.ConfigurationProperty, LnsConfigurationProperty).ObjectServer, LnsObjectServer)).IsTurbo Then
                        Me.SetRawValueForTurbo()
                    Else
                        Me.SetRawValue()
                    End If
                    ' Runs only if the write returned normally, including when a warning
                    ' COMException was swallowed.
                    Me.RootFieldNode.RawValueHolder.Save()
                End If
            End If
        End Sub

#End Region


#Region "Type Format"

        Public Overrides Sub ChangeFormat(ByVal newFormat As TypeFormatInfo, ByVal permanent As Boolean)
            ' Accepts Nothing, or a format whose root node size equals this element's Length; any
            ' other format is ignored. For example, a 2-byte format offered to a 4-byte element
            ' leaves the element unchanged.
            If (newFormat Is Nothing) OrElse ((newFormat.TypeRootNode IsNot Nothing) AndAlso (newFormat.TypeRootNode.NodeInfo.Size = Length)) Then
                If (Format <> newFormat) Then
                    ''Autre format. Applique le nouveau.
                    m_Format = newFormat
                    ' A permanent change stores the format name on the LNS block; clearing with
                    ' Nothing stores nothing there.
                    If (permanent AndAlso (m_Format IsNot Nothing)) Then
                        ''Sauvegarde le nouveau format dans le Configurationblock Lns.
                        CType(Me.ConfigurationProperty, LnsConfigurationProperty).Configurationblock.FormatName = m_Format.FullFormatName
                    End If
                    ' The root field is rebuilt so its nodes follow the newly applied format.
                    Me.ResetRootField()
                End If
            End If
        End Sub


        Public Overrides Sub ResetFormat()
            ' Nothing is the value that clears m_Format in ChangeFormat.
            ChangeFormat(Nothing)
        End Sub


        Protected Overrides Sub AfterRootFieldNodeCreated()
            ' Pins the effective format, which may be inherited, into m_Format, so the element
            ' keeps it from this point on.
            Me.m_Format = Format
        End Sub

#End Region



    End Class

End Namespace
