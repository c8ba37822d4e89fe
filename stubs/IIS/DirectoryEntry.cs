// Stand-in for IIS's ADSI metabase (IIS:// paths) as 014_IISConfig calls it. It shadows
// System.DirectoryServices.DirectoryEntry inside the IISConfig namespace. The metabase is the XML file
// %WINDIR%\System32\InetSrv\MetaBase.xml: one element per key, named by its class, with its Location
// (/LM/W3SVC/1/ROOT/...) and its properties as attributes (several values separated by new lines).
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Xml;

namespace IISConfig
{
    public class DirectoryEntry : IDisposable
    {
        readonly string location;
        string schemaClassName;
        PropertyCollection properties;

        public DirectoryEntry(string path)
        {
            // "IIS://localhost/W3SVC/1" is the key "/LM/W3SVC/1" of the local metabase.
            if (!path.StartsWith("IIS://", StringComparison.OrdinalIgnoreCase))
                throw new COMException("Unknown provider: " + path);
            string rest = path.Substring(6);
            int slash = rest.IndexOf('/');
            location = "/LM" + (slash < 0 ? "" : rest.Substring(slash)).TrimEnd('/');
        }

        // An entry of the metabase (read when first used), or a new one of the given class.
        DirectoryEntry(string location, string schemaClassName)
        {
            this.location = location;
            this.schemaClassName = schemaClassName;
            if (schemaClassName != null)
                properties = new PropertyCollection();
        }

        static string MetabaseFile
        {
            get { return Path.Combine(Environment.GetEnvironmentVariable("WINDIR") ?? "", "System32", "InetSrv", "MetaBase.xml"); }
        }

        public string Name
        {
            get { return location.Substring(location.LastIndexOf('/') + 1); }
        }

        public string SchemaClassName
        {
            get { Bind(); return schemaClassName; }
        }

        public PropertyCollection Properties
        {
            get { Bind(); return properties; }
        }

        public Entries Children
        {
            get { Bind(); return new Entries(this); }
        }

        public static bool Exists(string path)
        {
            return Find(Load(), new DirectoryEntry(path).location) != null;
        }

        public void CommitChanges()
        {
            Bind();
            XmlDocument doc = Load();
            XmlElement old = Find(doc, location);
            XmlElement element = doc.CreateElement(schemaClassName);
            element.SetAttribute("Location", location);
            foreach (KeyValuePair<string, PropertyValueCollection> property in properties.Values)
            {
                if (property.Value.Count > 0)
                    element.SetAttribute(property.Key, string.Join("\n", property.Value.Cast<object>().Select(v => Convert.ToString(v))));
            }
            if (old != null)
                doc.DocumentElement.ReplaceChild(element, old);
            else
                doc.DocumentElement.AppendChild(element);
            Save(doc);
        }

        /// <summary>"Start" starts a web server, "AppCreate" makes a directory an application.</summary>
        public object Invoke(string methodName, params object[] args)
        {
            Bind();
            switch (methodName)
            {
                case "Start":
                    properties["ServerState"].Value = 2;
                    break;
                case "AppCreate":
                    properties["AppRoot"].Value = location;
                    properties["AppIsolated"].Value = args.Length > 0 && (bool)args[0] ? 0 : 1;
                    break;
                default:
                    throw new COMException("Unknown name: " + methodName);
            }
            CommitChanges();
            return null;
        }

        /// <summary>"Status" is the server state: 2 running, 4 stopped.</summary>
        public object InvokeGet(string propertyName)
        {
            if (propertyName != "Status")
                throw new COMException("Unknown name: " + propertyName);
            return Convert.ToInt32(Properties["ServerState"].Value ?? 4);
        }

        public void Close()
        {
        }

        public void Dispose()
        {
        }

        // Reads the key from the metabase once; an entry made by Children.Add is bound already.
        void Bind()
        {
            if (properties != null)
                return;
            XmlElement element = Find(Load(), location);
            if (element == null)
                throw new COMException("The system cannot find the path specified: " + location);
            schemaClassName = element.Name;
            properties = new PropertyCollection();
            foreach (XmlAttribute attribute in element.Attributes)
            {
                if (attribute.Name != "Location")
                    properties[attribute.Name].AddRange(attribute.Value.Split('\n'));
            }
        }

