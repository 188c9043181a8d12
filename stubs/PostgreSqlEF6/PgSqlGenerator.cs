// Writes the SQL of EF's command trees for PostgreSQL. Each relational step (scan, filter, project,
// limit, group) becomes its own sub-select named after the tree's variable; every value
// but a whole number goes to the command as a typed parameter. A table is read in the order of its
// primary key, as SQL Server reads it through its clustered key: the controllers take the rows of a
// query with no ordering of its own in that order (Last() as the newest row, Reverse() for newest first).
using System;
using System.Data.Entity.Core.Common.CommandTrees;
using System.Data.Entity.Core.Metadata.Edm;
using System.Globalization;
using System.Linq;
using Npgsql;
using NpgsqlTypes;

namespace PostgreSqlEF6
{
    internal sealed class PgSqlGenerator : DbExpressionVisitor<string>
    {
        private readonly NpgsqlCommand command;

        public PgSqlGenerator(NpgsqlCommand command)
        {
            this.command = command;
        }

        public void Generate(DbCommandTree tree)
        {
            foreach (var parameter in tree.Parameters)
            {
                command.Parameters.Add(new NpgsqlParameter(parameter.Key, DbType(parameter.Value)));
            }
            switch (tree)
            {
                case DbQueryCommandTree query:
                    command.CommandText = query.Query.Accept(this);
                    break;
                case DbInsertCommandTree insert:
                    var sets = insert.SetClauses.Cast<DbSetClause>().ToList();
                    command.CommandText = $"INSERT INTO {Table(insert.Target)} ("
                        + string.Join(", ", sets.Select(s => Column(s.Property)))
                        + ") VALUES (" + string.Join(", ", sets.Select(s => s.Value.Accept(this))) + ")"
                        + Returning(insert.Returning);
                    break;
                case DbUpdateCommandTree update:
                    command.CommandText = $"UPDATE {Table(update.Target)} AS {Quote(update.Target.VariableName)} SET "
                        + string.Join(", ", update.SetClauses.Cast<DbSetClause>().Select(s => Column(s.Property) + " = " + s.Value.Accept(this)))
                        + " WHERE " + update.Predicate.Accept(this) + Returning(update.Returning);
                    break;
                case DbDeleteCommandTree delete:
                    command.CommandText = $"DELETE FROM {Table(delete.Target)} AS {Quote(delete.Target.VariableName)} WHERE "
                        + delete.Predicate.Accept(this);
                    break;
                default:
                    // Function command trees, as for stored procedures, throw in this stub; a full
                    // provider turns them into calls.
                    throw new NotSupportedException(tree.GetType().Name);
            }
        }

        private static string Quote(string name) => "\"" + name.Replace("\"", "\"\"") + "\"";

        private static string Table(DbExpressionBinding target) => Table((DbScanExpression)target.Expression);

        private static string Table(DbScanExpression scan) => Quote(scan.Target.Table ?? scan.Target.Name);

        private static string Column(DbExpression property) => Quote(((DbPropertyExpression)property).Property.Name);

        private string Returning(DbExpression returning)
        {
            if (returning == null) return "";
            var row = (DbNewInstanceExpression)returning;
            var names = ((RowType)row.ResultType.EdmType).Properties;
            return " RETURNING " + string.Join(", ", row.Arguments.Select((a, i) => Column(a) + " AS " + Quote(names[i].Name)));
        }

        /// <summary>
        /// Every kind but Int32 and DateTime goes out as text in this stub, so bool, decimal or
        /// Guid values reach PostgreSQL as strings; a full provider sends each with its own type.
        /// </summary>
        private static NpgsqlDbType DbType(TypeUsage type)
        {
            switch (((PrimitiveType)type.EdmType).PrimitiveTypeKind)
            {
                case PrimitiveTypeKind.Int32: return NpgsqlDbType.Integer;
                case PrimitiveTypeKind.DateTime: return NpgsqlDbType.Timestamp;
                default: return NpgsqlDbType.Text;
            }
        }

        // A relational input as a FROM item: a sub-select, a table's too, so that it keeps its key order.
        private string From(DbExpressionBinding binding) => From(binding.Expression) + " AS " + Quote(binding.VariableName);

        private string From(DbExpression input) => "(" + input.Accept(this) + ")";

        private string Columns(DbExpression projection)
        {
            var row = (DbNewInstanceExpression)projection;
            var names = ((RowType)row.ResultType.EdmType).Properties;
            return string.Join(", ", row.Arguments.Select((a, i) => a.Accept(this) + " AS " + Quote(names[i].Name)));
        }

        public override string Visit(DbScanExpression e) =>
            "SELECT * FROM " + Table(e) + " ORDER BY " + string.Join(", ", e.Target.ElementType.KeyMembers.Select(k => Quote(k.Name)));

        public override string Visit(DbFilterExpression e) => $"SELECT * FROM {From(e.Input)} WHERE {e.Predicate.Accept(this)}";

        public override string Visit(DbProjectExpression e) => $"SELECT {Columns(e.Projection)} FROM {From(e.Input)}";

        public override string Visit(DbLimitExpression e) => $"SELECT * FROM {From(e.Argument)} AS \"Limit\" LIMIT {e.Limit.Accept(this)}";

