/*
 * An ObjectContext over the MileLioEntities container that exposes two entity sets, each created
 * on first access and then reused.
 */
using System.Data.EntityClient;
using System.Data.Objects;

namespace MileLio.Entities
{
    /// <summary>
    /// The ObjectContext of the model MileLioEntities. The program hands it its connection.
    /// </summary>
    public class MileLioEntities : ObjectContext
    {
        private ObjectSet<Sucursal> sucursales;
        private ObjectSet<FacturaLinea> facturaLineas;

        /// <summary>
        /// The container name must match EdmEntityContainerName in the view container; otherwise EF
        /// cannot use those views.
        /// </summary>
        public MileLioEntities(EntityConnection connection) : base(connection, "MileLioEntities") { }

        public ObjectSet<Sucursal> EmptySucursalSet
        {
            get { return sucursales ?? (sucursales = CreateObjectSet<Sucursal>("SucursalSet")); }
        }

        public ObjectSet<FacturaLinea> EmptyFacturaLineaSet
        {
            get { return facturaLineas ?? (facturaLineas = CreateObjectSet<FacturaLinea>("FacturaLineaSet")); }
        }
    }
}
