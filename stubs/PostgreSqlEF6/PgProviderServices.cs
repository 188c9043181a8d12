// Stand-in for an Entity Framework 6 provider for PostgreSQL: turns EF's command trees into
// PostgreSQL commands over Npgsql. Registered in Web.config under the invariant name "Npgsql".
using System.Data.Common;
using System.Data.Entity.Core.Common;
using System.Data.Entity.Core.Common.CommandTrees;
using Npgsql;

namespace PostgreSqlEF6
{
    public sealed class PgProviderServices : DbProviderServices
    {
        public static readonly PgProviderServices Instance = new PgProviderServices();


        protected override string GetDbProviderManifestToken(DbConnection connection) => "15";

        protected override DbProviderManifest GetDbProviderManifest(string manifestToken) => new PgProviderManifest();

        protected override DbCommandDefinition CreateDbCommandDefinition(DbProviderManifest providerManifest, DbCommandTree commandTree)
        {
            var command = new NpgsqlCommand();
            new PgSqlGenerator(command).Generate(commandTree);
            return CreateCommandDefinition(command);
        }
    }
}
