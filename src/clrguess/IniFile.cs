/*
 * Reads and writes string keys in one INI file through the Win32 profile-string functions of
 * kernel32, using the path given at construction for every call.
 */
using System.Runtime.InteropServices;
using System.Text;


namespace clrguess
{
	internal class IniFile
	{
		public string path;
        [DllImport("kernel32")]
        private static extern long WritePrivateProfileString(string section, string key, string val, string filePath);
        [DllImport("kernel32")]
        private static extern int GetPrivateProfileString(string section, string key, string def, StringBuilder retVal, int size, string filePath);

		public IniFile(string INIPath)
		{
			path = INIPath;
		}

		public void IniWriteValue(string Section, string Key, string Value)
		{
			WritePrivateProfileString(Section, Key, Value, path);
		}

		public string IniReadValue(string Section, string Key)
		{
			StringBuilder temp = new StringBuilder(255);
			// A missing key yields the empty default, and values longer than the 255-character
			// buffer come back cut short.
			GetPrivateProfileString(Section, Key, "", temp, 255, path);
			return temp.ToString();

		}
	}
}
