/*
 * Saves and loads two per-user settings, the search path and a file-extension number, as values
 * under one fixed key in HKEY_CURRENT_USER. The private helpers build the key name by joining
 * rootKey and SubKey and wrap any failure in a new Exception with context. The public methods
 * swallow those, so a write can fail silently and a read falls back to "" or 0.
 */
using System;
using Microsoft.Win32;

namespace Bellatec.ServiceReportSearch
{
	class RegistryHelper
	{
		// Write out to registry under HKEY_CURRENT_USER
		static void WriteCurrentUserRegistryString(string rootKey, string SubKey, string strName, string strValue)
		{
			try
			{
				string keyName;
				keyName = rootKey + SubKey;
				// CreateSubKey creates the key path if it is absent, so the first save works on a
				// fresh profile.
				RegistryKey key = Registry.CurrentUser.CreateSubKey(keyName);
				key.SetValue(strName, strValue);
				key.Close();
			}
			catch(Exception ex)
			{
				throw new Exception("Error in writing registry string\n" + ex.Message);
			}
		}

		static void WriteCurrentUserRegistryInt(string rootKey, string SubKey, string strName, int value)
		{
			try
			{
				string keyName;
				keyName = rootKey + SubKey;
				RegistryKey key = Registry.CurrentUser.CreateSubKey(keyName);
				key.SetValue(strName, value);
				key.Close();
			}
			catch(Exception ex)
			{
				throw new Exception("Error in writing registry int\n" + ex.Message);
			}	   
		} 

		// Get from registry HKEY_CURRENT_USER
		static string GetCurrentUserRegistryString(string rootKey, string SubKey, string stringName)
		{
			string strValue;

			try
			{
				string keyName;
				keyName = rootKey + SubKey;
				RegistryKey key = Registry.CurrentUser.OpenSubKey(keyName);
				// A missing key makes OpenSubKey return null and this call throw, which
				// GetSearchPath turns into ""; a missing value yields null instead, which is
				// returned as is.
				strValue = (string)key.GetValue(stringName);
				key.Close();
				return strValue;
			}
			catch(Exception ex)
			{
				throw new Exception("Error in getting registry string- root: " + rootKey + ", subkey: " + SubKey + ", name: " + stringName + " : " + ex.Message);
			}
		}	

		static int GetCurrentUserRegistryInt(string rootKey, string SubKey, string stringName)
		{
			int nValue;

			try
			{
				string keyName;
				keyName = rootKey + SubKey;
				RegistryKey key = Registry.CurrentUser.OpenSubKey(keyName);
				// Unboxing fails for a missing value or one not stored as an int, so
				// GetFileExtension then returns 0.
				nValue = (int)key.GetValue(stringName);
				key.Close();
				return nValue;
			}
			catch(Exception ex)
			{
				throw new Exception("Error in getting registry int- root: " + rootKey + ", subkey: " + SubKey + ", name: " + stringName + " : " + ex.Message);
			}
		}

		public static void SetSearchPath(string strValue)
		{
			try
			{
				// rootKey ends in a backslash, so the joined name ends in "Service Report\Search".
				WriteCurrentUserRegistryString("SOFTWARE\\Bellatec\\Service Report\\", "Search", "SearchPath", strValue);
			}
			catch(Exception)	{ /* do nothing */}
		}	

		public static string GetSearchPath()
		{
			try
			{
				string path = GetCurrentUserRegistryString("SOFTWARE\\Bellatec\\Service Report\\", "Search", "SearchPath");
				return path;
			}
			catch(Exception)	{ /* do nothing */ }

			return "";
		}

		public static void SetFileExtension(int nValue)
		{
			try
			{
				WriteCurrentUserRegistryInt("SOFTWARE\\Bellatec\\Service Report\\", "Search", "FileExtension", nValue);
			}
			catch(Exception)	{ /* do nothing */ }
		}	

		public static int GetFileExtension()
		{
			try
			{
				int value = GetCurrentUserRegistryInt("SOFTWARE\\Bellatec\\Service Report\\", "Search", "FileExtension");
				return value;
			}
			catch(Exception)	{ /* do nothing */ }

			return 0;
		}
	}
}
