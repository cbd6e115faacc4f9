using System.Data.EntityClient;
using EF4Mono;

namespace Ejemplos
{
    /// <summary>
    /// The model MileLioEntities on a new in-memory Effort store, in place of SQL Server.
    /// </summary>
    internal static class ModeloEnMemoria
    {
        public static EntityConnection Abrir()
        {
            EF4EnMono.Preparar();
            return Effort.EntityConnectionFactory.CreateTransient("metadata=res://MileLio.Entities/MileLio.csdl|res://MileLio.Entities/MileLio.ssdl|res://MileLio.Entities/MileLio.msl;provider=System.Data.SqlClient;provider connection string=\"\"");
        }
    }
}
