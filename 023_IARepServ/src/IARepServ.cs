using System;
using Microsoft.Win32;

namespace IARepServ
{
	public class IARepServ
	{
		public string theURL;
		public string theFilename;

		public IARepServ()
		{
			// Look up the location of the last used URL
			RegistryKey theKey;
			theKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\\BridaTix\\Excel Edition\\4.0");
            if (theKey != null)
            {
                try
                {
                    // GetValue returns the default only when the value is missing; a value of
                    // another registry type makes the cast throw, which the catch turns into the
                    // local default.
                    theURL = (string)theKey.GetValue("LastWRSLocation", "http://localHost/ReportServer");
                }
                catch (Exception)
                {
                    theURL = "http://localHost/ReportServer";
                }
                // The key is closed here because it was opened read-only; showDirectory opens it
                // again with write access.
                theKey.Close();
            }
            else
            {
                theURL = "http://localHost/ReportServer";
            }
            // An empty filename means no file has been chosen yet.
            theFilename = "";


		}// end IARepServ

		public void showDirectory(bool forLoad)
		{
			RegistryKey theKey;
			frmDirectory theDir = new frmDirectory();
			theDir.forLoad = forLoad;
			theDir.url = theURL;
			theDir.ShowDialog();
			// The URL is read back after the dialog closes, so whatever the user browsed to
			// becomes the new value.
			theURL = theDir.url;
			theFilename = theDir.filename;

			// Save the URL as the last one used so next time the Open file and Save file dailogs will start off with this URL
			theKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\\BridaTix\\Excel Edition\\4.0",true);
			// For some reason this key frequently goes missing
			if (theKey != null)
			{
				// Nothing is saved when the key is absent, because OpenSubKey does not create it.
				theKey.SetValue("LastWRSLocation",theURL);
				theKey.Close();
			}

		}// end showDirectory

	}// end IARepServ

	//****************************************************************************************

	public class IADirectory
	{
		public string name = null;
		private string p_path = null;

		public IADirectory()
		{

		}// end IADirectory
		public string path
		{
			get{return p_path;}
			set{p_path = value;}
		}

	}// end IADirectory

	//****************************************************************************************

	public class IAFile
	{
		public string name;			// Just the file name
		public string path;			// The full path

		public IAFile()
		{

		}// end IAFile

	}// end IAFile

}// end namespace
