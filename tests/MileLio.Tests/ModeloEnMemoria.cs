using System.Data.EntityClient;
using EF4Mono;
using Xunit;

// Effort emits its row types with Reflection.Emit, which on Mono fails when two threads do it at
// once; the fiscal printer's stand-in is one shared device too. The tests run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace MileLio.Tests
{
    /// <summary>
    /// The model MileLioEntities on a new, empty in-memory Effort store.
    /// </summary>
    public static class ModeloEnMemoria
    {
        public const string Metadata = "res://MileLio.Entities/MileLio.csdl|res://MileLio.Entities/MileLio.ssdl|res://MileLio.Entities/MileLio.msl";

        public static EntityConnection Abrir(string metadata = Metadata)
        {
            EF4EnMono.Preparar();
            return Effort.EntityConnectionFactory.CreateTransient("metadata=" + metadata + ";provider=System.Data.SqlClient;provider connection string=\"\"");
        }
    }
}
