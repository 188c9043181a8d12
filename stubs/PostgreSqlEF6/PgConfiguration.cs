// Registers the PostgreSQL stand-in provider with EF (Web.config names this class as codeConfigurationType).
using System.Data;
using System.Data.Common;
using System.Data.Entity;
using System.Data.Entity.Infrastructure.Interception;
using Npgsql;

namespace PostgreSqlEF6
{
    public sealed class PgConfiguration : DbConfiguration
    {
        public PgConfiguration()
        {
            SetProviderFactory("Npgsql", NpgsqlFactory.Instance);
            SetProviderServices("Npgsql", PgProviderServices.Instance);
            AddInterceptor(new ReadWholeResults());
        }

        // PostgreSQL runs one command at a time on a connection, where the code queries again while it goes
        // through a result: each result is read whole and its reader closed before EF hands it on.
        private sealed class ReadWholeResults : DbCommandInterceptor
        {
            public override void ReaderExecuted(DbCommand command, DbCommandInterceptionContext<DbDataReader> context)
            {
                if (!(context.Result is NpgsqlDataReader reader)) return;
                var table = new DataTable();
                for (var i = 0; i < reader.FieldCount; i++) table.Columns.Add(reader.GetName(i), reader.GetFieldType(i));
                while (reader.Read())
                {
                    var values = new object[reader.FieldCount];
                    reader.GetValues(values);
                    table.Rows.Add(values);
                }
                reader.Dispose();
                context.Result = table.CreateDataReader();
            }
        }
    }
}
