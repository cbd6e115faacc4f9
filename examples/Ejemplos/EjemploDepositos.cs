/*
 * Adds one address, two aisles and one shelf location to a new in-memory store through one
 * context, saves them, and then prints every row of the three sets through a second context. Both
 * contexts use the one connection from ModeloEnMemoria.Abrir, and that shared connection is what
 * lets the second context see the rows the first saved. Leer switches change tracking off, so the
 * entities read back are not attached to the second context.
 */
using System;
using System.Data.Objects;
using MileLio.Entities;

namespace Ejemplos
{
    /// <summary>
    /// Part 002: addresses, aisles and locations read through the pre-generated views.
    /// </summary>
    internal static class EjemploDepositos
    {
        public static void Run()
        {
            var conexion = ModeloEnMemoria.Abrir();
            var alta = new DateTime(2026, 12, 1);
            using (var contexto = new MileLioEntities(conexion))
            {
                contexto.CreateObjectSet<Direccion>("DireccionSet").AddObject(new Direccion { IDDireccion = 1, Calle = "San Martín", Numero = "1234", Ciudad = "Córdoba", CodigoPostal = "5000", Pais = "Argentina", UsrCreacion = "admin", FechaCreacion = alta });
                contexto.CreateObjectSet<DepositoPasillo>("DepositoPasilloSet").AddObject(new DepositoPasillo { IDDepositoPasillo = 10, IDDeposito = 1, Nombre = "Pasillo A", Orden = 1, Activo = true, UsrCreacion = "admin", FechaCreacion = alta });
                // Aisle B is inactive and marked Borrado, yet it is still printed, because Leer
                // applies no filter on Activo or Borrado.
                contexto.CreateObjectSet<DepositoPasillo>("DepositoPasilloSet").AddObject(new DepositoPasillo { IDDepositoPasillo = 11, IDDeposito = 1, Nombre = "Pasillo B", Orden = 2, Activo = false, UsrCreacion = "admin", FechaCreacion = alta, Borrado = true });
                contexto.CreateObjectSet<DepositoUbicacion>("DepositoUbicacionSet").AddObject(new DepositoUbicacion { IDDepositoUbicacion = 100, IDDeposito = 1, IDPasillo = 10, IDEstanteria = 2, IDEstante = 3, CodigoBarras = "A-02-03", UsrCreacion = "admin", FechaCreacion = alta });
                // The rows reach the store only here; without this call the second context would
                // read three empty sets.
                contexto.SaveChanges();
            }

            using (var contexto = new MileLioEntities(conexion))
            {
                foreach (var d in Leer<Direccion>(contexto, "DireccionSet"))
                    Console.WriteLine("Dirección {0}: {1} {2}, {3} ({4}), {5}", d.IDDireccion, d.Calle, d.Numero, d.Ciudad, d.CodigoPostal, d.Pais);
                foreach (var p in Leer<DepositoPasillo>(contexto, "DepositoPasilloSet"))
                    Console.WriteLine("Pasillo {0}: {1}, depósito {2}, orden {3}, activo {4}, borrado {5}", p.IDDepositoPasillo, p.Nombre, p.IDDeposito, p.Orden, p.Activo, p.Borrado);
                foreach (var u in Leer<DepositoUbicacion>(contexto, "DepositoUbicacionSet"))
                    Console.WriteLine("Ubicación {0}: {1}, depósito {2}, pasillo {3}, estantería {4}, estante {5}", u.IDDepositoUbicacion, u.CodigoBarras, u.IDDeposito, u.IDPasillo, u.IDEstanteria, u.IDEstante);
            }
        }

        private static ObjectSet<T> Leer<T>(MileLioEntities contexto, string conjunto) where T : class
        {
            var set = contexto.CreateObjectSet<T>(conjunto);
            // The option must be set before the set is enumerated, and the loops above enumerate
            // it only after Leer returns.
            set.MergeOption = MergeOption.NoTracking;
            return set;
        }
    }
}
