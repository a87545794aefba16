/*
 * Tests the update check and the printer check against throwaway state. Each test instance gets
 * its own temp folder and a free loopback port. Setup writes the local version file there and can
 * start a one-shot HTTP server, and Dispose closes that server and deletes the folder. The
 * registry test writes a printer key under the local machine hive and removes it again afterwards.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using Microsoft.Win32;
using Xunit;

namespace AUTOCHECK.Tests
{
	public class VersionTests : IDisposable
	{
		readonly string dir = Path.Combine(Path.GetTempPath(), "autocheck-" + Guid.NewGuid().ToString("N"));
		readonly int port;
		HttpListener server;
		int asked;

		public VersionTests()
		{
			Directory.CreateDirectory(dir);
			// Binding to port 0 lets the operating system pick a free port; stopping the listener
			// releases it for the HttpListener started later.
			TcpListener free = new TcpListener(IPAddress.Loopback, 0);
			free.Start();
			port = ((IPEndPoint)free.LocalEndpoint).Port;
			free.Stop();
		}

		public void Dispose()
		{
			if (server != null) server.Close();
			Directory.Delete(dir, true);
		}

		static string Xml(string version, string url) =>
			"<Version><Current>" + version + "</Current><Url>" + url + "</Url></Version>";

		// The plug-in's folder holds BRAVETIXVersion.xml pointing at a server on loopback that
		// answers one request with the given version (or no server when newest is null).
		string Setup(string installed, string newest)
		{
			string url = "http://127.0.0.1:" + port + "/BRAVETIXVersion.xml";
			File.WriteAllText(Path.Combine(dir, "BRAVETIXVersion.xml"), Xml(installed, url));
			if (newest != null)
			{
				server = new HttpListener();
				server.Prefixes.Add("http://127.0.0.1:" + port + "/");
				server.Start();
				// Only one context is requested, so the server answers a single request, and asked
				// counts it for the assertions.
				server.BeginGetContext(ar =>
				{
					HttpListenerContext c = server.EndGetContext(ar);
					asked++;
					byte[] b = Encoding.UTF8.GetBytes(Xml(newest, ""));
					c.Response.OutputStream.Write(b, 0, b.Length);
					c.Response.Close();
				}, null);
			}
			return dir;
		}

		[Fact]
		public void CheckVersionForUpdateAsksServerAndReturnsQuietlyWhenNotNewer()
		{
			CheckVersion.CheckVersionForUpdate(Setup("3.3.4", "3.3.4"), "BRAVETIXVersion.xml", "\\BRAVETIXAutoUpdate.exe", "t", "m");
			Assert.Equal(1, asked);
		}

		/// <summary>
		/// Version compares numerically per component, so 3.10.0 against 3.9.9 compares minor 10
		/// with 9 and is newer, where a plain string comparison would get it backwards.
		/// </summary>
		[Theory]
		[InlineData("3.9.9", "3.10.0", true)]
		[InlineData("3.10.0", "3.9.9", false)]
		public void PositiveOnlyWhenServerVersionIsNewer(string installed, string newest, bool newer)
		{
			Assert.Equal(newer, new AppCheck().CheckVersionForAppRole(Setup(installed, newest), "BRAVETIXVersion.xml") > 0);
		}

		[Fact]
		public void UnreachableServerGivesMinus99()
		{
			Assert.Equal(-99, new AppCheck().CheckVersionForAppRole(Setup("3.3.4", null), "BRAVETIXVersion.xml"));
		}

		[Fact]
		public void MissingLocalFileGivesMinus99()
		{
			// Setup is skipped, so no version file exists in the folder.
			Assert.Equal(-99, new AppCheck().CheckVersionForAppRole(dir, "BRAVETIXVersion.xml"));
		}
	}

	public class CheckPDFCreatorTests
	{
		const string Key = "SYSTEM\\CurrentControlSet\\Control\\Print\\Printers\\PDFCreator";

		[Fact]
		public void ExistsRegeditOnlyWhenPrinterKeyNamesPDFCreator()
		{
			// Before the key is written, the check must report no printer.
			Assert.False(new CheckPDFCreator().ExistsRegedit());
			using (RegistryKey k = Registry.LocalMachine.CreateSubKey(Key)) k.SetValue("Name", "PDFCreator");
			try
			{
				Assert.True(new CheckPDFCreator().ExistsRegedit());
			}
			finally
			{
				// The key and each parent it leaves empty go again.
				string k = Key;
				Registry.LocalMachine.DeleteSubKeyTree(k);
				while (k.Contains("\\"))
				{
					k = k.Substring(0, k.LastIndexOf('\\'));
					using (RegistryKey parent = Registry.LocalMachine.OpenSubKey(k))
						if (parent.SubKeyCount + parent.ValueCount > 0) break;
					Registry.LocalMachine.DeleteSubKey(k);
				}
			}
		}
	}
}
