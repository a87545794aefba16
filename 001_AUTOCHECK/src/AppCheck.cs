namespace AUTOCHECK
{
	using System;
	using System.IO;
	using System.Net;
	using System.Xml;

	public class AppCheck
	{
		/// <summary>
		/// Reads the installed version and the update server's file address from the local version
		/// file (&lt;Version&gt;&lt;Current&gt;3.3.4&lt;/Current&gt;&lt;Url&gt;...&lt;/Url&gt;&lt;/Version&gt;),
		/// fetches the server's file (same format) and compares its Current with the installed one.
		/// Returns above 0 when the server's version is newer, 0 or below when not, -99 when the
		/// server cannot be reached. Without the local file the server's address is unknown, so
		/// that too returns -99.
		/// </summary>
		public int CheckVersionForAppRole(string strPath, string strXmlFileName)
		{
			string strFile = Path.Combine(strPath, strXmlFileName);
			if (!File.Exists(strFile))
			{
				return -99;
			}

			XmlDocument local = new XmlDocument();
			local.Load(strFile);
			Version current = new Version(local.SelectSingleNode("/Version/Current").InnerText.Trim());

			XmlDocument server = new XmlDocument();
			try
			{
				server.Load(local.SelectSingleNode("/Version/Url").InnerText.Trim());
			}
			catch (WebException)
			{
				return -99;
			}
			Version newest = new Version(server.SelectSingleNode("/Version/Current").InnerText.Trim());

			return newest.CompareTo(current);
		}
	}
}
