using System;

namespace Core
{
    /// <summary>
    /// Used to update the state of an object every frame.
    /// </summary>
    public interface IUpdatable
    {
        /// <summary>
        /// Both times are nullable, so an implementation must handle a call made without timing.
        /// </summary>
        void Update(Double? timeElapsed, Double? totalTimeElapsed);
    }
}
