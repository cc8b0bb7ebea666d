namespace Core
{
    /// <summary>
    /// Verbosity levels of a logger.
    /// </summary>
    public enum Verbosity
    {
        /// <summary>
        /// Normal is zero, so it is the default value of a Verbosity.
        /// </summary>
        Normal = 0
    }
}
