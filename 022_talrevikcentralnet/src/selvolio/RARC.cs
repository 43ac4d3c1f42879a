/*
 * Queries the rarckdnr SOAP service through a client from rarckdnr_ClientFactory and reads the XML
 * string it returns. GetRARCKundennummer yields only the customer number, or an empty string with
 * a reason in errorText. GetRARCStatus always returns a RARCStatus, filled as far as the answer
 * allows, and reports problems through errorText or the status itself. Both methods replace a
 * fixed alias script password before calling the service, and both catch service, parse and
 * element errors instead of throwing.
 */
using System;
using System.Xml;

using talrevik.central.net.selvolio.rarckdnr;
using talrevik.central.net.selvolio.Data;




namespace talrevik.central.net.selvolio
{
    public static class RARC
    {
        public static bool UseHttps = true;

        /// <summary>
        /// 取得RARC Kundennummer
        /// </summary>
        public static string GetRARCKundennummer(string scriptPw, string onlineId, string onlinePw, out string errorText)
        {
            // The comparison is case-sensitive; any other value is passed to the service
            // unchanged.
            if (scriptPw.Equals("<SCRIPT_PASSWORD_ALIAS>"))
            {
                scriptPw = "<SCRIPT_PASSWORD>";
            }

            errorText = "";

            string request = "oc_statuschk.asp?sScriptPwd=" + scriptPw + "&mitgliedid=" + Uri.EscapeDataString(onlineId) + "&pwd=" + Uri.EscapeDataString(onlinePw);
            string webData = "";
            
            /*------------------------web Service-------------------------------*/

            try
            {
                rarckdnrSoapClient client = rarckdnr_ClientFactory.CreateClient();
                // A non-numeric onlineId makes Convert.ToInt32 throw; that is caught below like a
                // service error and leaves an empty result.
                webData = client.holeRARCBenutzerDaten(Convert.ToInt32(onlineId), onlinePw, scriptPw);
            }
            catch (Exception e)
            {
                webData = "";
                errorText= e.ToString();
            }
            /*-----------------------------------------------------------------------------*/
            if (webData == "")
            {
                // An empty answer returns empty, and errorText stays blank unless the call threw.
                return "";
            }
             

            XmlDocument xmlDoc = new XmlDocument();
            try
            {
                xmlDoc.LoadXml(webData);
            }
            catch (Exception e)
            {
                // The raw answer goes into errorText together with the exception.
                errorText = "Fehler bei Laden der xml Daten:\r\n" + webData + "\r\n\r\n" + e.ToString();
                return "";
            }



            // An answer without KDNR (or FEHLERTEXT) is a failure like the others: empty result,
            // the exception text in errorText.
            string kdNr;
            try
            {
                kdNr = xmlDoc.GetElementsByTagName("KDNR")[0].InnerText;

                // An empty KDNR is returned as is, with the service's FEHLERTEXT as the reason.
                if (kdNr == "")
                {
                    errorText = xmlDoc.GetElementsByTagName("FEHLERTEXT")[0].InnerText;
                }
            }
            catch (Exception e)
            {
                errorText = e.ToString();
                return "";
            }

            return kdNr;
        }

        /// <summary>
        /// 取得RARC狀態訊息
        /// </summary>
        public static RARCStatus GetRARCStatus(string scriptPw, string raeNummer, string raePw, out string errorText)
        {
            errorText = "";
            if (scriptPw.Equals("<SCRIPT_PASSWORD_ALIAS>"))
            {
                scriptPw = "<SCRIPT_PASSWORD>";
            }

            // Created before the call so that every return path, including failures, yields a
            // status object.
            RARCStatus status = new RARCStatus(raeNummer, raePw);

            try
            {
                /*------------------------web Service-------------------------------*/

                rarckdnrSoapClient client = rarckdnr_ClientFactory.CreateClient();
                // Errors from here on, including a non-numeric raeNummer or a missing XML element
                // below, land in the outer catch and leave the status filled only up to that
                // point.
                string webData = client.HoleBenutzerStatus(Convert.ToInt32(raeNummer), raePw, scriptPw);
                

                if (!string.IsNullOrEmpty(webData))
                {
                    XmlDocument xmlDoc = new XmlDocument();
                    try
                    {
                        xmlDoc.LoadXml(webData);
                    }
                    catch (Exception e)
                    {
                        errorText = "Fehler bei Laden der xml Daten:\r\n" + webData + "\r\n\r\n" + e.ToString();
                        return status;
                    }



                    // All six product rights share one value: 1 when RAERECHERCHE is exactly
                    // "True", otherwise 2, so a lower-case "true" gives 2.
                    int accessRights = 2; 



                    status.KdNr = xmlDoc.GetElementsByTagName("KDNR")[0].InnerText;



                    if (xmlDoc.GetElementsByTagName("RAERECHERCHE")[0].InnerText == "True")
                    {
                        accessRights = 1;
                    }



                    status.StateAdrChk = (RARCStatus.eAccessRights)accessRights;
                    status.StateCEG = (RARCStatus.eAccessRights)accessRights;
                    status.StateEEMA = (RARCStatus.eAccessRights)accessRights;
                    status.StateEMA = (RARCStatus.eAccessRights)accessRights;
                    status.StateSMS = (RARCStatus.eAccessRights)accessRights;
                    status.StateUmzugsDB = (RARCStatus.eAccessRights)accessRights;
                    // The checks below run in order and later ones win: a blocked licensee who is
                    // also a blocked member ends as MemberBlocked, and an empty KDNR turns any
                    // state into Unknown.
                    status.UserState = RARCStatus.eMitgliedStatus.Ok;



                    if (xmlDoc.GetElementsByTagName("LIZENZNEHMER_GESPERRT")[0].InnerText == "True")
                    {
                        status.UserState = RARCStatus.eMitgliedStatus.LicenseeBlocked;
                    }
                    if (xmlDoc.GetElementsByTagName("BENUTZER_GESPERRT")[0].InnerText == "True")
                    {
                        status.UserState = RARCStatus.eMitgliedStatus.MemberBlocked;
                    }
                    if (status.KdNr == "")
                    {
                        // The service's error text goes into the status, not into errorText.
                        status.ErrorMessage = xmlDoc.GetElementsByTagName("FEHLERTEXT")[0].InnerText;
                        status.UserState = RARCStatus.eMitgliedStatus.Unknown;
                    }
                }
                else
                {
                    // The status is returned without any fields taken from an answer.
                    errorText = "Leere Antwort vom Server";
                }
                /*-----------------------------------------------------------------------------*/

            }
            catch (Exception e)
            {
                errorText = e.ToString();
               

            }
            return status;
        }

        private static int StringToInt(string s, int defaultValue)
        {
            int i = 0;
            if (!int.TryParse(s, out i))
            {
                i = defaultValue;
            }
            return i;
        }
    }
}
