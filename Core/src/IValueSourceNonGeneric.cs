namespace Core
{
    /// <summary>
    /// The untyped base of IValueSource&lt;T&gt;.
    /// </summary>
    public interface IValueSource
    {
    }
}
