using System;
using System.Xml;

namespace DentalLibrary.xmlfile
{
    /// <summary>
    /// Reads values from a settings file such as set.xml.
    /// </summary>
    public class SaveXmlFile
    {
        public string FileName;

        public SaveXmlFile(string fileName)
        {
            FileName = fileName;
        }

        /// <summary>
        /// The text of element under the first node of that name; "" when either is missing.
        /// </summary>
        public string ReadXmlNodeValue(string node, string element)
        {
            XmlDocument doc = new XmlDocument();
            doc.XmlResolver = null;
            doc.Load(FileName);
            XmlNode objNode = doc.SelectSingleNode("//" + node);
            XmlNode objElement = objNode == null ? null : objNode.SelectSingleNode(element);
            return objElement == null ? "" : objElement.InnerText;
        }
    }
}
