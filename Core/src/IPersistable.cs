using System;

namespace Core
{
    /// <summary>
    /// Provides methods for saving and loading the state of an object through a persistence context.
    /// </summary>
    public interface IPersistable
    {
        void Save(PersistenceContext context);
        void Load(PersistenceContext context);
        /// <summary>
        /// Identifies the object across save and load, so it should stay unique.
        /// </summary>
        Guid UniqueID { get; set; }
    }
}