        // Count() is the one aggregate here: a group with no keys, whose count (int8 in PostgreSQL) EF reads as int4.
        public override string Visit(DbGroupByExpression e)
        {
            var names = ((RowType)((CollectionType)e.ResultType.EdmType).TypeUsage.EdmType).Properties;
            var counts = e.Aggregates.Cast<DbFunctionAggregate>().Select((a, i) =>
                "count(" + string.Join(", ", a.Arguments.Select(x => x.Accept(this))) + ")::int4 AS " + Quote(names[i].Name));
            return $"SELECT {string.Join(", ", counts)} FROM {From(e.Input.Expression)} AS {Quote(e.Input.VariableName)}";
        }

        public override string Visit(DbPropertyExpression e) =>
            Quote(((DbVariableReferenceExpression)e.Instance).VariableName) + "." + Quote(e.Property.Name);

        public override string Visit(DbParameterReferenceExpression e) => "@" + e.ParameterName;

        public override string Visit(DbConstantExpression e)
        {
            if (e.Value is int number) return number.ToString(CultureInfo.InvariantCulture);
            var parameter = new NpgsqlParameter("p" + command.Parameters.Count, DbType(e.ResultType)) { Value = e.Value };
            command.Parameters.Add(parameter);
            return "@" + parameter.ParameterName;
        }

        public override string Visit(DbNullExpression e) => "NULL";

        public override string Visit(DbComparisonExpression e)
        {
            var op = e.ExpressionKind == DbExpressionKind.Equals ? "=" : e.ExpressionKind == DbExpressionKind.NotEquals ? "<>"
                : e.ExpressionKind == DbExpressionKind.GreaterThan ? ">" : e.ExpressionKind == DbExpressionKind.GreaterThanOrEquals ? ">="
                : e.ExpressionKind == DbExpressionKind.LessThan ? "<" : "<=";
            return $"({e.Left.Accept(this)} {op} {e.Right.Accept(this)})";
        }

        public override string Visit(DbAndExpression e) => $"({e.Left.Accept(this)} AND {e.Right.Accept(this)})";

        public override string Visit(DbOrExpression e) => $"({e.Left.Accept(this)} OR {e.Right.Accept(this)})";

        public override string Visit(DbIsNullExpression e) => $"({e.Argument.Accept(this)} IS NULL)";

        /// <summary>
        /// Each expression kind without its own override lands here. The kinds listed below, among
        /// them sorts, skips, joins, LIKE, casts, arithmetic and functions, throw
        /// NotSupportedException in this stub, while a full EF6 provider translates them. So a
        /// query using OrderBy, Skip, a join or string matching fails here.
        /// </summary>
        public override string Visit(DbExpression e) => throw new NotSupportedException(e.ExpressionKind.ToString());

        public override string Visit(DbSortExpression e) => Visit((DbExpression)e);
        public override string Visit(DbSkipExpression e) => Visit((DbExpression)e);
        public override string Visit(DbElementExpression e) => Visit((DbExpression)e);
        public override string Visit(DbIsEmptyExpression e) => Visit((DbExpression)e);
        public override string Visit(DbVariableReferenceExpression e) => Visit((DbExpression)e);
        public override string Visit(DbNotExpression e) => Visit((DbExpression)e);
        public override string Visit(DbCaseExpression e) => Visit((DbExpression)e);
        public override string Visit(DbArithmeticExpression e) => Visit((DbExpression)e);
        public override string Visit(DbCastExpression e) => Visit((DbExpression)e);
        public override string Visit(DbLikeExpression e) => Visit((DbExpression)e);
        public override string Visit(DbNewInstanceExpression e) => Visit((DbExpression)e);
        public override string Visit(DbFunctionExpression e) => Visit((DbExpression)e);
        public override string Visit(DbLambdaExpression e) => Visit((DbExpression)e);
        public override string Visit(DbQuantifierExpression e) => Visit((DbExpression)e);
        public override string Visit(DbApplyExpression e) => Visit((DbExpression)e);
        public override string Visit(DbCrossJoinExpression e) => Visit((DbExpression)e);
        public override string Visit(DbJoinExpression e) => Visit((DbExpression)e);
        public override string Visit(DbDistinctExpression e) => Visit((DbExpression)e);
        public override string Visit(DbUnionAllExpression e) => Visit((DbExpression)e);
        public override string Visit(DbIntersectExpression e) => Visit((DbExpression)e);
        public override string Visit(DbExceptExpression e) => Visit((DbExpression)e);
        public override string Visit(DbTreatExpression e) => Visit((DbExpression)e);
        public override string Visit(DbIsOfExpression e) => Visit((DbExpression)e);
        public override string Visit(DbOfTypeExpression e) => Visit((DbExpression)e);
        public override string Visit(DbEntityRefExpression e) => Visit((DbExpression)e);
        public override string Visit(DbRefKeyExpression e) => Visit((DbExpression)e);
        public override string Visit(DbRefExpression e) => Visit((DbExpression)e);
        public override string Visit(DbDerefExpression e) => Visit((DbExpression)e);
        public override string Visit(DbRelationshipNavigationExpression e) => Visit((DbExpression)e);
    }
}
