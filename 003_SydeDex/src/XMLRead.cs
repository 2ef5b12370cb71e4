/*
 * Reads an XML settings file whose root element is "item", copying the text of known child
 * elements into static fields and building a SQL connection string from the server, database, user
 * and password entries. writeXML reloads the same file, writes the static field values back into
 * the matching child elements and saves it. The fields are static, so values read through one
 * instance are what any instance writes. Unless other code assigns them first, the fields still
 * hold their empty initial values when written.
 */
using System.Xml;

namespace SydeDex
{
    public class XMLRead
    {
        /// <summary>
        /// Built by appending parts in the order the elements appear. An "SName" element restarts
        /// it, so SName "s1" then DBName "d1" gives "server=s1;database=d1;", but a DBName before
        /// SName is dropped.
        /// </summary>
        public static string SQLconn_str = "";
        /// <summary>
        /// 登入用戶名
        /// </summary>
        public static string username = "";
        /// <summary>
        /// 登入用戶密碼
        /// </summary>
        public static string uPwd = "";
        /// <summary>
        /// sql服務器名稱
        /// </summary>
        public static string server = "";
        /// <summary>
        /// sql數據庫名稱
        /// </summary>
        public static string database = "";
        /// <summary>
        /// sql用戶名稱
        /// </summary>
        public static string Suid = "";
        /// <summary>
        /// sql用戶密碼
        /// </summary>
        public static string Spwd = "";
        /// <summary>
        /// 是否記住密碼
        /// </summary>
        public static string isRemember = "";

        /// <summary>
        /// One document per instance, shared by both methods; each Load replaces its previous
        /// content.
        /// </summary>
        XmlDocument xmlDoc = new XmlDocument();

        /// <summary>
        /// 讀取XMLFile
        /// </summary>
        /// <param name="xmldocname">XMLFile的文件名</param>
        public void xmlWAndR(string xmldocname)
        {
            xmlDoc.Load(xmldocname);

            // If no root element named "item" exists, root is null and the next line throws.
            XmlNode root = xmlDoc.SelectSingleNode("item");
            XmlNodeList nodes = root.ChildNodes;

            foreach (XmlNode node in nodes)
            {
                // Children with empty text are skipped, so the matching field keeps whatever value
                // it held before.
                if (node.InnerText != "" && node.InnerText != null)
                {
                    switch (node.Name)
                    {
                        case "isRemember":
                            isRemember = node.InnerText;
                            break;
                        case "SName":
                            server = node.InnerText;
                            // Assignment rather than append, so any earlier connection-string
                            // parts are discarded here.
                            SQLconn_str = "server=" + node.InnerText + ";";
                            break;
                        case "DBName":
                            database = node.InnerText;
                            SQLconn_str = SQLconn_str + "database=" + node.InnerText + ";";
                            break;
                        case "DBUser":
                            Suid = node.InnerText;
                            SQLconn_str = SQLconn_str + "uid=" + node.InnerText + ";";
                            break;
                        case "DBPass":
                            Spwd = node.InnerText;
                            SQLconn_str = SQLconn_str + "pwd=" + node.InnerText + ";";
                            break;
                        case "username":
                            username = node.InnerText;
                            break;
                        case "uPwd":
                            uPwd = node.InnerText;
                            break;
                        default:
                            break;
                    }//end switch

                }//end if
            }//end foreach

        }//end function xmlWAndR

        /// <summary>
        /// 寫xmlFile用方法
        /// </summary>
        /// <param name="xmldocname"></param>
        public void writeXML(string xmldocname)
        {
            xmlDoc.Load(xmldocname);

            XmlNode root = xmlDoc.SelectSingleNode("item");
            XmlNodeList nodes = root.ChildNodes;
           
            foreach (XmlNode node in nodes)
            {
                // The cast requires every child of "item" to be an element; a comment or text node
                // throws InvalidCastException.
                XmlElement xe = (XmlElement)node;
                switch (node.Name)
                {
                    case "isRemember":
                        xe.InnerText = isRemember;
                        break;
                    case "SName":
                        xe.InnerText = server;
                        break;
                    case "DBName":
                        xe.InnerText = database;
                        break;
                    case "DBUser":
                        node.InnerText = Suid;
                        break;
                    case "DBPass":
                        node.InnerText = Spwd;
                        break;
                    case "username":
                        node.InnerText = username;
                        break;
                    case "uPwd":
                        // The stored password is kept only when isRemember is exactly "true"
                        // (case-sensitive); any other value clears the element.
                        if (isRemember == "true")
                        {
                            node.InnerText = uPwd;
                        }
                        else
                        {
                            node.InnerText = "";
                        }
                        break;
                    default:
                        break;
                }
                
            }
            // Overwrites the file it loaded; child elements with other names keep their existing
            // text.
            xmlDoc.Save(xmldocname);

        }//end function
    }//end class
}//end namespace
