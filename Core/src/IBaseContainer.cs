/*
 * Declares a component container: components can be added with or without a name, removed by
 * reference or by name, cleared, initialized together, enumerated and read by index.
 */
using System.Collections.Generic;

namespace Core
{
    public interface IBaseContainer
    {
        void AddComponent(string name, IBaseComponent comp);
        void AddComponent(IBaseComponent comp);
        void RemoveComponent(IBaseComponent comp);
        void RemoveComponent(string name);
        void Clear();
        void InitializeComponents();
        IEnumerable<IBaseComponent> Components { get; }
        IBaseComponent this[int index] { get; }
    }
}
