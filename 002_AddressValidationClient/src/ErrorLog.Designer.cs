using System.IO;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace AddressValidationClient
{
    internal class ErrorLog
    {
        [System.Diagnostics.DebuggerNonUserCode()]
        public ErrorLog()
        {
        }

        public void LogError(string strFunction, string strModule, string strMessage, string strStackTrace)
        {
            if (System.IO.Directory.Exists("C:\\PRIVARIA Intl\\ErrorLog\\G2\\"))
            { //Validación
                string strLine = "-----------------------------------------------" + "\r\n" + "Date: " + Conversions.ToString(DateAndTime.Now) + "\r\n" + "Function: " + strFunction + "\r\n" + "Module: " + strModule + "\r\n" + "Message: " + strMessage + "\r\n" + "Trace: " + strStackTrace + "\r\n";
                using (var objStreamWriter = File.AppendText("C:\\PRIVARIA Intl\\ErrorLog\\G2\\AddressClientLog.txt"))
                {
                    objStreamWriter.Write(strLine);
                    objStreamWriter.Flush();
                    objStreamWriter.Close();
                }
            }
        }
    }
}
