/*
 * Keeps one XML settings file in memory, loading it in the constructor and writing the whole
 * document back to the same path after each change. Values are addressed by a parent element name,
 * matched anywhere in the document, and by a child element name beneath it. checkExist adds a
 * missing parent under the SystemSet root, or a missing child under an existing parent, and saves
 * only when it added something; it never changes a child that already exists.
 */
using System;
using System.Xml;
using System.Windows.Forms;
namespace DentalLibrary.current
{
    public class ConfigXml
    {
        XmlDocument mXmlDoc = new XmlDocument();    //实例化XML文档
        String xmlFile = ""; //XML文件路径

        //更新&创建Xml文件节点
        public void checkExist(String BaseNodeName, String NodeName, String NodeValue)
        {
            XmlNodeList objtype = mXmlDoc.SelectSingleNode("SystemSet").ChildNodes;
            bool notExsit = true;
            bool NodeNotExsit = true;
            // Only the first SystemSet child named BaseNodeName is inspected, because of the
            // break. For checkExist("Print", "Font", "Arial"): with no Print element it creates
            // Print/Font=Arial; with Print but no Font it appends Font; with both present it saves
            // nothing and keeps the old value.
            foreach (XmlNode nodeExist in objtype)
                if (nodeExist.Name == BaseNodeName)
                {
                    foreach (XmlNode nodeExist2 in nodeExist.ChildNodes)
                        if (nodeExist2.Name == NodeName)
                        {
                            NodeNotExsit = false;
                            break;
                        }
                    notExsit = false;
                    break;
                }
            if (notExsit)
            {
                XmlNode root = mXmlDoc.SelectSingleNode("SystemSet");
                XmlElement objtype2 = mXmlDoc.CreateElement(BaseNodeName);
                XmlElement objtype3 = mXmlDoc.CreateElement(NodeName);
                objtype3.InnerText = NodeValue;
                objtype2.AppendChild(objtype3);
                root.AppendChild(objtype2);
            }
            else if (NodeNotExsit)
            {
                // This appends the new child to every SystemSet child named BaseNodeName, not only
                // the one checked above.
                foreach (XmlNode node in objtype)
                    if (node.Name == BaseNodeName)
                    {
                        XmlElement objtype3 = mXmlDoc.CreateElement(NodeName);
                        objtype3.InnerText = NodeValue;
                        node.AppendChild(objtype3);
                    }
            }
            if (notExsit || NodeNotExsit)
                mXmlDoc.Save(xmlFile);
        }        

        public ConfigXml(String file)
        {
            xmlFile = file;
            // With no resolver set, Load does not fetch external resources such as a referenced
            // DTD.
            mXmlDoc.XmlResolver = null;
            mXmlDoc.Load(xmlFile);
        }

        public String getXmlElement(String node, String element)//获取需要的节点和目标
        {
            try
            {
                // A missing node or element causes a null dereference inside the try, so the
                // exception is handed on and "" is returned if the helper returns.
                XmlNode objNode = mXmlDoc.SelectSingleNode("//" + node); 
                XmlNode objElement = objNode.SelectSingleNode(element); 
                return objElement.InnerText.ToString();
            }
            catch (Exception e)
            {
                currentException.CurrentException.throwCurrentException(e);//抛出异常
                return "";
            }
        }


        public bool saveXmlElement(String node, String element, String val)//根据节点和目标查找元素并改变内容
        {
            try
            {
                XmlNode objNode = mXmlDoc.SelectSingleNode("//" + node);
                XmlNode objElement = objNode.SelectSingleNode(element); 
                objElement.InnerText = val;
                // Each successful change rewrites the whole file at once; if the node is not
                // found, the method returns false without saving.
                mXmlDoc.Save(xmlFile);
                return true;
            }
            catch (Exception e)
            {
                currentException.CurrentException.throwCurrentException(e);
                return false;
            }
        }        
    }
}
