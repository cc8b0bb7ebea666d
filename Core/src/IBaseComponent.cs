namespace Core
{
    /// <summary>
    /// A component that an IBaseContainer holds.
    /// </summary>
    public interface IBaseComponent
    {
    }
}
