using MileLio.Entities;

namespace MileLio.Common.BL
{
    /// <summary>
    /// Base of the business managers: the context they query, which the program gives them.
    /// </summary>
    public abstract class BLManager
    {
        public MileLioEntities Context { get; set; }
    }
}
