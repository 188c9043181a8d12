// The store types of the PostgreSQL stand-in provider that the two schemas use, and how they map to EF's types.
using System;
using System.Data.Entity.Core;
using System.Data.Entity.Core.Common;
using System.Data.Entity.Core.Metadata.Edm;
using System.IO;
using System.Linq;
using System.Xml;

namespace PostgreSqlEF6
{
    public sealed class PgProviderManifest : DbXmlEnabledProviderManifest
    {
        /// <summary>
        /// Only these three store types exist in this stub, whereas a full PostgreSQL EF6 provider
        /// also maps bool, numeric and others; any other EDM kind makes GetStoreType throw
        /// NotSupportedException.
        /// </summary>
        private static readonly (string Store, PrimitiveTypeKind Kind)[] Types =
        {
            ("int4", PrimitiveTypeKind.Int32), ("text", PrimitiveTypeKind.String), ("timestamp", PrimitiveTypeKind.DateTime),
        };

        public PgProviderManifest() : base(XmlReader.Create(new StringReader(
            "<ProviderManifest Namespace=\"PostgreSQL\" xmlns=\"http://schemas.microsoft.com/ado/2006/04/edm/providermanifest\"><Types>"
            + string.Concat(Types.Select(t => $"<Type Name=\"{t.Store}\" PrimitiveTypeKind=\"{t.Kind}\"><FacetDescriptions>"
                + (t.Kind == PrimitiveTypeKind.String ? "<MaxLength DefaultValue=\"1073741823\" Constant=\"true\" />"
                    + "<Unicode DefaultValue=\"true\" Constant=\"true\" /><FixedLength DefaultValue=\"false\" Constant=\"true\" />" : "")
                + (t.Kind == PrimitiveTypeKind.DateTime ? "<Precision DefaultValue=\"6\" Constant=\"true\" />" : "")
                + "</FacetDescriptions></Type>"))
            + "</Types></ProviderManifest>")))
        {
        }

        public override TypeUsage GetEdmType(TypeUsage storeType)
        {
            var kind = Types.First(t => t.Store == storeType.EdmType.Name).Kind;
            var edmType = PrimitiveType.GetEdmPrimitiveType(kind);
            return kind == PrimitiveTypeKind.String ? TypeUsage.CreateStringTypeUsage(edmType, true, false) : TypeUsage.CreateDefaultTypeUsage(edmType);
        }

        public override TypeUsage GetStoreType(TypeUsage edmType)
        {
            var kind = ((PrimitiveType)edmType.EdmType).PrimitiveTypeKind;
            var store = Types.FirstOrDefault(t => t.Kind == kind).Store
                ?? throw new NotSupportedException("No PostgreSQL type for " + kind);
            return TypeUsage.CreateDefaultTypeUsage(StoreTypeNameToStorePrimitiveType[store]);
        }

        protected override XmlReader GetDbInformation(string informationType)
        {
            throw new ProviderIncompatibleException("The PostgreSQL stand-in provider has no " + informationType);
        }
    }
}
