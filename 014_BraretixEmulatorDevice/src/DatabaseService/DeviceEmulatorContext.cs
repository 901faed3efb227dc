/*
 * Entity Framework context that stores BACnet object identifiers and their trend log records, with
 * a cap on records per identifier. When the connection is SQLite, the constructor turns off the EF
 * initializer and builds the schema itself the first time. It creates the data folder and database
 * file, and it hooks connection opens to switch on foreign keys so the schema's cascading deletes
 * work. Callers get an identifier entity from CreatesIfNotExists and pass it to AddNewTrendLog,
 * which inserts, saves and trims old records past the limit. ClearTrendLogs and DeleteByOID remove
 * data per identifier.
 */
using Braretix.Emulator.Device.DatabaseService.OID;
using Braretix.Emulator.Device.DatabaseService.Trending;
using Braretix.Emulator.Device.Model.Services.Bacnet;
using Braretix.Network.Data.Bacnet;
using System;
using System.Data;
using System.Data.Common;
using System.Data.Entity;
using System.Data.Entity.Infrastructure;
using System.Data.SQLite;
using System.Linq;

namespace Braretix.Emulator.Device.DatabaseService
{
    internal class DeviceEmulatorContext : DbContext
    {
        public DbSet<TrendLogRecordEntity> TrendLogRecords { get; set; }
        public DbSet<BacnetObjectIdentifierEntity> BacnetObjectIdentifiers { get; set; }

        public DeviceEmulatorContext() : base ( "DeviceEmulator" )
        {
            // With proxies off there is no lazy loading, so navigation properties such as
            // StatusFlags are filled only when included or set explicitly.
            Configuration.ProxyCreationEnabled = false;

            Database.Log = ( msg ) => LoggingProvider.Database.Trace( msg );

            if ( Database.Connection is SQLiteConnection )
            {
                // The initializer is cleared for this context type so EF never creates or checks
                // the schema; SetupSQLiteDB and InitialMigration own the schema instead.
                Database.SetInitializer<DeviceEmulatorContext>( null );
                SetupSQLiteDB();
            }
        }

        private void SetupSQLiteDB()
        {
            bool setupDone = false;

            //Deploy database if not exists
            string dataPath = Database.Connection.ConnectionString.Split( new[] { "DataDirectory|" }, StringSplitOptions.None )[1];

            // dataPath holds everything after the "DataDirectory|" marker, e.g. "Data
            // Source=|DataDirectory|emu.db" gives "emu.db", and a string without the marker makes
            // the [1] index throw. appFolder is the DataDirectory value that must be set on the
            // AppDomain before this context is created; if it is unset, ToString throws.
            string appFolder = AppDomain.CurrentDomain.GetData( "DataDirectory" ).ToString();
            if ( !System.IO.Directory.Exists( appFolder ) )
            {
                LoggingProvider.Database.Debug( "Data directory will be set to " + appFolder );
                System.IO.Directory.CreateDirectory( appFolder );
                setupDone = true;
            }

            dataPath = System.IO.Path.Combine( appFolder, dataPath );
            if ( !System.IO.File.Exists( dataPath ) )
            {
                LoggingProvider.Database.Debug( "Deploying database to " + appFolder );
                // The file is created empty and InitialMigration fills it. The schema is built
                // only when the file is new, so an existing database is never changed here.
                SQLiteConnection.CreateFile( dataPath );
                InitialMigration( Database.Connection.ConnectionString );
                setupDone = true;
            }

            if ( setupDone )
            {
                LoggingProvider.Database.Debug( "SQLite database is setup" );
            }

            // Add filter if using sqlite database
            Database.Connection.StateChange += OnConnectionStateChanged;
        }

