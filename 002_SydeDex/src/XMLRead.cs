/*
 * Loads connection and login settings from an XML file with an item root into public static
 * fields, and writes those fields back into the same file. xmlWAndR fills the statics by element
 * name and builds SQLconn_str. Other code can then read or change the statics, and writeXML saves
 * them. Because the fields are static, every caller shares one set of settings.
 */
using System.Xml;

namespace SydeDex
{
    public class XMLRead
    {
        /// <summary>
        /// With XmlResolver set to null, loading does not resolve external resources such as a
        /// referenced DTD.
        /// </summary>
        XmlDocument xmlDoc = new XmlDocument { XmlResolver = null };

        public static string SQLconn_str = "";
        public static string username = "";
        public static string uPwd = "";
        public static string server="";
        public static string database="";
        public static string Suid="";
        public static string Spwd = "";
        public static string isRemember = "";
            
        public void xmlWAndR(string xmldocname)
        {
            xmlDoc.Load(xmldocname);
            // The root element must be named item. Otherwise SelectSingleNode returns null and the
            // next line throws NullReferenceException.
            XmlNode xn = xmlDoc.SelectSingleNode("item");
            XmlNodeList xnl = xn.ChildNodes;
            foreach (XmlNode xn1 in xnl)
            {
                // Empty elements are skipped, so the matching static keeps its earlier value and
                // SQLconn_str gets no part for that element.
                if (xn1.InnerText != "" && xn1.InnerText != null)
                {
                    switch (xn1.Name)
                    {
                        case "isRemember":
                            isRemember = xn1.InnerText;
                            break;
                        case "SName":
                            server = xn1.InnerText;
                            // SName resets SQLconn_str, while the other cases append to it, so
                            // SName must come before DBName, DBUser and DBPass in the file. If the
                            // file listed DBName and then SName, only "server=...;" would remain.
                            SQLconn_str = "server=" + xn1.InnerText + ";";
                            break;
                        case "DBName":
                            database = xn1.InnerText;
                            SQLconn_str += "database=" + xn1.InnerText + ";";
                            break;
                        case "DBUser":
                            Suid = xn1.InnerText;
                            SQLconn_str += "uid=" + xn1.InnerText + ";";
                            break;
                        case "DBPass":
                            Spwd = xn1.InnerText;
                            SQLconn_str += "pwd=" + xn1.InnerText + ";";
                            break;
                        case "username":
                            username = xn1.InnerText;
                            break;
                        case "uPwd":
                            uPwd = xn1.InnerText;
                            break;
                        default:
                            break;
                    }
                }
            }
        }
        
        public void writeXML(string xmldocname)
        {
            xmlDoc.Load(xmldocname);
            XmlNode xn = xmlDoc.SelectSingleNode("item");
            XmlNodeList xnl = xn.ChildNodes;
            foreach (XmlNode xn1 in xnl)
            {
                // Every child of item must be an element, because a comment or text node here
                // fails the cast.
                XmlElement xe = (XmlElement)xn1;
                switch (xn1.Name)
                {
                    case "isRemember":
                        xe.InnerText = XMLRead.isRemember;
                        break;
                    case "SName":
                        xe.InnerText = XMLRead.server;
                        break;
                    case "DBName":
                        xe.InnerText = XMLRead.database;
                        break;
                    case "DBUser":
                        xn1.InnerText = XMLRead.Suid;
                        break;
                    case "DBPass":
                        xn1.InnerText = XMLRead.Spwd;
                        break;
                    case "username":
                        xn1.InnerText = XMLRead.username;
                        break;
                    case "uPwd":
                        // The password is written only when isRemember is exactly "true", compared
                        // case-sensitively. Any other value, "True" included, empties the element.
                        if (isRemember == "true")
                        {
                            xn1.InnerText = XMLRead.uPwd;
                        }
                        else
                        {
                            xn1.InnerText = "";
                        }
                        
                        break;
                    default:
                        break;
                }
            }
            // Save overwrites the file that was loaded, and elements with names not handled above
            // keep their loaded text.
            xmlDoc.Save(xmldocname);
        }
    }
}
