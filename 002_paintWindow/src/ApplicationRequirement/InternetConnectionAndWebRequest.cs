using System;
using System.Linq;
using System.Net;
using System.Net.NetworkInformation;
using paintWindow.Antivirus;
using paintWindow.Connection;
using paintWindow.Logs;

namespace paintWindow.ApplicationRequirement
{
    public class InternetConnectionAndWebRequest
    {
        #region Methods
        //True when ExternalUrls.checkconnetion answers within a few seconds
        public bool CheckInternet()
        {
            try
            {
                HttpWebRequest request = (HttpWebRequest)WebRequest.Create(ExternalUrls.checkconnetion);
                request.Method = "HEAD";
                request.Timeout = 5000;
                using (request.GetResponse())
                {
                    return true;
                }
            }
            catch (Exception)
            {
                return false;
            }
        }

        //This machine's MAC as twelve hex digits (URL-safe); empty when none is found
        public string GetMacAddress()
        {
            try
            {
                NetworkInterface nic = NetworkInterface.GetAllNetworkInterfaces()
                    .Where(n => n.NetworkInterfaceType != NetworkInterfaceType.Loopback && n.GetPhysicalAddress().GetAddressBytes().Length == 6)
                    .OrderBy(n => n.OperationalStatus == OperationalStatus.Up ? 0 : 1)
                    .FirstOrDefault();
                return nic == null ? "" : nic.GetPhysicalAddress().ToString();
            }
            catch (Exception ex)
            {
                ErrorLog.CreateLogFile("InternetConnectionAndWebRequest-GetMacAddress" + ex.Message);
                return "";
            }
        }

        //Body of a GET; empty when the request fails
        public string GetWebRequest(string URL)
        {
            return ApplicationActivation.GetResponse(URL);
        }
        #endregion Methods
    }
}