        static XmlDocument Load()
        {
            var doc = new XmlDocument();
            doc.Load(MetabaseFile);
            return doc;
        }

        static void Save(XmlDocument doc)
        {
            using (var writer = XmlWriter.Create(MetabaseFile, new XmlWriterSettings { Indent = true, Encoding = new UTF8Encoding(false) }))
                doc.Save(writer);
        }

        static XmlElement Find(XmlDocument doc, string location)
        {
            return doc.DocumentElement.ChildNodes.OfType<XmlElement>()
                .FirstOrDefault(e => string.Equals(e.GetAttribute("Location"), location, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>The keys directly below an entry.</summary>
        public class Entries : IEnumerable
        {
            readonly DirectoryEntry parent;

            internal Entries(DirectoryEntry parent)
            {
                this.parent = parent;
            }

            public IEnumerator GetEnumerator()
            {
                return ChildElements(Load())
                    .Select(e => new DirectoryEntry(e.GetAttribute("Location"), null))
                    .ToList().GetEnumerator();
            }

            public DirectoryEntry Find(string name, string schemaClassName)
            {
                var entry = new DirectoryEntry(parent.location + "/" + name, null);
                if (!string.Equals(entry.SchemaClassName, schemaClassName, StringComparison.OrdinalIgnoreCase))
                    throw new COMException("The system cannot find the path specified: " + entry.location);
                return entry;
            }

            /// <summary>The new entry is written by its CommitChanges.</summary>
            public DirectoryEntry Add(string name, string schemaClassName)
            {
                return new DirectoryEntry(parent.location + "/" + name, schemaClassName);
            }

            /// <summary>Deletes the entry and the keys below it at once.</summary>
            public void Remove(DirectoryEntry entry)
            {
                XmlDocument doc = Load();
                foreach (XmlElement element in doc.DocumentElement.ChildNodes.OfType<XmlElement>().ToList())
                {
                    string location = element.GetAttribute("Location");
                    if (string.Equals(location, entry.location, StringComparison.OrdinalIgnoreCase)
                        || location.StartsWith(entry.location + "/", StringComparison.OrdinalIgnoreCase))
                        doc.DocumentElement.RemoveChild(element);
                }
                Save(doc);
            }

            IEnumerable<XmlElement> ChildElements(XmlDocument doc)
            {
                return doc.DocumentElement.ChildNodes.OfType<XmlElement>().Where(e =>
                {
                    string location = e.GetAttribute("Location");
                    return location.StartsWith(parent.location + "/", StringComparison.OrdinalIgnoreCase)
                        && location.IndexOf('/', parent.location.Length + 1) < 0;
                });
            }
        }
    }

    /// <summary>The properties of a metabase key, by name (any case); a missing one is empty.</summary>
    public class PropertyCollection
    {
        internal readonly Dictionary<string, PropertyValueCollection> Values =
            new Dictionary<string, PropertyValueCollection>(StringComparer.OrdinalIgnoreCase);

        public PropertyValueCollection this[string name]
        {
            get
            {
                PropertyValueCollection values;
                if (!Values.TryGetValue(name, out values))
                    Values[name] = values = new PropertyValueCollection();
                return values;
            }
        }
    }

    /// <summary>The values of one property; Value is the single value, an array of several, or null.</summary>
    public class PropertyValueCollection : CollectionBase
    {
        public object Value
        {
            get { return Count == 0 ? null : Count == 1 ? List[0] : InnerList.ToArray(); }
            set
            {
                Clear();
                if (value != null)
                    List.Add(value);
            }
        }

        public object this[int index]
        {
            get { return List[index]; }
            set
            {
                if (index == Count)
                    List.Add(value);
                else
                    List[index] = value;
            }
        }

        public void Insert(int index, object value)
        {
            List.Insert(index, value);
        }

        internal void AddRange(IEnumerable<string> values)
        {
            foreach (string value in values)
                List.Add(value);
        }
    }
}
