using System;

namespace Framework.Configuration
{
    /// <summary>
    /// Loads and saves a configuration object in one storage pattern.
    /// </summary>
    public interface IConfigurationPattern
    {
        Pattern Pattern { get; }

        object LoadFromFile(string fileName, object parameter, Type type);

        void SaveToFile(string fileName, object parameter, object obj);
    }
}
