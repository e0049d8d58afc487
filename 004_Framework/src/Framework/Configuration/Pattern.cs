namespace Framework.Configuration
{
    /// <summary>
    /// Where a configuration is stored.
    /// </summary>
    public enum Pattern
    {
        Xml,
        Ini,
        Registry
    }
}
