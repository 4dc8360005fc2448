// Stand-in for the Visual FoxPro Entity Framework provider (invariant name VfpEntityFrameworkProvider2),
// which can't be had here. The host's config registers this class under that name, with the ADO.NET
// factory System.Data.SQLite.SQLiteFactory, so the log database is a SQLite file (made from
// 022's LOGicModel.sql) and the queries are handed on to System.Data.SQLite.EF6. Raw SQL that the
// parts hand over (Database.SqlQuery, ExecuteSqlCommand) is read as VFP reads it: a "..." or [...]
// string literal becomes a SQLite one ('...', inner ' doubled); the SQL Entity Framework makes from
// its command trees (LINQ queries, SaveChanges), where [...] names a column, stays as it is.
using System;
using System.Data.Common;
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;
using System.Data.Entity.Infrastructure;
using System.Data.Entity.Infrastructure.DependencyResolution;
using System.Data.Entity.Infrastructure.Interception;
using System.Data.Entity.Core.Common;
using System.Data.Entity.Core.Common.CommandTrees;
using System.Data.SQLite;

namespace VfpEntityFrameworkProvider
{
    public sealed class VfpProviderServices : DbProviderServices
    {
        public static readonly VfpProviderServices Instance = new VfpProviderServices();

        static readonly DbProviderServices Sqlite = (DbProviderServices)((IServiceProvider)System.Data.SQLite.EF6.SQLiteProviderFactory.Instance).GetService(typeof(DbProviderServices));

        private VfpProviderServices()
        {
            AddDependencyResolver(new SingletonDependencyResolver<IDbProviderFactoryResolver>(new FactoryResolver()));
            DbInterception.Add(new VfpStringLiterals());
        }

        /// <summary>
        /// The netstandard SQLiteConnection names no factory of its own, so Entity Framework is
        /// told it here.
        /// </summary>
        sealed class FactoryResolver : IDbProviderFactoryResolver
        {
            public DbProviderFactory ResolveProviderFactory(DbConnection connection)
            {
                return connection is SQLiteConnection ? SQLiteFactory.Instance : DbProviderFactories.GetFactory(connection);
            }
        }

        protected override DbCommandDefinition CreateDbCommandDefinition(DbProviderManifest providerManifest, DbCommandTree commandTree)
        {
            return new TreeCommands(Sqlite.CreateCommandDefinition(providerManifest, commandTree));
        }

        /// <summary>
        /// The commands made from command trees, noted so that their SQL is left as it is.
        /// </summary>
        sealed class TreeCommands : DbCommandDefinition
        {
            internal static readonly ConditionalWeakTable<DbCommand, object> Made = new ConditionalWeakTable<DbCommand, object>();
            readonly DbCommandDefinition sqlite;

            internal TreeCommands(DbCommandDefinition sqlite) { this.sqlite = sqlite; }

            public override DbCommand CreateCommand()
            {
                DbCommand command = sqlite.CreateCommand();
                Made.Add(command, null);
                return command;
            }
        }

        /// <summary>
        /// Before any other command runs, its "..." and [...] string literals become '...' ones
        /// ('...' literals are kept whole, so quotes inside them stay).
        /// </summary>
        sealed class VfpStringLiterals : DbCommandInterceptor
        {
            static readonly Regex Literal = new Regex(@"'[^']*'|""(?<s>[^""]*)""|\[(?<s>[^\]]*)\]");

            public override void ReaderExecuting(DbCommand command, DbCommandInterceptionContext<DbDataReader> interceptionContext) { Rewrite(command); }
            public override void NonQueryExecuting(DbCommand command, DbCommandInterceptionContext<int> interceptionContext) { Rewrite(command); }
            public override void ScalarExecuting(DbCommand command, DbCommandInterceptionContext<object> interceptionContext) { Rewrite(command); }

            static void Rewrite(DbCommand command)
            {
                object made;
                if (!TreeCommands.Made.TryGetValue(command, out made))
                    command.CommandText = Literal.Replace(command.CommandText,
                        m => m.Value[0] == '\'' ? m.Value : "'" + m.Groups["s"].Value.Replace("'", "''") + "'");
            }
        }

        protected override string GetDbProviderManifestToken(DbConnection connection)
        {
            return Sqlite.GetProviderManifestToken(connection);
        }

        protected override DbProviderManifest GetDbProviderManifest(string manifestToken)
        {
            return Sqlite.GetProviderManifest(manifestToken);
        }
    }
}
