// Stand-in for the Visual FoxPro Entity Framework provider (invariant name VfpEntityFrameworkProvider2),
// which can't be had here. The host's config registers this class under that name, with the ADO.NET
// factory System.Data.SQLite.SQLiteFactory, so the log database is a SQLite file (made from
// 022's LOGicModel.sql) and the queries are handed on to System.Data.SQLite.EF6.
using System;
using System.Data.Common;
using System.Data.Entity.Infrastructure;
using System.Data.Entity.Infrastructure.DependencyResolution;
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
            return Sqlite.CreateCommandDefinition(providerManifest, commandTree);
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
