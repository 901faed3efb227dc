Namespace Lon
''' <summary>
''' Base object server for LON. Disposal goes through the fixed Dispose, and derived cleanup belongs
''' in InternalDispose.
''' </summary>
Public MustInherit Class LonObjectServer
Inherits DataObjectServer

    Private m_IsDisposed As Boolean
    Private m_CompanyName As String

#Region " Properties "

	Public MustOverride ReadOnly Property Version() As System.Version

    ' Application images are loaded from downloadable application binaries.
    Public Const DefaultImageFileExtension As String = ".apb"

    Public MustOverride ReadOnly Property ImageFileExtension() As String

    Public MustOverride Property NetworkVariableDefaultPollInternal() As Integer

    ''' <summary>
    ''' Gets or sets the name of the company.
    ''' </summary>
    ''' <value>The name of the company.</value>
    Public Property CompanyName() As String
        Get
            Return Me.m_CompanyName
        End Get
        Set(ByVal value As String)
            Me.m_CompanyName = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the full query specifying this data object server. Here, returns empty string.
    ''' </summary>
    ''' <value>An empty string.</value>
    Public Overrides ReadOnly Property QueryPath As String
        Get
            ' An empty path makes child query paths start at "Networks:", since their leading
            ' slash is trimmed.
            Return String.Empty
        End Get
    End Property

	Public MustOverride Function IsFeatureSupported(ByVal feature As ServerFeature) As Boolean

#End Region

#Region " Events Implementation "

    ''' <summary>
    ''' Occurs when a message tag update received.
    ''' </summary>
    Public Event MessageTagUpdateReceived(ByVal sender As Object, ByVal e As MessageTagUpdateReceivedEventArgs)

#End Region

#Region " Methods "

	''' <summary>
	''' Closes this object server and all of its networks.
	''' </summary>
	Protected Overrides Sub InternalClose()
		' Close all networks
		If Me.Networks.Loaded Then
			' Networks are closed only when the collection is already loaded, so closing does not
			' load it. Each network raises its own NetworkClosed.
			For Each network As LonNetwork In Me.Networks
				network.Close()
			Next
		End If
	End Sub

	''' <summary>
	''' Releases the current object server connection and releases all of its underlying resources.
	''' </summary>
	Public NotOverridable Overrides Sub Dispose()
		' Only the first call closes the connection and runs InternalDispose. Later calls do
		' nothing.
		If Not Me.m_IsDisposed Then
			' The connection is closed before derived resources are released.
			Me.CloseConnection()
			Me.InternalDispose()
		End If
		Me.m_IsDisposed = True
	End Sub

	''' <summary>
	''' Implementation of the dispose pattern. To implement in derived classes.
	''' </summary>
	Protected Overridable Sub InternalDispose()
	End Sub

    Private Delegate Sub MessageTagUpdateReceivedCallback(ByVal e As MessageTagUpdateReceivedEventArgs)

    Protected Overridable Sub OnMessageTagUpdateReceived(ByVal e As MessageTagUpdateReceivedEventArgs)
        If Me.Synchronizer IsNot Nothing AndAlso Me.Synchronizer.InvokeRequired Then
            Me.Synchronizer.Invoke(New MessageTagUpdateReceivedCallback(AddressOf Me.OnMessageTagUpdateReceived), New Object() {e})
        Else
            RaiseEvent MessageTagUpdateReceived(Me, e)
        End If
    End Sub

#End Region

End Class
End Namespace
