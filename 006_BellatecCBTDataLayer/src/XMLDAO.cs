/*
 * Reads and writes small XML files. It looks up a DVD volume label by serial-number prefix in an
 * index file, finds an executable path in an application XML file, and manages two key/value
 * settings files, CBT and STW, under the common application data folder. For each settings file,
 * every getter and updater first calls the matching Create method when the file is missing or the
 * Verify method when it exists. Only then does it read the file through a DataSet with
 * GetValueForKey or rewrite it through an XmlDocument. The class holds no instance state; only the
 * name constants and the fixed file paths are shared between methods.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using Bellatec.CBT.ExceptionManagement;
using System.Xml;
using Bellatec.CBT.Common;

namespace Bellatec.CBT.DataLayer
{
	/// <summary>
	/// Stateless reader and writer of XML files; each public method builds its own path, DataSet or
	/// XmlDocument on every call.
	/// </summary>
	internal class XMLDAO
	{
		//XML Constants
		private const string m_prefix = "prefix";
		/// <summary>
		/// Element and attribute names shared by the writers and readers. A settings file has the
		/// shape root element, then Setting children that each carry a key attribute and a value
		/// attribute.
		/// </summary>
		private const string m_Label = "Label";
		private const string m_launch = "launch";
		private const string m_exe = "exe";
		private const string m_Setting = "Setting";
		private const string m_key = "key";
		private const string m_value = "value";
		private const string m_CBTSettings = "CBTSettings";
		private const string m_STWSettings = "STWSettings";

		internal XMLDAO()
		{
		}

		#region LibVolum XML

		/// <summary>
		/// Returns the full path of the volume index file below the given application files folder,
		/// or throws when the file does not exist. Callers can therefore read the file without
		/// checking for it again.
		/// </summary>
		private string GetLibVolumXML(string strAppFilesPath)
		{
			// The folder is joined with a literal backslash, so a folder argument that already
			// ends in a backslash produces a doubled separator.
			string strXMLFile = strAppFilesPath + @"\Indexes\libvolum.xml";

			if (File.Exists(strXMLFile))
			{
				return strXMLFile;
			}
			else
			{
				throw new CBTMsgException("LibVolum XML file " + strXMLFile + " not found");
			}
		}

		/// <summary>
		/// Maps a serial-number prefix to the Label column of the first matching row in the volume
		/// index file. It throws CBTMsgException when the file or the row is missing.
		/// </summary>
		public string GetDVDVolumeLabel(string strAppFilesPath, string strSNPrefix)
		{
			string strVolumeLabel;
			string strXMLPath;
			DataSet dsLibVolum;
			DataTable dtLibVolum;
			DataRow[] drVolumeLabel;

			strXMLPath = GetLibVolumXML(strAppFilesPath);
			dsLibVolum = new DataSet();
			// ReadXml infers the tables and columns from the file itself, so the first table and
			// its prefix and Label columns come from the file's own element layout.
			dsLibVolum.ReadXml(strXMLPath);
			// Only the first inferred table is searched; any further tables in the file are
			// ignored.
			dtLibVolum = dsLibVolum.Tables[0];
			// Single quotes are doubled so a prefix containing ' stays inside the DataTable.Select
			// string literal. A null prefix becomes an empty string and matches only rows whose
			// prefix is empty.
			// A full serial number is looked up by its three-character prefix.
			strSNPrefix = strSNPrefix != null && strSNPrefix.Length > CBTConstants.SNPLength_WO_Range ? strSNPrefix.Substring(0, CBTConstants.SNPLength_WO_Range) : strSNPrefix;
			// Worked example: the prefix O'B becomes the filter text prefix = 'O''B', which Select
			// reads as the literal value O'B.
			drVolumeLabel = dtLibVolum.Select(" prefix = '" + (strSNPrefix ?? string.Empty).Replace("'", "''") + "'");
			// When several rows match, the first row in table order wins.
			if (drVolumeLabel.Length > 0)
			{
				// The direct cast to string throws if the Label cell holds DBNull rather than
				// text.
				strVolumeLabel = (string)drVolumeLabel[0][m_Label];
				return strVolumeLabel;
			}
			else
			{
				// The message shows the prefix after truncation, not the serial number the caller
				// passed in.
				throw new CBTMsgException("Required DVD Details for Serial No. Prefix " + strSNPrefix + " not found in " + strXMLPath);
			}
		}


		#endregion

		#region App Path XML

		/// <summary>
		/// Finds the executable path listed in an application XML file under the common program
		/// files folder. Every failure is reported as a single CBTMsgException.
		/// </summary>
		public string GetSISExePath()
		{
			string strCommonFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles);
			string strAppXMLPath = strCommonFolder + @"\Bellatec\STW\Application XML\cat06.xml";
			try
			{
				if (File.Exists(strAppXMLPath))
				{
					string strExePath = string.Empty;
					DataSet dsAppPath = new DataSet();
					dsAppPath.ReadXml(strAppXMLPath);
					// A file with no launch elements yields a null table here. The resulting
					// NullReferenceException is caught below and reported as the not-installed
					// message.
					foreach (DataRow dr in dsAppPath.Tables[m_launch].Rows)
					{
						// The first launch row with a non-empty exe value wins, and later rows are
						// not inspected.
						if (dr[m_exe].ToString() != "")
						{
							strExePath = dr[m_exe].ToString();
							break;
						}
					}
					if (strExePath != string.Empty)
					{
						return strExePath;
					}
					else
					{
						// An empty result is treated the same as a missing file, so both reach the
						// catch with the same message.
						throw new Exception();
					}
				}
				else
				{
					throw new Exception();
				}
			}
			catch
			{
				// The bare catch also swallows XML parse errors and read failures, replacing each
				// with this one message and discarding the original exception.
				throw new CBTMsgException("SIS DVD not installed on this machine.");
			}
		}

		#endregion

		#region CBT Settings

		/// <summary>
		/// Creates the file or fills in missing keys before reading, so each of the five keys
		/// normally has an entry. A key still absent, for example when write access was refused,
		/// reads as an empty string, as do the three optional UNC path keys when not set.
		/// </summary>
		public Dictionary<CBTSettings, string> GetCBTSettings()
		{
			// This path must stay the same as the one in UpdateCBTSettingsXML, UpdateETCBTSettings
			// and CreateCBTSettingsXML, because each method builds it separately.
			string strCommonAppDataFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
			string strCBTSettingsXMLPath = strCommonAppDataFolder + @"\Bellatec\CBT\CBTSettings.xml";

			// Creating or repairing the file first ensures that ReadXml below finds a file and a
			// Setting table.
			if (!File.Exists(strCBTSettingsXMLPath))
			{
				CreateCBTSettingsXML(strCBTSettingsXMLPath);
			}
			else
			{
				VerifyCBTSettingsXML(strCBTSettingsXMLPath);
			}

			// ReadXml turns each Setting element into a row of a Setting table whose key and value
			// columns come from the attributes.
			DataSet dsCBTSettings = new DataSet();

			dsCBTSettings.ReadXml(strCBTSettingsXMLPath);

			Dictionary<CBTSettings, string> dictSettings = new Dictionary<CBTSettings, string>();

			// The Add calls cannot hit a duplicate-key error because each enum member is added
			// once. The order of entries has no effect on lookups.
			dictSettings.Add(Bellatec.CBT.Common.CBTSettings.InstalLocation, GetValueForKey(Bellatec.CBT.Common.CBTSettings.InstalLocation.ToString(), dsCBTSettings));
			dictSettings.Add(Bellatec.CBT.Common.CBTSettings.FlashDrive, GetValueForKey(Bellatec.CBT.Common.CBTSettings.FlashDrive.ToString(), dsCBTSettings));
			dictSettings.Add(Bellatec.CBT.Common.CBTSettings.FlashDriveIndex, GetValueForKey(Bellatec.CBT.Common.CBTSettings.FlashDriveIndex.ToString(), dsCBTSettings));
			dictSettings.Add(Bellatec.CBT.Common.CBTSettings.ETInstalLocation, GetValueForKey(Bellatec.CBT.Common.CBTSettings.ETInstalLocation.ToString(), dsCBTSettings));
			dictSettings.Add(Bellatec.CBT.Common.CBTSettings.ETFDLocation, GetValueForKey(Bellatec.CBT.Common.CBTSettings.ETFDLocation.ToString(), dsCBTSettings));
			dictSettings.Add(Bellatec.CBT.Common.CBTSettings.CBTNetworkDataUNCPath, GetValueForKey(Bellatec.CBT.Common.CBTSettings.CBTNetworkDataUNCPath.ToString(), dsCBTSettings));
			dictSettings.Add(Bellatec.CBT.Common.CBTSettings.CBTDVDAppFilesUNCPath, GetValueForKey(Bellatec.CBT.Common.CBTSettings.CBTDVDAppFilesUNCPath.ToString(), dsCBTSettings));
			dictSettings.Add(Bellatec.CBT.Common.CBTSettings.CBTNetworkAppFilesUNCPath, GetValueForKey(Bellatec.CBT.Common.CBTSettings.CBTNetworkAppFilesUNCPath.ToString(), dsCBTSettings));

			return dictSettings;
		}

		/// <summary>
		/// Writes only the InstalLocation, FlashDrive and FlashDriveIndex values back to the CBT
		/// file. Every other Setting keeps its stored value, and the ET keys are written by
		/// UpdateETCBTSettings.
		/// </summary>
		public void UpdateCBTSettingsXML(Dictionary<CBTSettings, string> dictSettings)
		{
			//Get Common path 
			string strCommonAppDataFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
			string strCBTSettingsXMLPath = strCommonAppDataFolder + @"\Bellatec\CBT\CBTSettings.xml";

			//Check if settings XML file exists
			if (!File.Exists(strCBTSettingsXMLPath))
			{
				CreateCBTSettingsXML(strCBTSettingsXMLPath);
			}
			else
			{
				VerifyCBTSettingsXML(strCBTSettingsXMLPath);
			}

			// Without write access the method returns quietly, and the caller gets no sign that
			// nothing was saved.
			if (CBTCommon.IsWriteAccessToFile(strCBTSettingsXMLPath))
			{
				XmlDocument xmlSettings = new XmlDocument();
				xmlSettings.XmlResolver = null;
				xmlSettings.Load(strCBTSettingsXMLPath);

				// GetElementsByTagName searches the whole document, so a Setting element anywhere
				// in the file is updated, not only a direct child of the root.
				XmlNodeList lstSettings = xmlSettings.GetElementsByTagName(m_Setting);
				for (int i = 0; i < lstSettings.Count; i++)
				{
					// A Setting element without a key attribute makes Attributes[m_key] null, and
					// reading Value then throws.
					string strKey = lstSettings[i].Attributes[m_key].Value.ToString();
					if (strKey == Bellatec.CBT.Common.CBTSettings.InstalLocation.ToString())
					{
						// The dictionary indexer throws KeyNotFoundException when the caller omits
						// this key, but only when the file actually contains the matching Setting
						// element.
						lstSettings[i].Attributes[m_value].Value = dictSettings[Bellatec.CBT.Common.CBTSettings.InstalLocation];
					}
					else if (strKey == Bellatec.CBT.Common.CBTSettings.FlashDrive.ToString())
					{
						lstSettings[i].Attributes[m_value].Value = dictSettings[Bellatec.CBT.Common.CBTSettings.FlashDrive];
					}
					else if (strKey == Bellatec.CBT.Common.CBTSettings.FlashDriveIndex.ToString())
					{
						lstSettings[i].Attributes[m_value].Value = dictSettings[Bellatec.CBT.Common.CBTSettings.FlashDriveIndex];
					}
				}
				// The whole document is rewritten, keeping elements and keys this method did not
				// touch.
				xmlSettings.Save(strCBTSettingsXMLPath);
			}
		}

		/// <summary>
		/// Same load, change and save sequence as UpdateCBTSettingsXML, but for the two ET keys
		/// only; the caller's dictionary must contain both of those keys.
		/// </summary>
		public void UpdateETCBTSettings(Dictionary<CBTSettings, string> dictETInstSettings)
		{
			string strCommonAppDataFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
			string strCBTSettingsXMLPath = strCommonAppDataFolder + @"\Bellatec\CBT\CBTSettings.xml";

			if (!File.Exists(strCBTSettingsXMLPath))
			{
				CreateCBTSettingsXML(strCBTSettingsXMLPath);
			}
			else
			{
				VerifyCBTSettingsXML(strCBTSettingsXMLPath);
			}

			// Without write access the ET values are silently not saved.
			if (CBTCommon.IsWriteAccessToFile(strCBTSettingsXMLPath))
			{
				XmlDocument xmlSettings = new XmlDocument();
				xmlSettings.XmlResolver = null;
				xmlSettings.Load(strCBTSettingsXMLPath);

				XmlNodeList lstSettings = xmlSettings.GetElementsByTagName(m_Setting);
				for (int i = 0; i < lstSettings.Count; i++)
				{
					string strKey = lstSettings[i].Attributes[m_key].Value.ToString();
					if (strKey == Bellatec.CBT.Common.CBTSettings.ETInstalLocation.ToString())
					{
						lstSettings[i].Attributes[m_value].Value = dictETInstSettings[Bellatec.CBT.Common.CBTSettings.ETInstalLocation];
					}
					else if (strKey == Bellatec.CBT.Common.CBTSettings.ETFDLocation.ToString())
					{
						lstSettings[i].Attributes[m_value].Value = dictETInstSettings[Bellatec.CBT.Common.CBTSettings.ETFDLocation];
					}
				}
				xmlSettings.Save(strCBTSettingsXMLPath);
			}
		}


		/// <summary>
		/// Builds a new CBT settings file with the five base keys, each with an empty value, after
		/// creating any missing folders on the path. The three UNC path keys read by GetCBTSettings
		/// are not written here.
		/// </summary>
		private void CreateCBTSettingsXML(string strCBTSettingsXMLPath)
		{
			//Create child folder in shared folder
			string strCommonAppDataFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
			// The missing-folder check comes first so the error names the common folder rather
			// than failing later inside CreateDirectory.
			if (!Directory.Exists(strCommonAppDataFolder))
			{
				throw new CBTMsgException("Common Application Data folder " + strCommonAppDataFolder + " not found");
			}

			string strCBTParentFolder = strCommonAppDataFolder + @"\Bellatec";
			// The parent folder is created before the child folder, so this order has to be kept.
			if (!Directory.Exists(strCBTParentFolder))
			{
				Directory.CreateDirectory(strCBTParentFolder);
			}
			string strCBTSettingsFolder = strCBTParentFolder + @"\CBT";
			if (!Directory.Exists(strCBTSettingsFolder))
			{
				Directory.CreateDirectory(strCBTSettingsFolder);
			}

			//Create the XML doc object
			XmlDocument xmldocCBTSettings = new XmlDocument();

			//Add the XmlDeclaration node
			XmlNode xmldecl = xmldocCBTSettings.CreateNode(XmlNodeType.XmlDeclaration, string.Empty, string.Empty);
			// The declaration is appended before the root element so that it is written as the
			// first node of the saved file.
			xmldocCBTSettings.AppendChild(xmldecl);

			//Create root
			XmlElement CBTSettingsNode = xmldocCBTSettings.CreateElement(m_CBTSettings);

			//Append Settings
			AddSettingsNode(xmldocCBTSettings, CBTSettingsNode, CBTSettings.InstalLocation.ToString(), string.Empty);
			// The five key strings come from the enum names, which GetValueForKey and the Verify
			// method later compare against the same ToString results.
			AddSettingsNode(xmldocCBTSettings, CBTSettingsNode, CBTSettings.FlashDrive.ToString(), string.Empty);
			AddSettingsNode(xmldocCBTSettings, CBTSettingsNode, CBTSettings.FlashDriveIndex.ToString(), string.Empty);
			AddSettingsNode(xmldocCBTSettings, CBTSettingsNode, CBTSettings.ETInstalLocation.ToString(), string.Empty);
			AddSettingsNode(xmldocCBTSettings, CBTSettingsNode, CBTSettings.ETFDLocation.ToString(), string.Empty);

			//Add Settings to the main document
			xmldocCBTSettings.AppendChild(CBTSettingsNode);

			// Save overwrites any file already at the path. No write-access check is made here, so
			// a failure propagates to the caller.
			xmldocCBTSettings.Save(strCBTSettingsXMLPath);
		}

		/// <summary>
		/// Checks that the CBT file holds a Setting for each of the five base keys. It appends any
		/// missing ones with empty values and saves only when something was missing and the file is
		/// writable.
		/// </summary>
		private void VerifyCBTSettingsXML(string strCBTSettingsXMLPath)
		{
			bool bxmlOutdated = false;
			bool bDriveAvail = false;
			bool bDriveIndex = false;
			bool bFlashDriveIndex = false;
			bool bAvailETLoc = false;
			bool bAvailETFD = false;

			XmlDocument xmldocCBTSettings = new XmlDocument();
			xmldocCBTSettings.XmlResolver = null;
			xmldocCBTSettings.Load(strCBTSettingsXMLPath);
			// SelectSingleNode with a bare name, called on the document, matches only a root
			// element with exactly this name.
			XmlElement CBTSettingsNode = xmldocCBTSettings.SelectSingleNode(m_CBTSettings) as XmlElement;
			if (CBTSettingsNode == null)
			{
				//However we want to return as an XmlElement,
				//so we cast it when appending
				CBTSettingsNode = (XmlElement)xmldocCBTSettings.CreateNode(XmlNodeType.Element, m_CBTSettings, null);
				// When the root has another name, a new CBTSettings element is nested under that
				// root, and the five keys are then added there.
				xmldocCBTSettings.DocumentElement.AppendChild(CBTSettingsNode);
			}
			// Only direct children of the settings element are checked, unlike the update methods,
			// which match Setting elements anywhere in the file.
			foreach (System.Xml.XmlNode currNode in CBTSettingsNode.ChildNodes)
			{
				if (currNode.Name == m_Setting)
				{
					// As in the updaters, a Setting without a key attribute throws here, which
					// stops GetCBTSettings before it reads anything.
					string strKey = currNode.Attributes[m_key].Value.ToString();
					if (strKey == CBTSettings.InstalLocation.ToString())
					{
						bDriveAvail = true;
					}
					else if (strKey == CBTSettings.FlashDrive.ToString())
					{
						bDriveIndex = true;
					}
					else if (strKey == CBTSettings.FlashDriveIndex.ToString())
					{
						bFlashDriveIndex = true;
					}
					else if (strKey == CBTSettings.ETInstalLocation.ToString())
					{
						bAvailETLoc = true;
					}
					else if (strKey == CBTSettings.ETFDLocation.ToString())
					{
						bAvailETFD = true;
					}
				}
			}

			// A key counts as present even when its value is empty; only its absence marks the
			// file as outdated.
			if (!bDriveAvail || !bDriveIndex || !bFlashDriveIndex || !bAvailETLoc || !bAvailETFD)
			{
				bxmlOutdated = true;
			}

			if (bxmlOutdated)
			{
				//Get read-write acces to the file
				if (CBTCommon.IsWriteAccessToFile(strCBTSettingsXMLPath))
				{
					//Append Settings
					if (!bDriveAvail)
					{
						// Missing keys are appended after any existing children, so the order of
						// elements in the file changes only by these additions.
						AddSettingsNode(xmldocCBTSettings, CBTSettingsNode, CBTSettings.InstalLocation.ToString(), string.Empty);
					}
					if (!bDriveIndex)
					{
						AddSettingsNode(xmldocCBTSettings, CBTSettingsNode, CBTSettings.FlashDrive.ToString(), string.Empty);
					}
					if (!bFlashDriveIndex)
					{
						AddSettingsNode(xmldocCBTSettings, CBTSettingsNode, CBTSettings.FlashDriveIndex.ToString(), string.Empty);
					}
					if (!bAvailETLoc)
					{
						AddSettingsNode(xmldocCBTSettings, CBTSettingsNode, CBTSettings.ETInstalLocation.ToString(), string.Empty);
					}
					if (!bAvailETFD)
					{
						AddSettingsNode(xmldocCBTSettings, CBTSettingsNode, CBTSettings.ETFDLocation.ToString(), string.Empty);
					}
					// When the file is not writable, the nodes added in memory are discarded, and
					// the reader later falls back to empty strings for those keys.
					xmldocCBTSettings.Save(strCBTSettingsXMLPath);
				}
			}
		}

		#endregion

		#region STW Settings

		/// <summary>
		/// Same pattern as GetCBTSettings, for the five STW keys.
		/// </summary>
		public Dictionary<CBTSettings, string> GetSTWSettings()
		{
			// The STW file sits in a sibling folder of the CBT file, and this path must match the
			// one used in the updater and in CreateSTWSettingsXML.
			string strCommonAppDataFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
			string strSTWSettingsXMLPath = strCommonAppDataFolder + @"\Bellatec\STW\STWSettings.xml";

			if (!File.Exists(strSTWSettingsXMLPath))
			{
				CreateSTWSettingsXML(strSTWSettingsXMLPath);
			}
			else
			{
				VerifySTWSettingsXML(strSTWSettingsXMLPath);
			}

			// The same DataSet-based read as GetCBTSettings. All five keys return an empty string
			// when the file could not be created or repaired.
			DataSet dsSTWSettings = new DataSet();

			dsSTWSettings.ReadXml(strSTWSettingsXMLPath);

			Dictionary<CBTSettings, string> dictSettings = new Dictionary<CBTSettings, string>();

			dictSettings.Add(Bellatec.CBT.Common.CBTSettings.GlobalDataPref, GetValueForKey(Bellatec.CBT.Common.CBTSettings.GlobalDataPref.ToString(), dsSTWSettings));
			dictSettings.Add(Bellatec.CBT.Common.CBTSettings.CBTWebPath, GetValueForKey(Bellatec.CBT.Common.CBTSettings.CBTWebPath.ToString(), dsSTWSettings));
            dictSettings.Add(Bellatec.CBT.Common.CBTSettings.SISWebPath, GetValueForKey(Bellatec.CBT.Common.CBTSettings.SISWebPath.ToString(), dsSTWSettings));
            dictSettings.Add(Bellatec.CBT.Common.CBTSettings.AutoChangeETSelDisk, GetValueForKey(Bellatec.CBT.Common.CBTSettings.AutoChangeETSelDisk.ToString(), dsSTWSettings));
            dictSettings.Add(Bellatec.CBT.Common.CBTSettings.SISNetworkPath, GetValueForKey(Bellatec.CBT.Common.CBTSettings.SISNetworkPath.ToString(), dsSTWSettings));
			return dictSettings;
		}

		/// <summary>
		/// Writes only CBTWebPath, GlobalDataPref and AutoChangeETSelDisk back to the STW file.
		/// SISWebPath and SISNetworkPath keep whatever value is stored.
		/// </summary>
		public void UpdateSTWSettingsXML(Dictionary<CBTSettings, string> dictSettings)
		{
			//Get Common path 
			string strCommonAppDataFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
			string strSTWSettingsXMLPath = strCommonAppDataFolder + @"\Bellatec\STW\STWSettings.xml";

			//Check if settings XML file exists
			if (!File.Exists(strSTWSettingsXMLPath))
			{
				CreateSTWSettingsXML(strSTWSettingsXMLPath);
			}
			else
			{
				VerifySTWSettingsXML(strSTWSettingsXMLPath);
			}

			// Without write access the method returns without saving and without signalling the
			// caller.
			if (CBTCommon.IsWriteAccessToFile(strSTWSettingsXMLPath))
			{
				XmlDocument xmlSettings = new XmlDocument();
				xmlSettings.XmlResolver = null;
				xmlSettings.Load(strSTWSettingsXMLPath);

				XmlNodeList lstSettings = xmlSettings.GetElementsByTagName(m_Setting);
				for (int i = 0; i < lstSettings.Count; i++)
				{
					string strKey = lstSettings[i].Attributes[m_key].Value.ToString();
					// For each of these three keys found in the file, the dictionary must contain
					// the key, or the indexer throws.
					if (strKey == Bellatec.CBT.Common.CBTSettings.CBTWebPath.ToString())
					{
						lstSettings[i].Attributes[m_value].Value = dictSettings[Bellatec.CBT.Common.CBTSettings.CBTWebPath];
					}
					else if (strKey == Bellatec.CBT.Common.CBTSettings.GlobalDataPref.ToString())
					{
						lstSettings[i].Attributes[m_value].Value = dictSettings[Bellatec.CBT.Common.CBTSettings.GlobalDataPref];
					}
                    else if (strKey == Bellatec.CBT.Common.CBTSettings.AutoChangeETSelDisk.ToString())
                    {
                        lstSettings[i].Attributes[m_value].Value = dictSettings[Bellatec.CBT.Common.CBTSettings.AutoChangeETSelDisk];
                    }
				}
				xmlSettings.Save(strSTWSettingsXMLPath);
			}
		}

		/// <summary>
		/// Builds a new STW settings file. Unlike the CBT file, some keys get non-empty defaults:
		/// GlobalDataPref starts as the External mode name and the two web paths start as fixed
		/// addresses.
		/// </summary>
		private void CreateSTWSettingsXML(string strSTWSettingsXMLPath)
		{
			//Create child folder in shared folder
			string strCommonAppDataFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
			if (!Directory.Exists(strCommonAppDataFolder))
			{
				throw new CBTMsgException("Common Application Data folder " + strCommonAppDataFolder + " not found");
			}
			string strCBTParentFolder = strCommonAppDataFolder + @"\Bellatec";
			if (!Directory.Exists(strCBTParentFolder))
			{
				Directory.CreateDirectory(strCBTParentFolder);
			}
			string strSTWSettingsFolder = strCBTParentFolder + @"\STW";
			if (!Directory.Exists(strSTWSettingsFolder))
			{
				Directory.CreateDirectory(strSTWSettingsFolder);
			}

			//Create the XML doc object
			XmlDocument xmldocSTWSettings = new XmlDocument();

			//Add the XmlDeclaration node
			XmlNode xmldecl = xmldocSTWSettings.CreateNode(XmlNodeType.XmlDeclaration, string.Empty, string.Empty);
			xmldocSTWSettings.AppendChild(xmldecl);

			//Create root
			XmlElement STWSettingsNode = xmldocSTWSettings.CreateElement(m_STWSettings);

			//Append Settings
			AddSettingsNode(xmldocSTWSettings, STWSettingsNode, CBTSettings.GlobalDataPref.ToString(), CBTMode.External.ToString());
			// These default addresses are repeated in VerifySTWSettingsXML, so a change here needs
			// the same change there.
			AddSettingsNode(xmldocSTWSettings, STWSettingsNode, CBTSettings.CBTWebPath.ToString(), "https://cbt.vendor.example");
            AddSettingsNode(xmldocSTWSettings, STWSettingsNode, CBTSettings.SISWebPath.ToString(), "https://sis.vendor.example");
            AddSettingsNode(xmldocSTWSettings, STWSettingsNode, CBTSettings.AutoChangeETSelDisk.ToString(), string.Empty);
            AddSettingsNode(xmldocSTWSettings, STWSettingsNode, CBTSettings.SISNetworkPath.ToString(), string.Empty);

			//Add Settings to the main document
			xmldocSTWSettings.AppendChild(STWSettingsNode);

			xmldocSTWSettings.Save(strSTWSettingsXMLPath);
		}

		/// <summary>
		/// The STW version of VerifyCBTSettingsXML. It appends missing keys with the same defaults
		/// as CreateSTWSettingsXML, but only when at least one key is missing and the file is
		/// writable.
		/// </summary>
		private void VerifySTWSettingsXML(string strSTWSettingsXMLPath)
		{
			bool bxmlOutdated = false;
			bool bCBTMode = false;
			bool bOnlineURL = false;
            bool bSisURL = false;
            bool bAutoChangeETSelDisk = false;
            bool bSisNetworkPath = false;

			XmlDocument xmldocSTWSettings = new XmlDocument();
			xmldocSTWSettings.XmlResolver = null;
			xmldocSTWSettings.Load(strSTWSettingsXMLPath);
			// As in the CBT version, only a root element named STWSettings is found here; any
			// other root receives a nested STWSettings element.
			XmlElement STWSettingsNode = xmldocSTWSettings.SelectSingleNode(m_STWSettings) as XmlElement;
			if (STWSettingsNode == null)
			{
				//However we want to return as an XmlElement,
				//so we cast it when appending
				STWSettingsNode = (XmlElement)xmldocSTWSettings.CreateNode(XmlNodeType.Element, m_STWSettings, null);
				xmldocSTWSettings.DocumentElement.AppendChild(STWSettingsNode);
			}
			foreach (System.Xml.XmlNode currNode in STWSettingsNode.ChildNodes)
			{
				if (currNode.Name == m_Setting)
				{
					string strKey = currNode.Attributes[m_key].Value.ToString();
					if (strKey == CBTSettings.GlobalDataPref.ToString())
					{
						bCBTMode = true;
					}
					else if (strKey == CBTSettings.CBTWebPath.ToString())
					{
						bOnlineURL = true;
					}
                    else if (strKey == CBTSettings.SISWebPath.ToString())
                    {
                        bSisURL = true;
                    }
                    else if (strKey == CBTSettings.AutoChangeETSelDisk.ToString())
                    {
                        bAutoChangeETSelDisk = true;
                    }
                    else if (strKey == CBTSettings.SISNetworkPath.ToString())
                    {
                        bSisNetworkPath = true;
                    }
				}
			}

            // An existing key is never reset to its default, even when its value is empty.
            if (!bCBTMode || !bOnlineURL || !bSisURL || !bAutoChangeETSelDisk || !bSisNetworkPath)
			{
				bxmlOutdated = true;
			}

			if (bxmlOutdated)
			{
				//Get read-write acces to the file
				if (CBTCommon.IsWriteAccessToFile(strSTWSettingsXMLPath))
				{
					//Append Settings                    
					if (!bCBTMode)
					{
                        // Keeping these defaults identical to the Create method means a repaired
                        // file and a newly created file read the same.
                        AddSettingsNode(xmldocSTWSettings, STWSettingsNode, CBTSettings.GlobalDataPref.ToString(), CBTMode.External.ToString());
					}
					if (!bOnlineURL)
					{
                        AddSettingsNode(xmldocSTWSettings, STWSettingsNode, CBTSettings.CBTWebPath.ToString(), "https://cbt.vendor.example");
					}

                    if (!bSisURL)
                    {
                        AddSettingsNode(xmldocSTWSettings, STWSettingsNode, CBTSettings.SISWebPath.ToString(), "https://sis.vendor.example");
                    }

                    if (!bAutoChangeETSelDisk)
                    {
                        AddSettingsNode(xmldocSTWSettings, STWSettingsNode, CBTSettings.AutoChangeETSelDisk.ToString(), string.Empty);
                    }

                    if (!bSisNetworkPath)
                    {
                        AddSettingsNode(xmldocSTWSettings, STWSettingsNode, CBTSettings.SISNetworkPath.ToString(), string.Empty);
                    }

					xmldocSTWSettings.Save(strSTWSettingsXMLPath);
				}
			}
		}

		/// <summary>
		/// Appends one Setting element carrying key and value attributes to the given settings
		/// element. Both settings files use it, whatever the STW-style parameter names suggest.
		/// </summary>
		private static void AddSettingsNode(XmlDocument xmldocSTWSettings, XmlElement STWSettingsNode, string strKey, string strValue)
		{
			//Create settings node
			XmlElement STWSettingNode = (XmlElement)xmldocSTWSettings.CreateNode(XmlNodeType.Element, m_Setting, null);

			//Add Key Attribute to setting node
			XmlAttribute attKey = xmldocSTWSettings.CreateAttribute(m_key);
			attKey.Value = strKey;
			STWSettingNode.SetAttributeNode(attKey);

			//Add Value Attribute to setting node
			XmlAttribute attValue = xmldocSTWSettings.CreateAttribute(m_value);
			// An empty strValue still writes the value attribute, so GetValueForKey finds a string
			// rather than a missing column.
			attValue.Value = strValue;
			STWSettingNode.SetAttributeNode(attValue);

			//Add Setting to the settings node
			STWSettingsNode.AppendChild(STWSettingNode);
		}

		#endregion

		#region Common Functions

		/// <summary>
		/// Returns the value of the first row in the Setting table whose key equals strKey. It
		/// returns an empty string when the table or the row is absent.
		/// </summary>
		private string GetValueForKey(string strKey, DataSet dsSettingsXML)
		{
			// The Setting table exists only when ReadXml found at least one Setting element, so an
			// empty settings file yields null here.
			DataTable dtSettings = dsSettingsXML.Tables[m_Setting];
			if (dtSettings != null)
			{
				// The key is placed inside quotes without escaping, so callers pass enum names,
				// which contain no quote characters.
				DataRow[] drKey = dtSettings.Select(" key= '" + strKey + "'");
				if (drKey.Length > 0)
				{
					// The first matching row wins when a key appears more than once.
					return (string)drKey[0][m_value];
				}
			}
			return string.Empty;
		}

		#endregion

	}
}
