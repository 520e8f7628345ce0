/*
 * Stores string settings as element text in one XML file under a "settings" root, where a
 * slash-separated key names the element path. Each call reloads the file from disk, so nothing is
 * cached between reads and writes.
 */
using System.IO;
using System.Xml;

namespace XMLSettings
{
	/// <summary>
	/// Settings kept in a small XML file; a key such as "xmllocation/path" is the element path
	/// under the root element.
	/// </summary>
	public class Settings
	{
		private const string ROOT = "settings";
		private readonly string strFile;

		public Settings(string strFileName)
		{
			strFile = strFileName;
		}

		public string GetSetting(string strKey, string strDefault)
		{
			// A missing file or element gives strDefault, but an element that exists and is empty
			// gives an empty string.
			if (!File.Exists(strFile)) return strDefault;
			XmlDocument doc = new XmlDocument();
			doc.Load(strFile);
			XmlNode node = doc.SelectSingleNode(ROOT + "/" + strKey);
			return node == null ? strDefault : node.InnerText;
		}

		public void PutSetting(string strKey, string strValue)
		{
			XmlDocument doc = new XmlDocument();
			if (File.Exists(strFile))
				doc.Load(strFile);
			else
				doc.AppendChild(doc.CreateElement(ROOT));
			XmlNode node = doc.DocumentElement;
			// Walks the key one name at a time and reuses existing elements, so "a/b" adds only
			// the parts that are missing.
			foreach (string strName in strKey.Split('/'))
			{
				XmlNode child = node.SelectSingleNode(strName);
				if (child == null) child = node.AppendChild(doc.CreateElement(strName));
				node = child;
			}
			node.InnerText = strValue;
			Directory.CreateDirectory(Path.GetDirectoryName(strFile));
			doc.Save(strFile);
		}
	}
}
