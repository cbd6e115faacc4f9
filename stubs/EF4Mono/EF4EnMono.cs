// Stand-in filling Mono's gaps in EF4 (System.Data.Entity), so that the model runs on Effort:
// 1. Mono's System.Data.Entity ships without its embedded resources (the CSDL/SSDL/MSL schemas,
//    the SqlClient provider manifest); they are answered from the EntityFramework 6.0.1 package's
//    assemblies, which hold resources of the same names.
// 2. Mono's SqlClientFactory is no IServiceProvider, so EF4 can't reach its SqlProviderServices;
//    SqlClientFactoryConServicios passes everything to SqlClientFactory and answers that service.
// 3. Registering a provider in App.config does not replace Mono's own row, so the rows of
//    System.Data.SqlClient and Effort.Provider are set in DbProviderFactories' table directly.
// Call Preparar once before the model is opened.
using System;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Reflection;

namespace EF4Mono
{
    public static class EF4EnMono
    {
        private static readonly Lazy<bool> preparado = new Lazy<bool>(Aplicar);

        public static void Preparar()
        {
            var listo = preparado.Value;
        }

        private static bool Aplicar()
        {
            var recursos = new[] { "EntityFramework.dll", "EntityFramework.SqlServer.dll" }
                .Select(dll => new Lazy<Assembly>(() => Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, dll))))
                .ToList();
            AppDomain.CurrentDomain.ResourceResolve += (sender, args) =>
                args.Name.StartsWith("System.Data.Resources.")
                    ? recursos.Select(r => r.Value).FirstOrDefault(a => a.GetManifestResourceNames().Contains(args.Name))
                    : null;

            DbProviderFactories.GetFactoryClasses();
            var tabla = (DataTable)typeof(DbProviderFactories).GetField("_providerTable", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null);
            Registrar(tabla, "System.Data.SqlClient", typeof(SqlClientFactoryConServicios));
            Registrar(tabla, "Effort.Provider", typeof(Effort.Provider.EffortProviderFactory));
            return true;
        }

        private static void Registrar(DataTable tabla, string invariantName, Type fabrica)
        {
            foreach (var fila in tabla.Select().Where(f => (string)f["InvariantName"] == invariantName))
                tabla.Rows.Remove(fila);
            tabla.Rows.Add(invariantName, invariantName, invariantName, fabrica.AssemblyQualifiedName);
        }
    }

    /// <summary>
    /// SqlClientFactory that also gives EF4 its SqlProviderServices.
    /// </summary>
    public sealed class SqlClientFactoryConServicios : DbProviderFactory, IServiceProvider
    {
        public static readonly SqlClientFactoryConServicios Instance = new SqlClientFactoryConServicios();

        private static readonly object Servicios = typeof(System.Data.Objects.ObjectContext).Assembly
            .GetType("System.Data.SqlClient.SqlProviderServices")
            .GetProperty("SingletonInstance", BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Static).GetValue(null, null);

        public object GetService(Type serviceType)
        {
            return serviceType == typeof(DbProviderServices) ? Servicios : null;
        }

        public override DbCommand CreateCommand() { return SqlClientFactory.Instance.CreateCommand(); }
        public override DbCommandBuilder CreateCommandBuilder() { return SqlClientFactory.Instance.CreateCommandBuilder(); }
        public override DbConnection CreateConnection() { return SqlClientFactory.Instance.CreateConnection(); }
        public override DbConnectionStringBuilder CreateConnectionStringBuilder() { return SqlClientFactory.Instance.CreateConnectionStringBuilder(); }
        public override DbDataAdapter CreateDataAdapter() { return SqlClientFactory.Instance.CreateDataAdapter(); }
        public override DbParameter CreateParameter() { return SqlClientFactory.Instance.CreateParameter(); }
    }
}
