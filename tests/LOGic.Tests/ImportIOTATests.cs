/*
 * Tests ImportIOTA.Import, which turns a group list XML string into a flat XML document of Group
 * elements. A normal group and a deleted group with a comment and an excluded island are parsed
 * back with XmlDocument, and their fields are checked.
 */
using System.Xml;
using LANNONOR.LOGic;
using Xunit;

namespace LOGic.Tests
{
    public class ImportIOTATests
    {
        [Fact]
        public void GroupListBecomesFlatList()
        {
            string xml = "<iota><groupInfo><grpRef>EU-005</grpRef><grpName>Great Britain</grpName><prefixes>G;M</prefixes><dxcc id='223'/>" +
                "<grpContent><island>Great Britain</island><island>Wight</island></grpContent><grpExcludes/></groupInfo>" +
                "<groupInfo><grpRef>AF-999</grpRef><grpName>Rock</grpName><prefixes>various</prefixes><status>deleted</status><grpComment>gone</grpComment>" +
                "<dxcc id='0'/><grpContent/><grpExcludes><island>x</island></grpExcludes></groupInfo></iota>";
            var doc = new XmlDocument();
            doc.LoadXml(new ImportIOTA().Import(xml));
            XmlNodeList g = doc.SelectNodes("/Groups/Group");
            Assert.Equal(2, g.Count);
            Assert.Equal("EU-005", g[0]["value"].InnerText);
            Assert.Equal("GREAT BRITAIN G ", g[0]["Descr"].InnerText);
            // Island names are upper-cased and joined with ", ".
            Assert.Equal("GREAT BRITAIN, WIGHT", g[0]["Comment"].InnerText);
            Assert.Equal("false", g[0]["Deleted"].InnerText);
            // The dxcc id attribute becomes Misc.
            Assert.Equal("223", g[0]["Misc"].InnerText);
            // For this group "various" becomes "VARIOUS PREFIXES" and the comment is added in
            // parentheses, all upper case.
            Assert.Equal("ROCK VARIOUS PREFIXES  (GONE)", g[1]["Descr"].InnerText);
            Assert.Equal("X", g[1]["Excludes"].InnerText);
            // Status "deleted" gives true; a group with no status gives false.
            Assert.Equal("true", g[1]["Deleted"].InnerText);
        }
    }
}
