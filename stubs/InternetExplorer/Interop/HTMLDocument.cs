// Stand-in for Internet Explorer's document object model (mshtml), which does not exist here: the
// page is parsed by HtmlAgilityPack, and setAttribute, click and checked change or record on that
// DOM.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using HtmlAgilityPack;

namespace mshtml
{
    public interface IHTMLElement
    {
        string id { get; }
        string tagName { get; }
        string className { get; }
        string innerText { get; set; }
        object getAttribute(string strAttributeName, int lFlags = 0);
        void setAttribute(string strAttributeName, object AttributeValue, int lFlags = 1);
        void click();
    }

    public interface HTMLInputElement : IHTMLElement
    {
        bool @checked { get; set; }
    }

    public interface IHTMLElementCollection : IEnumerable
    {
        int length { get; }

        /// <summary>
        /// A name (an id or a name attribute) with an optional index among the matches, or an
        /// index alone, given first or second.
        /// </summary>
        IHTMLElement item(object name, object index);
    }

    public class HTMLDocument
    {
        private readonly HtmlDocument _document = new HtmlDocument();
        private readonly Dictionary<HtmlNode, Element> _elements = new Dictionary<HtmlNode, Element>();

        public HTMLDocument(string html, string url)
        {
            _document.LoadHtml(html);
            this.url = url;
        }

        public string url { get; }

        /// <summary>
        /// What was clicked, in order, as "tag#id" or "tag[name]".
        /// </summary>
        public List<string> Clicks { get; } = new List<string>();

        public IHTMLElementCollection all => Collect(n => true);

        public IHTMLElement getElementById(string elementId)
        {
            return Collect(n => n.Id == elementId).item(0, Type.Missing);
        }

        public IHTMLElementCollection getElementsByName(string name)
        {
            return Collect(n => n.GetAttributeValue("name", null) == name);
        }

        public IHTMLElementCollection getElementsByTagName(string tagName)
        {
            return Collect(n => string.Equals(n.Name, tagName, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// The page's input, select and textarea elements as "name=value" lines, checked boxes
        /// marked.
        /// </summary>
        public IEnumerable<string> FormFields()
        {
            return _document.DocumentNode.Descendants().Where(n => n.Name == "input" || n.Name == "textarea" || n.Name == "select")
                .Select(n => $"{n.GetAttributeValue("name", n.Id)}={n.GetAttributeValue("value", n.InnerText)}"
                             + (n.Attributes["checked"] != null ? " [checked]" : string.Empty));
        }

        private IHTMLElementCollection Collect(Func<HtmlNode, bool> predicate)
        {
            return new ElementCollection(_document.DocumentNode.Descendants().Where(n => n.NodeType == HtmlNodeType.Element && predicate(n)).Select(Wrap).ToList());
        }

        private IHTMLElement Wrap(HtmlNode node)
        {
            if (!_elements.TryGetValue(node, out var element))
            {
                element = node.Name == "input" ? new InputElement(this, node) : new Element(this, node);
                _elements[node] = element;
            }
            return element;
        }

        private class ElementCollection : IHTMLElementCollection
        {
            private readonly List<IHTMLElement> _elements;

            public ElementCollection(List<IHTMLElement> elements)
            {
                _elements = elements;
            }

            public int length => _elements.Count;

            public IHTMLElement item(object name, object index)
            {
                var matches = _elements;
                if (name is string text)
                {
                    matches = _elements.Where(e => e.id == text || (e.getAttribute("name") as string) == text).ToList();
                }
                var position = name is int first ? first : index is int second ? second : 0;
                return position >= 0 && position < matches.Count ? matches[position] : null;
            }

            public IEnumerator GetEnumerator()
            {
                return _elements.GetEnumerator();
            }
        }

        private class Element : IHTMLElement
        {
            private readonly HTMLDocument _owner;

            public Element(HTMLDocument owner, HtmlNode node)
            {
                _owner = owner;
                Node = node;
            }

            protected HtmlNode Node { get; }

            public string id => Node.Id;

            public string tagName => Node.Name.ToUpperInvariant();

            public string className => Node.GetAttributeValue("class", null);

            public string innerText
            {
                get => Node.InnerText;
                set => Node.InnerHtml = HtmlDocument.HtmlEncode(value);
            }

            public virtual object getAttribute(string strAttributeName, int lFlags = 0)
            {
                return Node.GetAttributeValue(strAttributeName, null);
            }

            public void setAttribute(string strAttributeName, object AttributeValue, int lFlags = 1)
            {
                Node.SetAttributeValue(strAttributeName, Convert.ToString(AttributeValue));
            }

            public void click()
            {
                _owner.Clicks.Add(Node.Name + (string.IsNullOrEmpty(Node.Id) ? $"[{Node.GetAttributeValue("name", Node.GetAttributeValue("value", string.Empty))}]" : "#" + Node.Id));
            }
        }

        private class InputElement : Element, HTMLInputElement
        {
            public InputElement(HTMLDocument owner, HtmlNode node) : base(owner, node)
            {
            }

            /// <summary>
            /// As in Internet Explorer, an input's type and value read as their defaults when the
            /// page leaves them out.
            /// </summary>
            public override object getAttribute(string strAttributeName, int lFlags = 0)
            {
                var defaultValue = strAttributeName == "type" ? "text" : strAttributeName == "value" ? string.Empty : null;
                return Node.GetAttributeValue(strAttributeName, defaultValue);
            }

            public bool @checked
            {
                get => Node.Attributes["checked"] != null;
                set
                {
                    if (value)
                    {
                        Node.SetAttributeValue("checked", "checked");
                    }
                    else
                    {
                        Node.Attributes.Remove("checked");
                    }
                }
            }
        }
    }
}
