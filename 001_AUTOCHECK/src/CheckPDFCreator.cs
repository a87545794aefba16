/*
 * Reports whether the local machine registry holds a PDFCreator printer key whose Name value is
 * exactly PDFCreator.
 */
namespace AUTOCHECK
{
	using Microsoft.Win32;
	
	public class CheckPDFCreator
	{
		public bool ExistsRegedit()
		{
			bool exists = false;
			RegistryKey root = Registry.LocalMachine;
			RegistryKey printerKey = root.OpenSubKey("SYSTEM\\\\CurrentControlSet\\\\Control\\Print\\\\Printers\\\\PDFCreator\\\\");
			// A missing key leaves the result false without reading any value.
			if(printerKey != null)
			{
				string name = printerKey.GetValue("Name").ToString();
				printerKey.Close();
				
				if(name == "PDFCreator")
				{
					exists = true;
				}
			}
		
			return exists;			
		}
	}
}
