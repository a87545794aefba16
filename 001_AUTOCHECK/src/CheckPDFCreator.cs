namespace AUTOCHECK
{
	using Microsoft.Win32;
	
	public class CheckPDFCreator
	{
		/// <summary>
		/// Returns true only when the printer key under the local machine hive opens and its Name
		/// value equals PDFCreator.
		/// </summary>
		public bool ExistsRegedit()
		{
			bool exists = false;
			RegistryKey root = Registry.LocalMachine;
			RegistryKey root_1 = root.OpenSubKey("SYSTEM\\\\CurrentControlSet\\\\Control\\Print\\\\Printers\\\\PDFCreator\\\\");
			if(root_1 != null)
			{
				string name = root_1.GetValue("Name").ToString();
				root_1.Close();
				
				if(name == "PDFCreator")
				{
					exists = true;
				}
			}
		
			return exists;			
		}
	}
}
