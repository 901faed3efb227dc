''' ============================================================
''' <summary>
''' Resolution mode provides info about resoltuion state of a given
''' project
''' </summary>
''' ------------------------------------------------------------
Public Enum ProjectResolutionMode
   ''' <summary>
   ''' Members take implicit values 0, 1 and 2 in declaration order.
   ''' </summary>
   NoResolution

   ImplictResolution

   ExplictResolution

   ''' <summary> Id of the root project, as written in the program code file path. </summary>
   Root

   ''' <summary> The project is resolved from the server database. </summary>
   Server
End Enum
