/*
 * Builds and reads small XML structures with System.Xml: elements with optional text, key/value
 * lists stored as child elements with key and value attributes, and lookup or removal of the first
 * element matching a name and an optional attribute value. Spaces in element names become
 * underscores both when writing and when searching, so FindXmlNode finds elements by the same name
 * they were added under. The builders and the list parser catch every exception, write it to debug
 * output and return null, so callers must check for null. FindXmlNode and DeleteXmlElement let
 * exceptions reach the caller.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.VisualBasic;

namespace FENDAVAN.Support
{
    public static class xmlHelper
    {

        public static Dictionary<string, string> ParseXmlKeyValueList(System.Xml.XmlNode node)
        {

            try
            {

                Dictionary<string, string> l = new Dictionary<string, string>();

                // Child element names are not checked, so any child element with both attributes
                // is read as an entry.
                foreach (System.Xml.XmlNode n in node.ChildNodes)
                {
                    // A child without either attribute, or one with no attributes such as a text
                    // node, throws here, and the whole method then returns null instead of a
                    // partial dictionary.
                    string key = n.Attributes["key"].Value;
                    string value = n.Attributes["value"].Value;
                    // When a key repeats, the later value replaces the earlier one.
                    if (l.ContainsKey(key))
                        l[key] = value;
                    else l.Add(key, value);

                }

                return l;
            }
            catch (Exception ex)
            {

                System.Diagnostics.Debug.WriteLine("Execption in ParseXmlKeyValueList: " + ex.ToString());
                return null;
            }
        }
        public static System.Xml.XmlElement AddXmlKeyValueList(System.Xml.XmlDocument Doc, System.Xml.XmlNode parent, string Name,  Dictionary<string, string> List)
        {
            try
            {

                System.Xml.XmlElement element = Doc.CreateElement(Name.Replace(" ", "_"));
                parent.AppendChild(element);

                foreach (KeyValuePair<string, string> kv in List)
                {
                    System.Xml.XmlElement item = Doc.CreateElement("item");
                    element.AppendChild(item);
                    System.Xml.XmlAttribute a_key = Doc.CreateAttribute("key");
                    a_key.Value = kv.Key;
                    item.Attributes.Append(a_key);

                    System.Xml.XmlAttribute a_value = Doc.CreateAttribute("value");
                    a_value.Value = kv.Value;
                    item.Attributes.Append(a_value);

                }
                

                return element;
            }
            catch (Exception ex)
            {

                System.Diagnostics.Debug.WriteLine("Execption in AddXmlKeyValueList: " + ex.ToString());
                return null;
            }
        }

        public static System.Xml.XmlElement AddXmlElement(System.Xml.XmlDocument Doc, System.Xml.XmlNode Parent, string Name, string Text)
        {

            try
            {
                System.Xml.XmlElement tempElement = Doc.CreateElement(Name.Replace(" ", "_"));
                Parent.AppendChild(tempElement);

                // A null Text leaves the element empty, while an empty string still adds an empty
                // text node.
                if (Text != null)
                {
                    System.Xml.XmlText tempText = Doc.CreateTextNode(Text);
                    tempElement.AppendChild(tempText);
                }

                return tempElement;
            }
            catch (Exception ex)
            {

                System.Diagnostics.Debug.WriteLine(ex.Message);
                return null;
            }
        }

        public static System.Xml.XmlNode FindXmlNode(System.Xml.XmlNode node, string Name, string AttribName, string AttribValue)
        {
            string Query;
            // A query that starts with "//" searches the whole document that holds node, not only
            // its descendants.
            Query = "//" + Name.Replace(" ", "_");
            // Example: Name "My Item", AttribName "id", AttribValue "a" gives //My_Item[@id='a'].
            if (AttribName.CompareTo("") != 0) Query = Query + "[@" + AttribName + "=" + XPathLiteral(AttribValue) + "]";
            return node.SelectSingleNode(Query);
        }

        private static string XPathLiteral(string value)
        {
            if (value == null) value = "";
            if (!value.Contains("'")) return "'" + value + "'";
            if (!value.Contains("\"")) return "\"" + value + "\"";
            // XPath 1.0 strings cannot escape quotes, so the value is split at each apostrophe.
            // Example: it's "x" becomes concat('it',"'",'s "x"').
            return "concat('" + value.Replace("'", "',\"'\",'") + "')";
        }

        public static void DeleteXmlElement(System.Xml.XmlDocument doc, string Name, string AttribName, string AttribValue)
        {
            System.Xml.XmlNode node = FindXmlNode(doc.DocumentElement, Name, AttribName, AttribValue);

            if (node != null)
            {
                // Removes the node's attributes and children, then detaches the node itself from
                // its parent.
                node.RemoveAll();
                System.Xml.XmlNode parent = node.ParentNode;

                parent.RemoveChild(node);
            }

        }



    }
}
