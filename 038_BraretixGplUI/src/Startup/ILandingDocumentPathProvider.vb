Namespace Startup
''' <summary>
''' Serves the path of the file to open by default on application startup.
''' Consumers can use this interface by inheriting their startup form.
''' </summary>
Public Interface ILandingDocumentPathProvider
	''' <summary>
	''' Get the path of the file to open by default
	''' </summary>
	Readonly Property LandingDocumentPath As String
End Interface
End Namespace
