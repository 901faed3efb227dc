' Declares one operation that runs against a whole Project instance.
Namespace Compatibility
   Public Interface IProjectMigrationHandler
      Sub Execute(ByVal project As Project)
   End Interface
End Namespace
