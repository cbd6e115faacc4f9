/*
 * Checks that entity sets saved through an in-memory connection read back every store column, and
 * that the model's pre-generated views reject a mapping changed after they were made. The first
 * test saves three entities in one context, then reads each set in a second context on the same
 * connection and compares them by reflection. The second test copies the assembly's embedded model
 * resources to a temporary folder with one column name changed. It then expects the first query
 * against that edited model to fail at command compilation.
 */
using System;
using System.Data;
using System.Data.Objects;
using System.IO;
using System.Linq;
using MileLio.Entities;
using Xunit;

namespace MileLio.Tests
{
    public class EntidadesTests
    {
        /// <summary>
        /// Compares every public property of the type except RowVersion, since the test entities
        /// never set it. For the entity read back, RowVersion only has to be an 8-byte array.
        /// </summary>
        private static void AssertMismasColumnas<T>(T esperado, T leido)
        {
            foreach (var propiedad in typeof(T).GetProperties().Where(p => p.Name != "RowVersion"))
                Assert.Equal(propiedad.GetValue(esperado, null), propiedad.GetValue(leido, null));
            Assert.Equal(8, ((byte[])typeof(T).GetProperty("RowVersion").GetValue(leido, null)).Length);
        }

        /// <summary>
        /// NoTracking makes each row come back as a new object built from the store. Single throws
        /// if the set holds zero rows or more than one, so each set used here must contain exactly
        /// one row.
        /// </summary>
        private static T LeerUno<T>(MileLioEntities contexto, string conjunto) where T : class
        {
            var set = contexto.CreateObjectSet<T>(conjunto);
            set.MergeOption = MergeOption.NoTracking;
            return set.ToList().Single();
        }

        [Fact]
        public void Sets_ReadEveryStoreColumnThroughTheirViews()
        {
            var fecha = new DateTime(2026, 3, 4, 5, 6, 7);
            var pasillo = new DepositoPasillo { IDDepositoPasillo = 11, Nombre = "Pasillo A", Orden = 2, IDDeposito = 3, Activo = true, UsrCreacion = "ana", FechaCreacion = fecha, UsrModificacion = "beto", FechaModificacion = fecha.AddDays(1), Dato1 = "p1", Dato2 = "p2", Dato3 = "p3", Dato4 = "p4", Dato5 = "p5", Dato6 = "p6", Borrado = true };
            var ubicacion = new DepositoUbicacion { IDDepositoUbicacion = 21, IDDeposito = 3, IDPasillo = 11, IDEstanteria = 4, IDEstante = 5, CodigoBarras = "UB-0021", UsrCreacion = "ana", FechaCreacion = fecha, Dato1 = "u1", Dato6 = "u6", Borrado = false };
            var direccion = new Direccion { IDDireccion = 31, Apartamento = "2B", Calle = "San Martín", Ciudad = "Córdoba", CodigoPostal = "5000", Estado = "Córdoba provincia", Localidad = "Centro", Numero = "1234", Pais = "Argentina", UsrCreacion = "ana", FechaCreacion = fecha, Dato3 = "d3", Borrado = true };
            // Both contexts share this one connection, so the second context reads the rows the
            // first one saved.
            var conexion = ModeloEnMemoria.Abrir();
            using (var contexto = new MileLioEntities(conexion))
            {
                contexto.CreateObjectSet<DepositoPasillo>("DepositoPasilloSet").AddObject(pasillo);
                contexto.CreateObjectSet<DepositoUbicacion>("DepositoUbicacionSet").AddObject(ubicacion);
                contexto.CreateObjectSet<Direccion>("DireccionSet").AddObject(direccion);
                contexto.SaveChanges();
            }

            using (var contexto = new MileLioEntities(conexion))
            {
                // Each comparison pairs the object that was added with the row read back from its
                // set.
                AssertMismasColumnas(pasillo, LeerUno<DepositoPasillo>(contexto, "DepositoPasilloSet"));
                AssertMismasColumnas(ubicacion, LeerUno<DepositoUbicacion>(contexto, "DepositoUbicacionSet"));
                AssertMismasColumnas(direccion, LeerUno<Direccion>(contexto, "DireccionSet"));
            }
        }

        [Fact]
        public void PreGeneratedViews_RefuseAMappingTheyWereNotMadeFor()
        {
            // The folder name is fixed, so each run writes over the files left by the last run.
            var carpeta = Path.Combine(Path.GetTempPath(), "MileLioModeloCambiado");
            Directory.CreateDirectory(carpeta);
            // The same column rename is applied to all three model files, so they stay consistent
            // with each other but no longer match the views compiled into the assembly.
            foreach (var nombre in new[] { "MileLio.csdl", "MileLio.ssdl", "MileLio.msl" })
                using (var recurso = new StreamReader(typeof(MileLioEntities).Assembly.GetManifestResourceStream(nombre)))
                    File.WriteAllText(Path.Combine(carpeta, nombre), recurso.ReadToEnd().Replace("\"Codigo_Postal\"", "\"CP\""));

            // Joins the three file paths with "|" so the in-memory connection loads the edited
            // model instead of the embedded one.
            var conexion = ModeloEnMemoria.Abrir(string.Join("|", new[] { "csdl", "ssdl", "msl" }.Select(e => Path.Combine(carpeta, "MileLio." + e))));
            using (var contexto = new MileLioEntities(conexion))
            {
                // The failure is expected when the query is compiled into a store command, with
                // the mismatch described in the inner exception.
                var ex = Assert.Throws<EntityCommandCompilationException>(() => contexto.EmptySucursalSet.ToList());
                Assert.Contains("no longer matches the information used to create the pre-generated views", ex.InnerException.Message);
            }
        }
    }
}
