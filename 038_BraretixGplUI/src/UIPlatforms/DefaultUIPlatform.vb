Imports Braretix.Gpl.Model.Shapes
Imports System.IO
Imports Braretix.Gpl.UI.Startup
Imports Braretix.Shared.Runtime
Imports Braretix.Gpl.UI.My.Resources

Namespace UIPlatforms

    ''' <summary>
    ''' This is the default <see cref="UIPlatform"/>. 
    ''' Used when a <see cref="GplApplication"/> file is opened without a 
    ''' targeted <see cref="Platform"/>.
    ''' </summary>
    Public Class DefaultUIPlatform
        Inherits UIPlatform

        ''' <summary>
        ''' Creates a new instance of the <see cref="DefaultUIPlatform"/> class.
        ''' </summary>
        ''' <param name="application">The application instance.</param>
        Public Sub New( application As GplApplication )
            MyBase.New( application )
        End Sub

        ''' <inheritdoc/>
        Protected Overrides Sub OnShapeAdding( sender As Object, e As CancelShapeEventArgs )
            ' The error is shown first and then the add is cancelled. No block can be placed until
            ' a device is connected.
            MessageBox.Show( UI_Strings.General_MustConnectToDevice,
                ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error )
            e.Cancel = True
        End Sub

        ''' <inheritdoc/>
        Public Overrides Sub DisplayDeviceInformation()
            ' Callers must handle NotSupportedException, because this platform has no device to
            ' describe.
            Throw New NotSupportedException( UI_Strings.General_MustConnectToDevice )
        End Sub

        ''' <inheritdoc/>
        Public Overrides Function GetDefaultToolboxXml() As String
            ' The resource name depends on the namespace of GplApplicationRuntimeManager, so
            ' moving that type breaks the lookup. A missing resource gives Nothing, and the
            ' StreamReader then throws.
            Using fileStream As Stream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream( GetType( GplApplication ).Namespace & ".NeuronChipDefaultToolbox.xml" )
                Using sr As New StreamReader( fileStream )
                    Return sr.ReadToEnd()
                End Using
            End Using
        End Function

    End Class

End Namespace
