using System.Xml;
using System.Xml.XPath;

namespace XPathPlus
{
    /// <summary>
    /// An XPathNavigator that can create the path it selects.
    /// </summary>
    public class XPathNavigatorPlus
    {
        private readonly XPathNavigator _navigator;

        public XPathNavigatorPlus(XPathNavigator navigator) { _navigator = navigator; }

        /// <summary>
        /// The node at a path of element names ("a/b/c"); with createMissing the missing elements
        /// are appended, otherwise a missing node gives null.
        /// </summary>
        public XPathNavigator SelectSingleNode(string xpath, bool createMissing)
        {
            XPathNavigator node = _navigator == null ? null : _navigator.SelectSingleNode(xpath);
            if (node != null || !createMissing)
                return node;
            XPathNavigator current = _navigator.Clone();
            foreach (string name in xpath.Split('/'))
            {
                XPathNavigator child = current.SelectSingleNode(name);
                if (child == null)
                {
                    current.AppendChildElement(null, name, null, null);
                    child = current.SelectSingleNode(name);
                }
                current = child;
            }
            return current;
        }
    }

    public static class XPathNavigatorPlusExtensions
    {
        /// <summary>
        /// The node's text, or the default when there is no node.
        /// </summary>
        public static string StringValue(this XPathNavigator node, string defaultValue)
        {
            return node == null ? defaultValue : node.Value;
        }
    }
}
