/*
 * An XmlTextReader that reports element and attribute names in lower case, but only for names
 * found in Names, matched case-insensitively. Lowering happens when a name is read through
 * LocalName or Name, and when a name is passed to an attribute lookup or indexer.
 * Namespace-declaration attributes keep their names as read. Lowered strings are added to
 * NameTable.
 */
using Framework.Extension;
using System;
using System.Linq;
using System.Xml;

namespace Framework.SystemEx
{
    public class XmlTextToLowerReader : XmlTextReader
    {
        public XmlTextToLowerReader(System.IO.TextReader input) : base(input)
        {
        }

        public string[] Names { get; set; }

        private string ToLowerInvariant(string name)
        {
            // Returns the name unchanged when it is null or empty, when Names.IsNullOrEmpty()
            // holds, or when Names lacks it. For example, with Names {"Item"}, "ITEM" becomes
            // "item" and "Other" stays.
            if (string.IsNullOrEmpty(name) || Names.IsNullOrEmpty() || !Names.Contains(name, StringComparer.OrdinalIgnoreCase))
                return name;

            return NameTable.Add(name.ToLowerInvariant());
        }

        public override bool MoveToAttribute(string name, string ns)
        {
            return base.MoveToAttribute(NameTable.Add(ToLowerInvariant(name)), ns);
        }

        public override string this[string name, string namespaceURI]
        {
            get
            {
                return base[NameTable.Add(ToLowerInvariant(name)), namespaceURI];
            }
        }

        public override string this[string name]
        {
            get
            {
                // Delegates to the two-argument indexer with an empty namespace URI.
                return this[name, String.Empty];
            }
        }

        public override string LocalName
        {
            get
            {
                string localname;
                // Only element, end-element and attribute nodes outside the xmlns namespace get
                // lowered names.
                if ((NodeType == XmlNodeType.Element || NodeType == XmlNodeType.EndElement || NodeType == XmlNodeType.Attribute)
                    && NamespaceURI != "http://www.w3.org/2000/xmlns/")
                    localname = ToLowerInvariant(base.LocalName);
                else
                    localname = base.LocalName;

                return localname;
            }
        }
        public override string Name
        {
            get
            {
                string name;
                if (NamespaceURI == "http://www.w3.org/2000/xmlns/" || string.IsNullOrEmpty(base.Name))
                    name = base.Name;
                else if (base.Name.IndexOf(":", StringComparison.OrdinalIgnoreCase) == -1)
                    name = ToLowerInvariant(base.Name);
                else
                {
                    // Keeps the prefix and colon as read and lowers only the part after the first
                    // colon, so "X:ITEM" becomes "X:item" when Names holds "item".
                    string _prefix = base.Name.Substring(0, base.Name.IndexOf(":", StringComparison.OrdinalIgnoreCase) + 1);
                    _prefix = _prefix + ToLowerInvariant(base.Name.Substring(base.Name.IndexOf(":", StringComparison.OrdinalIgnoreCase) + 1));
                    name = NameTable.Add(_prefix);
                }
                return name;
            }
        }
    }
}
