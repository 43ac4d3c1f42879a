/*
 * Serializable copy of the SQL Server connection settings held by the runtime's RAPlatz object.
 * Load fills a new instance from it and keeps the field defaults when no RAPlatz is present.
 * DataSource derives the server address from ServerName and InstanceName; it is computed on each
 * read and marked XmlIgnore, so it is never stored.
 */
using System;
using System.Xml.Serialization;
using galvolin.common.contracts;
using galvolin.common.ramain;

namespace SELVOLIO.Central
{
    /// <summary>
    /// Serialisierbare Informationen von RMs eigenem Objektmodell
    /// </summary>
    [Serializable]
    public class RMSQLServerInfo
    {
        public RMSQLServerInfo()
        {
        }

        string _serverName = "";
        string _instanceName = "";
        bool _integratedSecurity = false;
        string _saName = "";
        string _saPassword = "";
        string _userName = "";
        string _userPassword = "";
        int _sqlServerPort = 0;
        string _sqlServerIP = "";
        string _sqlMachineName = "";
        string _sqlPoolName = "";


        public string ServerName
        {
            get { return _serverName; }
            set { _serverName = value; }
        }


        public string InstanceName
        {
            get { return _instanceName; }
            set { _instanceName = value; }
        }


        public bool IntegratedSecurity
        {
            get { return _integratedSecurity; }
            set { _integratedSecurity = value; }
        }


        [XmlIgnore]
        public string DataSource
        {
            get
            {
                // The instance is appended with a backslash unless it is empty or already
                // contained in the server name. Example: "SRV" and "SQLEXPRESS" give
                // "SRV\SQLEXPRESS", while "SRV\SQLEXPRESS" with the same instance stays as it is.
                // Trim removes spaces and backslashes at either end, so "SRV\" alone becomes
                // "SRV".
                string s = (string.IsNullOrEmpty(_instanceName) || _serverName.Contains(_instanceName)) ? "{0}" : "{0}\\{1}";
                return string.Format(s, _serverName, _instanceName).Trim(new char[] { ' ', '\\' });
            }
        }



        public string SAName
        {
            get { return _saName; }
            set { _saName = value; }
        }

        
        public string SAPassword
        {
            get { return _saPassword; }
            set { _saPassword = value; }
        }


        public string UserName
        {
            get { return _userName; }
            set { _userName = value; }
        }


        public string UserPassword
        {
            get { return _userPassword; }
            set { _userPassword = value; }
        }


        public int SQLServerPort
        {
            get { return _sqlServerPort; }
            set { _sqlServerPort = value; }
        }


        public string SQLServerIP
        {
            get { return _sqlServerIP; }
            set { _sqlServerIP = value; }
        }


        public string SQLMachineName
        {
            get { return _sqlMachineName; }
            set { _sqlMachineName = value; }
        }


        public string SQLPoolName
        {
            get { return _sqlPoolName; }
            set { _sqlPoolName = value; }
        }




        public static RMSQLServerInfo Load()
        {
            var result = new RMSQLServerInfo();
            galvolin.common.ramain.RAclsPlatz platz = RMHelper.RMRuntime.RAPlatz;
            // Without a RAPlatz the result keeps its defaults: empty strings, port 0 and no
            // integrated security.
            if (platz != null)
            {   
                result.ServerName = platz.sSQLServerName;
                result.InstanceName = platz.sSQLInstanceName;
                // Integrated security is set only for the Windows authentication mode.
                result.IntegratedSecurity = platz.SQLAuthentifizierungsMode == RASQLAuthentifizierung.Windows;
                
                // Null user names and passwords become empty strings; the remaining values are
                // copied unchanged.
                result.SAName = platz.sSQL_sa_Name ?? "";
                result.SAPassword = platz.sSQL_sa_PWD ?? "";
                result.UserName = platz.sSQLServerBenutzer ?? "";
                result.UserPassword = platz.sSQLServerPWD ?? "";
                result.SQLMachineName = platz.sSQLComputerName;
                result.SQLServerIP = platz.sSQLServerIP;
                result.SQLServerPort = platz.lSQLServerPort;
                result.SQLPoolName = platz.sSQLPoolName;
            }
            return result;
        }
    }
}
