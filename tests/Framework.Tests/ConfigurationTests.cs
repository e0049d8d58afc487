/*
 * Checks the Configuration base class through a registry-backed subclass, an INI-backed subclass
 * and the shared PatternMember.Convert helper. Settings reach storage when an instance is disposed
 * and come back through Load, which reports failures in Error rather than throwing. Each test gets
 * its own temp file name, and Dispose removes that file and the whole test registry tree so no
 * stored value carries into the next test.
 */
using System;
using System.IO;
using System.Linq;
using Framework.Configuration;
using Microsoft.Win32;
using Xunit;

namespace Framework.Tests
{
    [ConfigurationPattern(Pattern.Registry, RegistryHive.CurrentUser)]
    public class RegistrySettings : Configuration.Configuration
    {
        public const string Path = @"Software\Framework.Tests\Settings";

        [SubKey(Path, "Title", "none")]
        public string Title { get; set; }

        /// <summary>
        /// With no value name given, the value is stored under the member's own name, Count, as the
        /// check after saving shows.
        /// </summary>
        [SubKey(Path)]
        public int Count = 7;

        /// <summary>
        /// This member lives under a different subkey, which is why its value does not show up
        /// among the Settings values.
        /// </summary>
        [HKey(RegistryHive.CurrentUser), SubKey(@"Software\Framework.Tests\Other", "Data")]
        public byte[] Data;

        /// <summary>
        /// The ignored, read-only and obsolete members below are all left out of the saved values,
        /// and an obsolete value already present is removed on save.
        /// </summary>
        [ConfigurationIgnore, SubKey(Path)]
        public string Skipped;

        [ConfigurationReadOnly, SubKey(Path)]
        public string Fixed;

        [ConfigurationObsolete, SubKey(Path)]
        public string Old;
    }

    [ConfigurationPattern(Pattern.Ini, "main")]
    public class IniSettings : Configuration.Configuration
    {
        public IniSettings()
        {
        }

        public IniSettings(string fileName) : base(fileName)
        {
        }

        [Section("other"), Key("name", "none")]
        public string Name { get; set; }
    }

    public enum Shade
    {
        Light,
        Dark
    }

    public class ConfigurationTests : IDisposable
    {
        /// <summary>
        /// xUnit makes a new instance per test, so every test gets a fresh unique file name.
        /// </summary>
        private readonly string fileName = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid() + ".cfg");

        public void Dispose()
        {
            File.Delete(fileName);
            // Passing false makes an absent tree no error, for tests that never wrote to the
            // registry.
            Registry.CurrentUser.DeleteSubKeyTree(@"Software\Framework.Tests", false);
        }

        [Fact]
        public void RegistryConfigurationSavesAndLoadsItsMembers()
        {
            // Seeding an obsolete value first lets the save be seen to delete it.
            using (var key = Registry.CurrentUser.CreateSubKey(RegistrySettings.Path))
            {
                key.SetValue("Old", "stale");
            }
            using (var settings = new RegistrySettings { Title = "first", Count = 3, Data = new byte[] { 1, 2 }, Skipped = "s", Fixed = "f" })
            {
                Assert.Equal(Pattern.Registry, settings.Pattern);
            }

            using (var key = Registry.CurrentUser.OpenSubKey(RegistrySettings.Path))
            {
                // Only Count and Title remain: Data went to its own subkey, and Skipped, Fixed and
                // Old were not kept.
                Assert.Equal(new[] { "Count", "Title" }, key.GetValueNames().OrderBy(n => n));
            }
            var loaded = new RegistrySettings { ReadOnly = true };
            loaded.Load();

            Assert.Null(loaded.Error);
            Assert.Equal("first", loaded.Title);
            Assert.Equal(3, loaded.Count);
            Assert.Equal(new byte[] { 1, 2 }, loaded.Data);
            // Skipped was set before saving but never stored, so it loads as null.
            Assert.Null(loaded.Skipped);
        }

        [Fact]
        public void RegistryLoadFallsBackToTheSubKeyDefault()
        {
            var loaded = new RegistrySettings { ReadOnly = true };
            loaded.Load();

            // Title's default "none" converts; Count's default "" does not, so it keeps 7.
            Assert.Equal("none", loaded.Title);
            Assert.Equal(7, loaded.Count);
            // Data's SubKey gives no default, so with nothing stored it stays null.
            Assert.Null(loaded.Data);
        }

        [Fact]
        public void IniConfigurationLeavesValuesWithoutAFile()
        {
            // The profile calls are kernel32's; without a file LoadFromFile stops before them.
            Assert.Null(new IniPattern().LoadFromFile(fileName, "main", typeof(IniSettings)));
            // With no file, Load keeps the assigned Name and Save does not create one.
            var settings = new IniSettings(fileName) { Name = "kept", ReadOnly = true };
            settings.Load();
            settings.Save();

            Assert.Equal(Pattern.Ini, settings.Pattern);
            // Parameter carries the second argument of the class's pattern attribute.
            Assert.Equal("main", settings.Parameter);
            Assert.Equal("kept", settings.Name);
            Assert.Null(settings.Error);
            Assert.False(File.Exists(fileName));
        }

        [Fact]
        public void XmlLoadOfABrokenFileKeepsValuesAndReportsTheError()
        {
            // The element is never closed, so deserializing the file fails.
            File.WriteAllText(fileName, "<XmlSettings><Name>");
            var settings = new XmlSettings(fileName) { Name = "kept", ReadOnly = true };
            settings.Load();

            Assert.IsType<InvalidOperationException>(settings.Error);
            Assert.Equal("kept", settings.Name);
        }

        [Fact]
        public void PatternMemberConvertsTextToTheMemberType()
        {
            // Nullable targets convert to their underlying type, enums accept a name or a number,
            // and Version and Guid are parsed from text.
            Assert.Equal(42, PatternMember.Convert("42", typeof(int?)));
            Assert.Equal(Shade.Dark, PatternMember.Convert("Dark", typeof(Shade)));
            Assert.Equal(Shade.Dark, PatternMember.Convert(1, typeof(Shade)));
            Assert.Equal(new Version(1, 2), PatternMember.Convert("1.2", typeof(Version)));
            Assert.Equal(Guid.Empty, PatternMember.Convert(Guid.Empty.ToString(), typeof(Guid)));
            Assert.Null(PatternMember.Convert(null, typeof(string)));
        }
    }
}
