/*
 * Provides shared XmlSerializer plumbing for MDF 4 XML comments. Derived classes serialize
 * themselves with the MDF 4 namespace as the default namespace and without an XML declaration.
 * They parse text back through IgnoreNSXmlTextReader.
 */
namespace bravelia.MDF.V4 {

    using System.Xml.Serialization;
    using System.IO;
    using bravelia.Helpers;
    using System.Text;
    using System.Xml;

    public abstract class XmlBase {

        #region members
        public const string MDF_NS = "http://www.asam.net/mdf/v4";
        /// <summary>
        /// Maps the empty prefix to MDF_NS, so elements are written without a prefix.
        /// </summary>
        static readonly XmlSerializerNamespaces _ns;
        #endregion
        #region ctor

        static XmlBase() {
            _ns = new XmlSerializerNamespaces();
            _ns.Add(string.Empty, MDF_NS);
        }

        #endregion

        #region methods

        /// <summary>
        /// Any parse error or type mismatch is swallowed and gives null, so callers must check the
        /// result.
        /// </summary>
        private protected static TComment deserialize<TComment>(XmlSerializer ser, string xml)
            where TComment : CommentBase {
            TComment t;
            try {
                using (StringReader stringReader = new StringReader(xml))
                using (IgnoreNSXmlTextReader xmlReader = new IgnoreNSXmlTextReader(stringReader)) {
                    t = (TComment)ser.Deserialize(xmlReader);
                }
            }
            catch {
                t = null;
            }

            return t;
        }

        protected internal abstract string serialize();

        protected internal string serialize(XmlSerializer serializer) {
            StringBuilder output = new StringBuilder();
            using (XmlWriter writer = XmlWriter.Create(output, new XmlWriterSettings { OmitXmlDeclaration = true })) {
                serializer.Serialize(writer, this, _ns);
            }
            return output.ToString();
        }

        #endregion

    }
}
