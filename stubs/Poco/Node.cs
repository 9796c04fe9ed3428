// Stands in for the DOM node classes of the Poco C++ XML library (Poco::XML::Node and the node
// kinds DOMWriter in 002 takes), which no package serves for .NET. Only what DOMWriter uses is
// here: each node wraps a System.Xml node and is walked through the DOM members DOMWriter calls.
using System.Xml;

namespace Poco.XML
{
    public class Node
    {
        public const ushort ELEMENT_NODE = 1;
        public const ushort TEXT_NODE = 3;
        public const ushort CDATA_SECTION_NODE = 4;
        public const ushort ENTITY_NODE = 6;
        public const ushort PROCESSING_INSTRUCTION_NODE = 7;
        public const ushort COMMENT_NODE = 8;
        public const ushort DOCUMENT_NODE = 9;

        private readonly XmlNode m_node;

        protected Node(XmlNode node)
        {
            m_node = node;
        }

        /// <summary>
        /// The node of the kind matching the System.Xml node, or null for null.
        /// </summary>
        public static Node of(XmlNode node)
        {
            if (node == null) return null;
            switch (node.NodeType)
            {
                case XmlNodeType.Text: return new Text(node);
                case XmlNodeType.CDATA: return new CDATASection(node);
                case XmlNodeType.Entity: return new Entity(node);
                case XmlNodeType.ProcessingInstruction: return new ProcessingInstruction(node);
                case XmlNodeType.Comment: return new Comment(node);
                default: return new Node(node);
            }
        }

        /// <summary>
        /// The DOM node type; System.Xml numbers its node types as the DOM does.
        /// </summary>
        public ushort nodeType()
        {
            return (ushort)m_node.NodeType;
        }

        public string nodeName()
        {
            return m_node.Name;
        }

        public string getNodeValue()
        {
            return m_node.Value;
        }

        public Node firstChild()
        {
            return of(m_node.FirstChild);
        }

        public Node nextSibling()
        {
            return of(m_node.NextSibling);
        }

        /// <summary>
        /// The attributes of an element; null for every other node, as in the DOM.
        /// </summary>
        public NamedNodeMap attributes()
        {
            return m_node.Attributes == null ? null : new NamedNodeMap(m_node.Attributes);
        }
    }

    public class NamedNodeMap
    {
        private readonly XmlNamedNodeMap m_map;

        internal NamedNodeMap(XmlNamedNodeMap map)
        {
            m_map = map;
        }

        public int length()
        {
            return m_map.Count;
        }

        public Node item(int index)
        {
            return Node.of(m_map.Item(index));
        }
    }

    public class Text : Node
    {
        internal Text(XmlNode node) : base(node)
        {
        }
    }

    public class CDATASection : Text
    {
        internal CDATASection(XmlNode node) : base(node)
        {
        }
    }

    public class Entity : Node
    {
        internal Entity(XmlNode node) : base(node)
        {
        }
    }

    public class ProcessingInstruction : Node
    {
        internal ProcessingInstruction(XmlNode node) : base(node)
        {
        }
    }

    public class Comment : Node
    {
        internal Comment(XmlNode node) : base(node)
        {
        }
    }
}
