/*
 * Works out how many licence days remain and which version the server reports, using a remote
 * server first and the local SQLite tables as a fallback. GetRemainingDays and Getversion first
 * poll ExternalUrls.Domain with RemoteFileExists, then fetch the given URL through
 * InternetConnectionAndWebRequest. They cut the value out of the reply with the tag parsers
 * ReturnResponseDays or ReturnResponseDays1, and ReturnResponseText reads three tags the same way.
 * When the remote path throws, GetRemainingDays reads a local row through
 * ReturnTrialVersionReaminingDays or ReturnFullVersionReaminingDays, picked by
 * Settings.Default.ActVersionPoint. Most failures are logged or swallowed, so callers get default
 * values rather than exceptions.
 */
using paintWindow.Logs;
using System;
using System.IO;
using System.Net;
using System.Text;
using System.Collections;
using System.Data.SQLite;
using paintWindow.ApplicationRequirement;
using paintWindow.Classes.Connection;
using paintWindow.Connection;
using paintWindow.Properties;

namespace paintWindow.Antivirus
{
    public class ApplicationActivation
    {
        #region Variables
        /// <summary>
        /// Does the actual fetch for GetRemainingDays and Getversion; the class's own GetWebRequest
        /// is a separate path that this field does not use.
        /// </summary>
        InternetConnectionAndWebRequest Internet_WebRequest = new InternetConnectionAndWebRequest();
        DataConnection _DataConnection = new DataConnection();
        #endregion Variables
        #region Methods
        //Used to Get Remaining Days From Server
        public int GetRemainingDays(string URL)
        {
            int days = 0;
            try
            {
                // This loop has no try limit and no pause, so the call stays here until a HEAD
                // request to the domain returns 200.
                while (true)
                {
                    if (RemoteFileExists(ExternalUrls.Domain))
                    {
                        break;
                    }
                }
                string response = Internet_WebRequest.GetWebRequest(URL);
                // An example reply of "<days_left>12</days_left>" gives 12. A reply without the
                // tag leaves the parsed list empty, so [0] throws and control moves to the local
                // fallback below.
                days = Convert.ToInt32(ReturnResponseDays(response)[0].ToString());
            }
            catch (Exception)
            {
                // A value of 1 reads the trial table and 2 reads the full table; any other value
                // leaves days at 0.
                if (Settings.Default.ActVersionPoint == 1) days = ReturnTrialVersionReaminingDays();
                if (Settings.Default.ActVersionPoint == 2) days = ReturnFullVersionReaminingDays();
            }
            return days;
        }
        //Used to return No Of Days Reamining if Local Trial Version
        public int ReturnTrialVersionReaminingDays()
        {
            // Stays 7 when the table has no rows.
            int days = 7;
            SQLiteDataReader sqLiteDataReader = _DataConnection.SelectQuery(Queries.TrialSelect);
            try
            {
                while (sqLiteDataReader.Read())
                {
                    DateTime activationDate = Convert.ToDateTime(sqLiteDataReader[0].ToString());
                    DateTime expiryDate = Convert.ToDateTime(sqLiteDataReader[1].ToString());
                    DateTime todaysDate = Convert.ToDateTime(DateTime.Now.ToString()); ;
                    string result = sqLiteDataReader[2].ToString();
                    days = (activationDate - todaysDate).Days + 1;
                    // The value returned is column 2 of the last row. The date difference on the
                    // line above is kept only when this conversion throws, because the catch
                    // leaves days as it was.
                    days = Convert.ToInt32(result);
                }
            }
            catch (Exception ex)
            {
                ErrorLog.CreateLogFile("Activation-ReturnTrialVersionReaminingDays" + ex.Message);
            }
            return days;
        }
        //Used to return No Of Days Reamining if Local Full Version
        public int ReturnFullVersionReaminingDays()
        {
            int days = 7;
            SQLiteDataReader sqLiteDataReader = _DataConnection.SelectQuery(Queries.FullSelect);
            try
            {
                while (sqLiteDataReader.Read())
                {
                    DateTime activationDate = Convert.ToDateTime(sqLiteDataReader[0].ToString());
                    DateTime expiryDate = Convert.ToDateTime(sqLiteDataReader[1].ToString());
                    DateTime todaysDate = DateTime.Now;
                    string result = sqLiteDataReader[2].ToString();
                    // TimeSpan.Days truncates toward zero, so an activation date 2.5 days ahead
                    // gives 2 + 1 = 3, and one 3 days in the past gives -3 + 1 = -2. With several
                    // rows, the last row wins.
                    days = (activationDate - todaysDate).Days + 1;
                }
            }
            catch (Exception ex)
            {
                ErrorLog.CreateLogFile("Activation-ReturnFullVersionReaminingDays" + ex.Message);
            }
            return days;
        }
        //Used to Get Version From Server
        public string Getversion(string URL)
        {
            string version = "1.0";
            try
            {
                // Waits up to five tries, a second apart, for the domain; past that "1.0" is returned.
                int tries = 0;
                while (true)
                {
                    if (RemoteFileExists(ExternalUrls.Domain))
                    {
                        break;
                    }
                    if (++tries == 5) throw new WebException(ExternalUrls.Domain + " does not answer");
                    System.Threading.Thread.Sleep(1000);
                }

                string response = Internet_WebRequest.GetWebRequest(URL);
                // If the reply has no <version> tag, the list is empty, indexing throws, and the
                // "1.0" default is returned.
                version = ReturnResponseDays1(response)[0].ToString();
            }
            catch (Exception)
            {
            }
            return version;
        }
        //Used to return Version Number
        public ArrayList ReturnResponseDays1(string xmlResponse)
        {
            string[] responseInInt = { "<version>" };
            ArrayList alResponse = new ArrayList();

            try
            {
                foreach (String strResponse in responseInInt)
                {
                    int indexStart = xmlResponse.IndexOf(strResponse);
                    // Insert(1, "/") builds the closing tag. For "<version>2.1</version>", the
                    // start is 0 + 9 = 9 and the close is found at 12, so the length is 3 and the
                    // result is "2.1". A missing closing tag makes the length negative, Substring
                    // throws, and the list stays empty.
                    String strTextResponse = xmlResponse.Substring(indexStart + strResponse.Length, xmlResponse.IndexOf(strResponse.Insert(1, "/")) - (indexStart + strResponse.Length));
                    alResponse.Add(strTextResponse);
                }
            }
            catch (Exception ex)
            {
                ErrorLog.CreateLogFile("Activation-ReturnResponseDays" + ex.Message);
            }

            return alResponse;
        }
        /// <summary>
        /// Returns true only on a 200 status. Any exception, including the WebException that
        /// HttpWebRequest raises for error statuses, returns false. A non-HTTP URL makes the "as"
        /// cast null, and that failure lands in the catch too.
        /// </summary>
        public static bool RemoteFileExists(string url)
        {
            try
            {
                HttpWebRequest request = WebRequest.Create(url) as HttpWebRequest;
                // HEAD asks only for the status and headers, so no body is downloaded for the
                // check.
                request.Method = "HEAD";
                using (HttpWebResponse response = request.GetResponse() as HttpWebResponse)
                    return response.StatusCode == HttpStatusCode.OK;
            }
            catch
            {
                return false;
            }
        }
        public static string GetResponse(string sURL)
        {
            //get the response from the completed web request.
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(sURL);
            // Redirects are followed at most four times. More than that throws and the method
            // returns "".
            request.MaximumAutomaticRedirections = 4;
            // Sends the current Windows user's credentials when the server asks for
            // authentication.
            request.Credentials = CredentialCache.DefaultCredentials;

            try
            {
                // Disposing the response closes its stream too, on every path.
                using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
                {
                    Stream receiveStream = response.GetResponseStream();
                    // The body is always decoded as UTF-8, whatever charset the server declares.
                    StreamReader readStream = new StreamReader(receiveStream, Encoding.UTF8);
                    string sResponse = readStream.ReadToEnd();
                    readStream.Close();
                    return sResponse;
                }
            }
            catch (Exception)
            {
                // An empty string tells the caller the request failed; the cause is not logged
                // here.
                return "";
            }
        }
        //Used to return No Of Days
        public ArrayList ReturnResponseDays(string xmlResponse)
        {
            string[] responseInInt = { "<days_left>" };
            ArrayList alResponse = new ArrayList();

            try
            {
                foreach (String strResponse in responseInInt)
                {
                    int indexStart = xmlResponse.IndexOf(strResponse);
                    String strTextResponse = xmlResponse.Substring(indexStart + strResponse.Length, xmlResponse.IndexOf(strResponse.Insert(1, "/")) - (indexStart + strResponse.Length));
                    alResponse.Add(strTextResponse);
                }
            }
            catch (Exception ex)
            {
                ErrorLog.CreateLogFile("Activation-ReturnResponseDays" + ex.Message);
            }

            return alResponse;
        }
        //Used to Make a Web Request
        public string GetWebRequest(string URL)
        {
            string responseFromServer = "";
            // Creating the request sits outside the try, so a malformed URL throws to the caller
            // instead of returning "".
            WebRequest request = WebRequest.Create(URL);
            try
            {
                // The loop waits on the domain rather than on the URL asked for, up to five tries a
                // second apart; past that the request is given up and "" is returned.
                int tries = 0;
                while (true)
                {
                    if (RemoteFileExists(ExternalUrls.Domain))
                    {
                        break;
                    }
                    if (++tries == 5) throw new WebException(ExternalUrls.Domain + " does not answer");
                    System.Threading.Thread.Sleep(1000);
                }
                using (WebResponse response = request.GetResponse())
                using (Stream stream = response.GetResponseStream())
                using (StreamReader reader = new StreamReader(stream))
                {
                    responseFromServer = reader.ReadToEnd();
                }
            }
            catch (Exception ex)
            {
                // On failure, responseFromServer keeps its empty starting value.
                ErrorLog.CreateLogFile("Activation-GetWebRequest" + ex.Message);
            }
            return responseFromServer;
        }
        //Used to return Response Text
        public ArrayList ReturnResponseText(string xmlResponse)
        {
            // Results are added in this order, so index 0 is the code, 1 the text and 2 the days.
            // If a later tag is missing, the earlier values are still returned and the list is
            // shorter.
            string[] responseInInt = { "<response_code>", "<response_text>", "<daysremaining>" };
            ArrayList alResponse = new ArrayList();

            try
            {
                foreach (String strResponse in responseInInt)
                {
                    int indexStart = xmlResponse.IndexOf(strResponse);
                    String strTextResponse = xmlResponse.Substring(indexStart + strResponse.Length, xmlResponse.IndexOf(strResponse.Insert(1, "/")) - (indexStart + strResponse.Length));
                    alResponse.Add(strTextResponse);
                }
            }
            catch (Exception ex)
            {
                ErrorLog.CreateLogFile("Activation-ReturnResponseText" + ex.Message);
            }

            return alResponse;
        }

        #endregion Methods
    }
}
