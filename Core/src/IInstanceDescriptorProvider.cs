/*
 * Declares a provider that returns an InstanceDescriptor for a given target object.
 */
using System;

namespace Core
{
    public interface IInstanceDescriptorProvider
    {
        InstanceDescriptor GetDescriptor(Object target);
    }
}
