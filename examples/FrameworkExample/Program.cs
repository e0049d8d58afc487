/*
 * Example console program that runs a command-line text through the string extensions, formats a
 * byte count and guesses the encoding of the text's UTF-8 bytes. It then saves the text to a
 * settings file and loads it back through a second, read-only instance. args[0] is the text,
 * args[1] a byte count that long.Parse must accept, args[2] the settings file path.
 */
using System;
using System.IO;
using System.Text;
using Framework.Configuration;
using Framework.Extension;

namespace FrameworkExample
{
    /// <summary>
    /// Settings with one stored property; the file name passed to the base picks where Save and
    /// Load go.
    /// </summary>
    public class ExampleSettings : Configuration
    {
        public ExampleSettings()
        {
        }

        public ExampleSettings(string fileName) : base(fileName)
        {
        }

        public string Text { get; set; }
    }

    public static class Program
    {
        // Usage: FrameworkExample.exe "<text>" <byte count> <settings file>
        public static void Main(string[] args)
        {
            string text = args[0];
            Console.WriteLine("Words: " + string.Join(" | ", text.CommandLineToArgs()));
            Console.WriteLine("Full width: " + text.ToSBC());
            Console.WriteLine("File name: " + text.ReplaceInvalidFilenameChars("_"));
            Console.WriteLine("Size: " + long.Parse(args[1]).ToFileSizeFormat());
            using (var stream = new MemoryStream(Encoding.UTF8.GetBytes(text)))
            {
                Console.WriteLine("Encoding: " + stream.GuessTextEncoding(Encoding.ASCII).WebName);
            }

            // The first instance is disposed before the second one opens the same file.
            using (var settings = new ExampleSettings(args[2]) { Text = text })
            {
                settings.Save();
            }
            // ReadOnly is set in the initializer, before Load reads what was just saved.
            using (var loaded = new ExampleSettings(args[2]) { ReadOnly = true })
            {
                loaded.Load();
                Console.WriteLine("Settings (" + loaded.Pattern + "): " + loaded.Text);
            }
        }
    }
}
