using System.Collections.Generic;
using System.Linq;
using mshtml;

namespace CalmeMex.Desktop.BHO
{
    public static class ElementExtensions
    {
        public static IEnumerable<IHTMLElement> getElementsByClass(this HTMLDocument doc, string className)
        {
            // className holds the classes separated by spaces, so the name is matched as a whole
            // class, never as part of one. Example: "btn" matches "btn primary" but not "btn-x".
            return doc.all
                .Cast<IHTMLElement>()
                .Where(e => e.className != null && e.className.Split(new[] { " " }, System.StringSplitOptions.RemoveEmptyEntries)
                                                                    .Contains(className))
                .ToList();
        }

        /// <param name="doc">the html document object to retrieved this extension by</param>
        /// <param name="typeAndValue">mix of type and value of input that is seperated by "|" as where the first item describes its type and the second its value</param>
        public static IEnumerable<IHTMLElement> getInputsByTypeAndValue(this HTMLDocument doc, string typeAndValue)
        {
            string[] inputAttributes;
            var inputs = doc.getElementsByTagName("input");
            var elements = new List<IHTMLElement>();            
            if (typeAndValue.Contains("|"))
            {
                // Empty pieces are removed, so "|value" becomes one piece and is treated as a type
                // alone.
                inputAttributes = typeAndValue.Split(new [] {'|'}, System.StringSplitOptions.RemoveEmptyEntries);
            }
            else
            {
                inputAttributes = new string[]{typeAndValue};
            }

            // An input with no type or value attribute simply does not match; any other failure
            // here gives an empty list and not an exception.
            if (inputAttributes.Length == 2)
            {
                try
                {
                var matchingInputs = inputs.Cast<IHTMLElement>()
                                           .Where(input => Equals(input.getAttribute("type"), inputAttributes[0])
                                                        && Equals(input.getAttribute("value"), inputAttributes[1]));

                elements.AddRange(matchingInputs);
                
                }catch
                {
                
                }
            }
            else
            {
                // When the string is not exactly "type|value", only its first piece is used, and
                // it is compared with the type attribute alone.
                foreach (IHTMLElement input in inputs)
                {
                    if (Equals(input.getAttribute("type"), inputAttributes[0]))
                    {
                        elements.Add(input);
                    }
                }
            }
            return elements;
        }
    }
}
