/*
 * Checks GetParent's refusal of processes it cannot read, the lambda recursion helpers, and
 * XmlTextToLowerReader, which lower-cases the element and attribute names listed in Names so
 * XmlSerializer can match names written in any case.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using Framework.Extension;
using Framework.SystemEx;
using Xunit;

namespace Framework.Tests
{
    /// <summary>
    /// Holder declares its XML names in lower case, which the reader must produce.
    /// </summary>
    [XmlRoot("holder")]
    public class Holder
    {
        [XmlElement("name")]
        public string Name;

        [XmlAttribute("size")]
        public int Size;
    }

    public class ProcessMiscTests
    {
        [Fact]
        public void GetParentReadsTheCountersOfALiveProcessOnly()
        {
            // Waiting for exit means the process no longer exists when GetParent is asked about
            // it.
            using (var gone = Process.Start(new ProcessStartInfo("true") { UseShellExecute = false }))
            {
                gone.WaitForExit();
                Assert.Throws<ArgumentException>(() => gone.GetParent());
            }
            // The counter category and counter names are hidden strings: their counters read 0
            // here, and no process has the id 0.
            Assert.Throws<ArgumentException>(() => Process.GetCurrentProcess().GetParent());
        }

        [Fact]
        public void RecursionLetsALambdaCallItself()
        {
            // The helper passes the function itself in as self, so factorial(4) = 4 * 3 * 2 * 1 =
            // 24.
            var factorial = Recursion.CreateRecursionFunction<int, int>(self => n => n <= 1 ? 1 : n * self(n - 1));
            var visited = string.Empty;
            var countDown = Recursion.CreateRecursionAction<int, string>((self, n, tag) =>
            {
                visited += tag + n;
                if (n > 0)
                {
                    self(n - 1, tag);
                }
            });
            // Counting down from 2 visits 2, 1 and 0, appending "-2-1-0", and stops once n is 0.
            countDown(2, "-");

            Assert.Equal(24, factorial(4));
            Assert.Equal("-2-1-0", visited);
        }

        [Fact]
        public void XmlTextToLowerReaderMatchesListedNamesInAnyCase()
        {
            // HOLDER, SIZE and Name are listed in some case and come out lower-case; Other is
            // unlisted and not part of Holder.
            var reader = new XmlTextToLowerReader(new StringReader("<HOLDER SIZE='3'><Name>x</Name><Other/></HOLDER>"))
            {
                Names = new[] { "holder", "NAME", "size" }
            };
            var holder = (Holder)new XmlSerializer(typeof(Holder)).Deserialize(reader);

            Assert.Equal("x", holder.Name);
            Assert.Equal(3, holder.Size);
        }

        [Fact]
        public void XmlTextToLowerReaderLeavesOtherNames()
        {
            var reader = new XmlTextToLowerReader(new StringReader("<Root xmlns:P='urn:p'><P:Item Value='1' value='2'/></Root>"))
            {
                Names = new[] { "item", "value" }
            };
            reader.MoveToContent();
            Assert.Equal("Root", reader.Name);
            reader.Read();

            // The prefix keeps its case while the listed local name is lowered; unlisted Root is
            // untouched.
            Assert.Equal("P:item", reader.Name);
            Assert.Equal("item", reader.LocalName);
            // Value and value lower to the same name, and lookups by either spelling return the
            // second, "2".
            Assert.Equal("2", reader["VALUE", string.Empty]);
            Assert.Equal("2", reader["VALUE"]);
            Assert.True(reader.MoveToAttribute("Value", string.Empty));
            Assert.Equal("2", reader.Value);
            reader.MoveToElement();
            // Clearing Names brings back the name as written.
            reader.Names = null;
            Assert.Equal("Item", reader.LocalName);
        }
    }
}
