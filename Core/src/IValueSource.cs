using System;

namespace Core
{
    /// <summary>
    /// A provider of values.
    /// </summary>
    public interface IValueSource<T> : IValueSource
    {
        T GetValue();
        T GetValue(Object destination);
        /// <summary>
        /// Overloads let a value depend on its destination object and property.
        /// </summary>
        T GetValue(Object destination, String destinationProperty);
    }
}
