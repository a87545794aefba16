/*
 * Asks AppCheck.CheckVersionForAppRole for a version result for the given path and XML file, and
 * treats any positive result as an available update. On such a result the user is prompted; on Yes
 * the process trims its memory, starts the updater at strPath plus strStartUpdateFile, and kills
 * itself. CheckVersionForUpdate stays silent otherwise, while CheckVersionForAppRoleUpdate also
 * reports a network failure or an up-to-date version.
 */
namespace AUTOCHECK
{
	using System;
	using System.Runtime.InteropServices;
	using System.Diagnostics;
	using System.Windows.Forms;
	
	public class CheckVersion
	{

		/// <summary>
		/// FlushMemory uses this Win32 call; passing -1 for both sizes asks Windows to trim the
		/// working set.
		/// </summary>
		[ System.Runtime.InteropServices.DllImportAttribute("kernel32.dll", EntryPoint="SetProcessWorkingSetSize") ]
		private static  extern bool SetProcessWorkingSetSize(System.IntPtr process, int minSize, int maxSize);

		public static void CheckVersionForUpdate(string strPath, string strXmlFileName, string strStartUpdateFile, string strMsgTitle, string strMsgContext)
		{
			AppCheck ac = new AppCheck();

			int iVersionResult = 0;

			iVersionResult = ac.CheckVersionForAppRole(strPath, strXmlFileName);

			if (iVersionResult > 0)
			{
				//需要更新应用程序时
				DialogResult dr;
				dr = MessageBox.Show(strMsgContext, strMsgTitle, MessageBoxButtons.YesNo);

				if (dr == DialogResult.Yes)
				{
					FlushMemory();
					System.Diagnostics.ProcessStartInfo startInfo = new System.Diagnostics.ProcessStartInfo();
					startInfo.FileName = strPath + strStartUpdateFile;
					startInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Normal;
					System.Diagnostics.Process.Start(startInfo);
					// Kill ends this process at once, so no code after this line runs.
					System.Diagnostics.Process.GetCurrentProcess().Kill();
				}
				else
				{
					return;
				}
			}
		}

		public static void CheckVersionForAppRoleUpdate(string strPath, string strXmlFileName, string strStartUpdateFile, string strMsgTitle, string strMsgContext)
		{
			AppCheck ac = new AppCheck();

			int iVersionResult = 0;

			iVersionResult = ac.CheckVersionForAppRole(strPath, strXmlFileName);

			if (iVersionResult > 0)
			{
				//需要更新应用程序时
				DialogResult dr;
				dr = MessageBox.Show(strMsgContext, strMsgTitle, MessageBoxButtons.YesNo);

				if (dr == DialogResult.Yes)
				{
					FlushMemory();
					System.Diagnostics.ProcessStartInfo startInfo = new System.Diagnostics.ProcessStartInfo();
					startInfo.FileName = strPath + strStartUpdateFile;
					startInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Normal;
					System.Diagnostics.Process.Start(startInfo);
					System.Diagnostics.Process.GetCurrentProcess().Kill();
				}
				else
				{
					return;
				}
			}
			else
			{
				// Only -99 counts as a network failure; zero and any other non-positive result are
				// reported as already current.
				if(iVersionResult == -99)
				{
					MessageBox.Show("网络访问失败，请重新尝试!", "自动更新", MessageBoxButtons.OK, MessageBoxIcon.Information);
				}
				else
				{
					MessageBox.Show("当前已经是最新版本!", "自动更新", MessageBoxButtons.OK, MessageBoxIcon.Information);
				}
			}
		}

		private static void FlushMemory()
		{
			// Collecting and then running finalizers frees managed memory before the working set
			// is trimmed.
			GC.Collect();
			GC.WaitForPendingFinalizers();

			// On non-NT platforms only the garbage collection runs.
			if (Environment.OSVersion.Platform == PlatformID.Win32NT)
			{
				SetProcessWorkingSetSize(System.Diagnostics.Process.GetCurrentProcess().Handle, -1, -1);
			}
		}


	}
}