        /// <summary>
        /// Creates both tables, the status-flag table and their indexes in one batch, on its own
        /// connection opened from the same connection string. Table and column names must match the
        /// entity mappings: BacnetObjectIdentifier_Id backs
        /// TrendLogRecordEntity.BacnetObjectIdentifier, and TrendLogRecordStatusFlags.TrendLogId
        /// links each flag row to its record.
        /// </summary>
        void InitialMigration( string connectionString )
        {
            using ( var connection = new SQLiteConnection( connectionString ) )
            {
                connection.Open();

                using ( var cmd = connection.CreateCommand() )
                {
                    cmd.CommandText = @"CREATE TABLE BacnetObjectIdentifiers ( 
                                                Id INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL,
                                                ObjectType INTEGER NOT NULL,
                                                InstanceId INTEGER NOT NULL
                                            );

                                            CREATE TABLE TrendLogRecords ( 
                                                TrendLogId                INTEGER  PRIMARY KEY AUTOINCREMENT NOT NULL,
                                                RecordType                INTEGER  NOT NULL,
                                                TimeStamp                 DATETIME NOT NULL,
                                                Value                     REAL,
                                                BacnetObjectIdentifier_Id INTEGER  NOT NULL,
                                                FOREIGN KEY ( BacnetObjectIdentifier_Id ) REFERENCES BacnetObjectIdentifiers ( Id ) ON DELETE CASCADE 
                                            );

                                            CREATE TABLE TrendLogRecordStatusFlags ( 
                                                TrendLogId  INTEGER NOT NULL,
                                                StatusFlags INTEGER NOT NULL,
                                                PRIMARY KEY ( TrendLogId, StatusFlags ),
                                                FOREIGN KEY ( TrendLogId ) REFERENCES TrendLogRecords ( TrendLogId ) ON DELETE CASCADE 
                                            );

                                            CREATE INDEX TrendLogRecords_IX_BacnetObjectIdentifier_Id ON TrendLogRecords ( 
                                                BacnetObjectIdentifier_Id DESC 
                                            );

                                            CREATE INDEX idx_TrendLogRecordStatusFlags ON TrendLogRecordStatusFlags ( 
                                                TrendLogId DESC 
                                            );";
                    cmd.ExecuteNonQuery();
                }
            }
        }

        private void OnConnectionStateChanged( object sender, StateChangeEventArgs e )
        {
            if ( e.CurrentState == ConnectionState.Open )
            {
                using ( DbCommand cmd = Database.Connection.CreateCommand() )
                {
                    cmd.CommandText = "PRAGMA foreign_keys = true;";
                    cmd.ExecuteNonQuery();
                }
            }
        }

