/*
 * Checks Eval's call of a named method, and a Configuration subclass with no pattern attribute,
 * which the round trip shows is stored as XML.
 */
using System;
using System.IO;
using System.Reflection;
using Framework.Configuration;
using Framework.Extension;
using Xunit;

namespace Framework.Tests
{
    public class XmlSettings : Configuration.Configuration
    {
        public XmlSettings()
        {
        }

        public XmlSettings(string fileName) : base(fileName)
        {
        }

        public string Name { get; set; }

        public int Count;
    }

    public class LibraryTests
    {
        [Fact]
        public void LibraryLoadsAndEvalRunsTheNamedMethod()
        {
            // Eval on the text "GetName" returns an AssemblyName whose Name matches the library
            // that defines object.
            var name = "GetName".Eval() as AssemblyName;

            Assert.Equal(typeof(object).Assembly.GetName().Name, name.Name);
        }

        [Fact]
        public void XmlConfigurationRoundTrip()
        {
            var fileName = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xml");
            try
            {
                // Disposing writes the file that the next instance loads.
                using (var settings = new XmlSettings(fileName) { Name = "first", Count = 3 })
                {
                    Assert.Equal(Pattern.Xml, settings.Pattern);
                }

                var loaded = new XmlSettings(fileName) { ReadOnly = true };
                loaded.Load();

                Assert.Null(loaded.Error);
                Assert.Equal("first", loaded.Name);
                Assert.Equal(3, loaded.Count);
            }
            finally
            {
                // The file is deleted even when an assertion fails.
                File.Delete(fileName);
            }
        }
    }
}
