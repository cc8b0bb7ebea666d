namespace Core
{
    /// <summary>
    /// The diagnostic descriptor that an IInstanceDescriptorProvider builds for an object.
    /// </summary>
    public class InstanceDescriptor
    {
    }
}
