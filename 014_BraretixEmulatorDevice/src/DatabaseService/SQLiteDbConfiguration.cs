using System.Data.Common;
using System.Data.Entity;
using System.Data.Entity.Core.Common;
using System.Data.Entity.Infrastructure;
using System.Data.SQLite;
using System.Data.SQLite.EF6;

namespace Braretix.Emulator.Device.DatabaseService
{
    /// <summary>
    /// Entity Framework settings of the emulator's SQLite store, found by EF beside DeviceEmulatorContext.
    /// The SQLite build served for this framework gives its connections no provider factory, so the
    /// factory and the EF provider services are named here.
    /// </summary>
    public class SQLiteDbConfiguration : DbConfiguration
    {
        public SQLiteDbConfiguration()
        {
            SetProviderFactory( "System.Data.SQLite", SQLiteFactory.Instance );
            SetProviderServices( "System.Data.SQLite", ( DbProviderServices )SQLiteProviderFactory.Instance.GetService( typeof( DbProviderServices ) ) );
            SetProviderFactoryResolver( new ProviderFactoryResolver() );
        }

        private class ProviderFactoryResolver : IDbProviderFactoryResolver
        {
            public DbProviderFactory ResolveProviderFactory( DbConnection connection )
            {
                return connection is SQLiteConnection ? SQLiteFactory.Instance : DbProviderFactories.GetFactory( connection );
            }
        }
    }
}