        public void MaintainDatabase()
        {
            try
            {
                Database.Connection.Open();

                // Vacuum only for sqlite database
                if ( Database.Connection is SQLiteConnection )
                {
                    LoggingProvider.Database.Debug( "Start vaccuming SQLite database" );

                    using ( DbCommand cmd = Database.Connection.CreateCommand() )
                    {
                        cmd.CommandText = "vacuum;";
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch ( Exception ex )
            {
                LoggingProvider.Database.Error( "Could not maintain database", ex );
            }
        }

        /// <summary>
        /// Stores one record for an identifier entity and writes the generated id back into
        /// record.SequenceNumber. The count is taken before the insert. With limit 100 and 100
        /// stored rows, stopWhenFull skips the record; otherwise row 101 is saved and
        /// LimitRecordsCount trims back to the 100 newest. Exceptions are logged and swallowed,
        /// leaving SequenceNumber unchanged.
        /// </summary>
        internal void AddNewTrendLog( TrendLogRecord record, BacnetObjectIdentifierEntity oidEntity, int limit, bool stopWhenFull )
        {
            try
            {
                int count = TrendLogRecords.Count( trend => trend.BacnetObjectIdentifier.Id == oidEntity.Id );

                // If limit is reached; ignore new insersion
                if ( stopWhenFull && count >= limit )
                {
                    LoggingProvider.Database.Debug( string.Format( "** WARNING ** TendLog record will not be added because the limit has been reached {0} on {1}", limit, oidEntity.ToString() ) );
                    return;
                }

                TrendLogRecordEntity newRecordEntity = new TrendLogRecordEntity( record, oidEntity );
                newRecordEntity = TrendLogRecords.Add( newRecordEntity );

                // Add marks the whole graph as Added, including the existing identifier entity;
                // setting it Unchanged keeps SaveChanges from inserting a duplicate identifier
                // row.
                Entry( newRecordEntity.BacnetObjectIdentifier ).State = EntityState.Unchanged;

                SaveChanges();

                record.SequenceNumber = ( uint )newRecordEntity.TrendLogId;

                // New count limit
                if ( count > ( limit - 1 ) )
                {
                    // count is the number before this insert, so count > limit - 1 means more than
                    // limit rows are now stored for this identifier.
                    LimitRecordsCount( oidEntity, limit );
                }
            }
            catch ( Exception ex )
            {
                LoggingProvider.Database.Error( "An error occured while adding new trend log record " + ex.Message, ex );
            }
        }

        /// <summary>
        /// Keeps only the limit records with the highest TrendLogId for the identifier. Example:
        /// limit 3 with ids 5, 8, 9, 12 keeps 8, 9 and 12 and deletes 5.
        /// </summary>
        private void LimitRecordsCount( BacnetObjectIdentifierEntity oidEntity, int limit )
        {
            if ( LoggingProvider.Database.IsTraceEnabled )
            {
                LoggingProvider.Database.Debug( string.Format( "Keeping trend logs record count to {0} on {1}", limit, oidEntity.ToString() ) );
            }

            if ( Database.Connection is SQLiteConnection )
            {
                // ExecuteSqlCommand turns the {0}..{2} placeholders into command parameters, which
                // is why the id is passed twice: once for the subquery and once for the outer
                // filter.
                string deleteCommand = @"DELETE FROM TrendLogRecords
                                 WHERE TrendLogId NOT IN (SELECT TrendLogId 
                                                          FROM TrendLogRecords TLR
	                                                      WHERE TLR.BacnetObjectIdentifier_Id = {0}
                                                          ORDER BY TLR.TrendLogId DESC LIMIT {1} OFFSET -1 )
                                 AND TrendLogRecords.BacnetObjectIdentifier_Id = {2}";

                // Fastest way to delete remaining rows
                Database.ExecuteSqlCommand( deleteCommand, oidEntity.Id, limit, oidEntity.Id );
            }
            else
            {
                // Same rule through LINQ for other providers: the newest limit rows are skipped
                // and all older rows are removed and saved.
                var recordToBeRemoved = TrendLogRecords.Where( trend => trend.BacnetObjectIdentifier.Id == oidEntity.Id ).OrderByDescending( trend2 => trend2.TrendLogId ).Skip( limit );
                TrendLogRecords.RemoveRange( recordToBeRemoved );
                SaveChanges();
            }
        }

        /// <summary>
        /// Deletes all of the identifier's records in SQL, bypassing tracked entities. Status-flag
        /// rows follow through the cascade, and the identifier row stays.
        /// </summary>
        public void ClearTrendLogs( BacnetObjectIdentifierEntity oidEntity )
        {
            Database.ExecuteSqlCommand( "DELETE FROM TrendLogRecords WHERE BacnetObjectIdentifier_Id = {0}", oidEntity.Id );
        }

        /// <summary>
        /// Returns the stored row for this object type and instance, or inserts one and saves at
        /// once so the entity carries the generated Id that AddNewTrendLog counts and links by.
        /// </summary>
        internal BacnetObjectIdentifierEntity CreatesIfNotExists( ObjectIdentifier oid )
        {
            BacnetObjectIdentifierEntity BACnetOIDEntity = BacnetObjectIdentifiers.FirstOrDefault( rec => rec.ObjectType == oid.ObjectType && rec.InstanceId == oid.InstanceId );
            if ( BACnetOIDEntity != null )
            {
                LoggingProvider.Database.Trace( "OID entity found for " + BACnetOIDEntity.ToString() );
                return BACnetOIDEntity;
            }

            BACnetOIDEntity = BacnetObjectIdentifiers.Add( new BacnetObjectIdentifierEntity()
            {
                InstanceId = oid.InstanceId,
                ObjectType = oid.ObjectType
            } );

            SaveChanges();
            LoggingProvider.Database.Trace( "New OID entity added " + BACnetOIDEntity.ToString() );

            return BACnetOIDEntity;
        }

        #region IDatabaseService

        /// <summary>
        /// Only marks the identifier for deletion; nothing is written until this context's
        /// SaveChanges runs, and the cascade then removes its records. An unknown identifier is
        /// ignored.
        /// </summary>
        public void DeleteByOID( ObjectIdentifier bacnetObjectIdentifier )
        {
            var oidEntity = BacnetObjectIdentifiers.FirstOrDefault( entity => ( int )entity.ObjectType == ( int )bacnetObjectIdentifier.ObjectType && entity.InstanceId == bacnetObjectIdentifier.InstanceId );
            if ( oidEntity != null )
            {
                BacnetObjectIdentifiers.Remove( oidEntity );
            }
        }
        #endregion

        protected override void Dispose( bool disposing )
        {
            Database.Connection.StateChange -= OnConnectionStateChanged;
            Database.Connection.Dispose();

            GC.Collect();
        }
    }
}
