using System;
using System.Xml;
using System.Runtime.InteropServices;

namespace LANNONOR.LOGic
{
    [Guid("68F1B86C-1F0D-4662-93ED-4160C770BE88")]
    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class ImportIOTA
    {
        public string Import(string myXML)
        {
            XmlDocument doc = new XmlDocument();
            // Clearing the resolver means DTDs or entities referenced by the input are not fetched
            // while loading.
            doc.XmlResolver = null;
            doc.LoadXml(myXML);
            XmlDocument destdoc = new XmlDocument();
            destdoc.CreateXmlDeclaration("1.0", "utf-8", null);
            XmlElement root = destdoc.CreateElement("Groups");
            // DocumentElement is still null here, so the declaration is appended and stays ahead
            // of the root added next.
            destdoc.InsertBefore(destdoc.CreateXmlDeclaration("1.0", "utf-8", null), destdoc.DocumentElement);
            destdoc.AppendChild(root);
                       
            // Matches groupInfo elements at any depth, in document order.
            XmlNodeList nodelist = doc.GetElementsByTagName("groupInfo");
            foreach (XmlNode node in nodelist)
            {
                // A missing status gives an empty string, so both Deleted and Unactivatd become
                // "false"; the value is uppercased so "deleted" also matches.
                string status = node["status"] == null ? "" : node["status"].InnerText.ToUpper();
            
                XmlElement group = destdoc.CreateElement("Group");
                destdoc.DocumentElement.AppendChild(group);

                XmlElement value = destdoc.CreateElement("value");
                // grpRef, prefixes, grpName, grpContent, grpExcludes and dxcc must exist, since
                // their lookups are used without a null check.
                value.InnerText = node["grpRef"].InnerText;
                group.AppendChild(value);

                XmlElement descr = destdoc.CreateElement("Descr");
                // Example: grpComment " north " becomes " (NORTH)".
                string myComment = node["grpComment"] == null ? "" : " (" + node["grpComment"].InnerText.Trim().ToUpper()+")";
                string myPrefix = node["prefixes"].InnerText.ToUpper();
                if (myPrefix == "VARIOUS") {
                    myPrefix = "VARIOUS PREFIXES";
                }
                // Keeps only the text before the first semicolon, so "K1;K2" gives "K1".
                if (myPrefix.IndexOf(";") >= 0)
                {
                    myPrefix = myPrefix.Substring(0, myPrefix.IndexOf(";"));
                }
                // Without a comment the text ends in a space, e.g. "NAME PFX ".
                descr.InnerText = node["grpName"].InnerText.ToUpper() + " " + myPrefix + " " + myComment.ToUpper();
                group.AppendChild(descr);

                XmlElement comment = destdoc.CreateElement("Comment");
                comment.InnerText = GetIslands(node["grpContent"]);
                group.AppendChild(comment);

                XmlElement excludes = destdoc.CreateElement("Excludes");
                excludes.InnerText = GetIslands(node["grpExcludes"]);
                group.AppendChild(excludes);

                XmlElement deleted = destdoc.CreateElement("Deleted");
                deleted.InnerText = status == "DELETED" ? "true" : "false";
                group.AppendChild(deleted);

                XmlElement unactivated = destdoc.CreateElement("Unactivatd");
                unactivated.InnerText = status == "UNACTIVATED" ? "true" : "false";
                group.AppendChild(unactivated);
                
                XmlElement field_name = destdoc.CreateElement("Field_name");
                field_name.InnerText = "IOTA";
                group.AppendChild(field_name);

                XmlElement misc = destdoc.CreateElement("Misc");
                // GetAttribute returns an empty string when dxcc has no id.
                misc.InnerText = node["dxcc"].GetAttribute("id");
                group.AppendChild(misc);
            
            }

            return destdoc.InnerXml;
        }

        /// <summary>
        /// Example: islands "a" and "b" build "a, b, ", lose the final ", " and return "A, B"; line
        /// breaks are removed.
        /// </summary>
        private static string GetIslands(XmlElement islandList) {
            string myIslands="";
            System.Xml.XmlNodeList Islands= islandList.GetElementsByTagName("island");
            if (Islands != null)
            {
                foreach (XmlElement island in Islands){
                    myIslands += island.InnerText +", ";
                }
            }
            if (!string.IsNullOrEmpty(myIslands))
            {
                myIslands = myIslands.Substring(0, myIslands.Length-2);
            }
            return myIslands.ToUpper().Replace("\n","");
        }
    }
}
