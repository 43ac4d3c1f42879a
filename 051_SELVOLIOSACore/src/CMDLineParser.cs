using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.InteropServices;
using System.Security.Cryptography;
using System.Text;
using System.Windows.Forms;

namespace SELVOLIO.SA.Core
{
    public class CMDLineParser
    {
        private class CMDArgument
        {
            public string KeyWord = "";
            public string Value = "";

            public CMDArgument(string keyWord, string value)
            {
                this.KeyWord = keyWord;
                this.Value = value;
            }
        }

        private static class TEST_CmdLineArgSplitter
        {
            public static string[] SplitArgs(string unsplitArgumentLine)
            {
                char[] parmChars = unsplitArgumentLine.ToCharArray();
                bool inQuotes = false;
                for (int i = 0; i < parmChars.Length; i++)
                {
                    if (parmChars[i] == '"')
                        inQuotes = !inQuotes;
                    if (!inQuotes && parmChars[i] == ' ')
                        parmChars[i] = '\n';
                }
                return (new string(parmChars)).Split(new char[] { '\n' }, StringSplitOptions.RemoveEmptyEntries);
            }
        }


        private static class TEST_Tokenizer
        {
            public static List<string> TokenizeCommandLineToList(string commandLine)
            {
                List<string> paramsList = new List<string>();
                StringBuilder currentParam = new StringBuilder(255);

                string[] commandLineSplitted = commandLine.Split(new Char[] { ' ' });
                for (int i = 0; i < commandLineSplitted.Length; i++)
                {
                    if (commandLineSplitted[i].StartsWith("\""))
                    {
                        currentParam.Append(commandLineSplitted[i].Substring(1));
                        int quotesCount = 0;
                        for (; quotesCount < commandLineSplitted[i].Length - 1; quotesCount++)
                        {
                            if (commandLineSplitted[i][commandLineSplitted[i].Length - 1 - quotesCount] != '"')
                                break;
                        }
                        while (quotesCount % 2 == 0 && i != commandLineSplitted.Length - 1)
                        {
                            quotesCount = 0;
                            i++;
                            for (; quotesCount < commandLineSplitted[i].Length; quotesCount++)
                            {
                                if (commandLineSplitted[i][commandLineSplitted[i].Length - 1 - quotesCount] != '"')
                                    break;
                            }
                            currentParam.Append(' ').Append(commandLineSplitted[i]);
                        }
                        // Remove ends of string quotes
                        if (quotesCount % 2 != 0)
                        {
                            currentParam.Remove(currentParam.Length - 1, 1);
                        }
                        currentParam.Replace("\"\"", "\"");
                    }
                    else
                    {
                        currentParam.Append(commandLineSplitted[i]);
                    }
                    if (!string.IsNullOrEmpty(currentParam.ToString().Trim()))
                        paramsList.Add(currentParam.ToString().Trim());
                    currentParam.Clear();
                }

                return paramsList;
            }

            public static string[] SplitArgs(string commandLine)
            {
                List<string> list = TokenizeCommandLineToList(commandLine);
                var array = list.ToArray<string>();
                return array;
            }
        }



        private static class CmdLineToArgvW
        {
            [DllImport("shell32.dll", SetLastError = true)]
            private static extern IntPtr CommandLineToArgvW([MarshalAs(UnmanagedType.LPWStr)] string lpCmdLine, out int pNumArgs);

            [DllImport("kernel32.dll")]
            private static extern IntPtr LocalFree(IntPtr hMem);

            public static string[] SplitArgs(string unsplitArgumentLine)
            {


                unsplitArgumentLine = unsplitArgumentLine.Replace("\\\"", "\r\"");

                int numberOfArgs;


                IntPtr ptrToSplitArgs = CommandLineToArgvW(unsplitArgumentLine, out numberOfArgs);
                if (ptrToSplitArgs == IntPtr.Zero)
                    throw new ArgumentException("Unable to split argument.", new Win32Exception());
                try
                {
                    string[] splitArgs = new string[numberOfArgs];

                    // ptrToSplitArgs is an array of pointers to null terminated Unicode strings.
                    // Copy each of these strings into our split argument array.
                    for (int i = 0; i < numberOfArgs; i++)
                    {
                        splitArgs[i] = Marshal.PtrToStringUni(Marshal.ReadIntPtr(ptrToSplitArgs, i * IntPtr.Size)).Replace("\r", "\\");
                    }
                    return splitArgs;
                }
                finally
                {
                    // Free memory obtained by CommandLineToArgW.
                    LocalFree(ptrToSplitArgs);
                }
            }
        }

        private class CMDLineCryptor
        {
            #region Private Membervariablen
            private byte[] _IV;
            // Hashwert
            private byte[] _key;
            private string _phrase = "";
            private enum TransformType
            {
                ENCRYPT,
                DECRYPT
            }
            #endregion

            #region Konstruktoren
            public CMDLineCryptor(string passPhrase)
            {
                _phrase = passPhrase;
                // Initialisierung von Key und IV (für AES wird IV=16Bytes benötigt)
                GenerateKey(_phrase);
            }
            #endregion

            #region Public Interface

            public string Phrase
            {
                get
                {
                    return _phrase;
                }
                set
                {
                    _phrase = value;
                    GenerateKey(_phrase);
                }
            }
            /// <summary>
            /// Daten verschlüsseln
            /// </summary>
            /// <param name="value">Daten, die verschlüsselt werden sollen</param>
            /// <param name="toBase64">Umwandeln in Base64?</param>
            /// <returns>Verschlüsselter string</returns>
            public string Encrypt(string value, bool toBase64)
            {
                if (!string.IsNullOrEmpty(value))
                {
                    byte[] input = UTF8Encoding.UTF8.GetBytes(value);
                    if (toBase64)
                    {
                        return Convert.ToBase64String(Transform(input, TransformType.ENCRYPT));
                    }
                    else
                    {
                        return UTF8Encoding.UTF8.GetString(Transform(input, TransformType.ENCRYPT));
                    }
                }
                else
                {
                    return "";
                }
            }
            /// <summary>
            /// Daten entschlüsseln
            /// </summary>
            /// <param name="value">Daten, die entschlüsselt werden sollen</param>
            /// <param name="fromBase64">Ist das input im Base64 format?</param>
            /// <returns>Entschlüsselter Wert</returns>
            public string Decrypt(string value, bool fromBase64)
            {
                if (!string.IsNullOrEmpty(value))
                {
                    byte[] input = fromBase64 ? Convert.FromBase64String(value) : UTF8Encoding.UTF8.GetBytes(value);
                    return UTF8Encoding.UTF8.GetString(Transform(input, TransformType.DECRYPT));
                }
                else
                {
                    return "";
                }
            }

            #endregion

            #region Private Methoden
            private void GenerateKey(string passPhrase)
            {
                _key = new byte[24];
                _IV = new byte[16];

                byte[] str = ASCIIEncoding.ASCII.GetBytes(passPhrase);

                SHA384Managed sha384 = new SHA384Managed();
                sha384.ComputeHash(str);
                byte[] b = sha384.Hash;

                for (int i = 0; i < 24; i++) _key[i] = b[i];
                for (int i = 24; i < 40; i++) _IV[i - 24] = b[i];
            }
            /// <summary>
            /// Allgemeine CryptoStream-Methode
            /// </summary>
            /// <param name="input">Daten, die bearbeitet werden sollen</param>
            /// <param name="transformType">Wir ver- oder entschlüsselt?</param>
            /// <returns>Verschlüsselter oder Entschlüsselter Wert</returns>
            private byte[] Transform(byte[] input, TransformType transformType)
            {
                CryptoStream cs = null;
                RijndaelManaged rijndael = null;
                ICryptoTransform transform = null;
                System.IO.MemoryStream ms = null;


                try
                {
                    rijndael = new RijndaelManaged();
                    rijndael.Key = _key;
                    rijndael.IV = _IV;

                    if (transformType == TransformType.ENCRYPT)
                    {
                        transform = rijndael.CreateEncryptor();
                    }
                    else
                    {
                        transform = rijndael.CreateDecryptor();
                    }

                    if (input != null && input.Length > 0)
                    {
                        ms = new System.IO.MemoryStream();
                        cs = new CryptoStream(ms, transform, CryptoStreamMode.Write);
                        cs.Write(input, 0, input.Length);
                        cs.FlushFinalBlock();
                        return ms.ToArray();
                    }
                    else
                    {
                        return null;
                    }
                }
                catch (CryptographicException)
                {
                    throw new CryptographicException("Daten können nicht entschlüsselt werden (ungültiges Passwort)");
                }
                finally
                {
                    try
                    {
                        if (rijndael != null) rijndael.Clear();
                        if (transform != null) transform.Dispose();
                        if (cs != null) cs.Close();
                        if (ms != null) ms.Close();
                    }
                    catch { }
                }
            }
            #endregion
        }

        private string _commandLine;
        private Dictionary<string, string> _arguments;

        #region Overloads

        /// <summary>
        /// Instanziert einen neuen CommandLineParser, wertet die übergebene CommandLine aus
        /// </summary>
        public CMDLineParser()
        {
            string commandLine = Environment.CommandLine;
            var splitted = new List<string>();
            this._commandLine = commandLine;
            this._arguments = new Dictionary<string, string>();

            if (!string.IsNullOrEmpty(commandLine))
            {
                splitted.AddRange(CmdLineToArgvW.SplitArgs(commandLine));
            }

            this.Parse(splitted.ToArray());
        }

        /// <summary>
        /// Instanziert einen neuen CommandLineParser, wertet die übergebene CommandLine aus.
        /// </summary>
        /// <param name="commandLine">Die zu parsende Commandline</param>

        public CMDLineParser(string commandLine)
        {
            var splitted = new List<string>();
            _commandLine = commandLine;
            _arguments = new Dictionary<string, string>();

            splitted.Add(Application.ExecutablePath);

            if (!string.IsNullOrEmpty(commandLine))
            {
                splitted.AddRange(CmdLineToArgvW.SplitArgs(commandLine));
            }

            this.Parse(splitted.ToArray());
        }

        /// <summary>
        /// Instanziert einen neuen CommandLineParser, wertet die durch einen Trenner(string, char) getrennt übergebene CommandLine als String-Array aus.
        /// </summary>
        /// <param name="commandLineArgs">Die zu parsende Commandline</param>
        public CMDLineParser(string[] commandLineArgs)
        {
            var splitted = new List<string>();

            _commandLine = (commandLineArgs != null && commandLineArgs.Length > 0) ? string.Join(" ", commandLineArgs) : "";
            _arguments = new Dictionary<string, string>();

            splitted.Add(Application.ExecutablePath);

            if (commandLineArgs != null && commandLineArgs.Length > 0)
                splitted.AddRange(commandLineArgs);


            this.Parse(splitted.ToArray());
        }
        #endregion

        #region Properties

        /// <summary>
        /// Liefert eine Liste mit den Argumenten der Commandline
        /// </summary>
        public Dictionary<string, string> Arguments
        {
            get { return this._arguments; }
        }

        /// <summary>
        ///  Gibt die CommandLine des Programms zurück. (inkl Programmpfad beim Start per Doppelklick, OHNE Programmpfad, wenn parser(commandline) verwendet wird)
        /// </summary>
        public string CommandLine
        {
            get
            {
                return this._commandLine;
            }
        }
        #endregion

        #region Public Methodes

        /// <summary>
        /// Erstellt einen verschlüsselten für die CommandLine geeigneten CommandLine-Wert
        /// </summary>
        /// <param name="value">Wert der für die CommandLine ver- und umgewandelt werden soll</param>
        /// <param name="password">Passwort mit dem der übergebene Wert ver- und umgewandelt werden soll (sollten die Werte zwischen PGMs, die Parameter austauschen, übereinstimmen)</param>
        /// <returns></returns>
        public static string CreateEncryptedCommandLineArgumentValue(string value, string password)
        {
            return new CMDLineCryptor(password).Encrypt(value, true);
        }
        public static string DecryptCommandLineArgumentValue(string value, string password)
        {
            string returnValue = "";
            if (!string.IsNullOrEmpty(value))
            {
                returnValue=new CMDLineCryptor(password).Decrypt(value, true);
            }
            return returnValue;
        }

        /// <summary>
        /// Gibt den value eines Key-Value-Paar zurück
        /// </summary>
        /// <param name="keyWord">Schlüsselwort ('key=' wird automatisch erkannt und erstezt)</param>
        /// <param name="defaultValue">Gibt einen dafault-Wert zurück, wenn der Key nicht existiert</param>
        /// <returns>Wert aus dem key-value-Paar</returns>
        public string GetCommandLineArgumentValue(string keyWord, string defaultValue)
        {
            var returnValue = defaultValue;

            var result = (from n in this._arguments
                          where n.Key.Equals(keyWord, StringComparison.InvariantCultureIgnoreCase)
                          select n).FirstOrDefault();

            returnValue = result.Key != null ? result.Value : defaultValue;

            return returnValue;
        }

        public string GetCommandLineArgumentValue(string keyWord, string defaultValue, string password)
        {
            string returnValue = defaultValue;
            var val = GetCommandLineArgumentValue(keyWord, "");
            if (!string.IsNullOrEmpty(val))
            {
                returnValue = DecryptCommandLineArgumentValue(val, password);
            }
            return returnValue;
        }

        /// <summary>
        /// Gibt den value eines Key-Value-Paar zurück
        /// </summary>
        /// <param name="keyWord">Schlüsselwort ('key=' wird automatisch erkannt und erstezt)</param>
        /// <param name="defaultValue">Gibt einen dafault-Wert zurück, wenn der Key nicht existiert</param>
        /// <returns>Wert aus dem key-value-Paar, wenn gestzt mappt true, bzw. defaultValue</returns>
        public bool GetCommandLineArgumentValue(string keyWord, bool defaultValue)
        {
            var returnValue = defaultValue;

            var result = (from n in this._arguments
                          where n.Key.Equals(keyWord, StringComparison.InvariantCultureIgnoreCase)
                          select n).FirstOrDefault();

            if (result.Key != null)
            {
                bool b = false;
                if (!string.IsNullOrEmpty(result.Value) && bool.TryParse(result.Value, out b)) returnValue = b;
                else returnValue = true;
            }

            return returnValue;
        }

        public string GetDefaultValue()
        {
            var returnValue = "";

            foreach (var item in this._arguments)
            {
                if (string.IsNullOrEmpty(item.Key))
                {
                    returnValue = item.Value ?? "";
                    break;
                }
            }

            return returnValue;
        }
        #endregion

        #region Public Methodes

        /// <summary>
        /// Gibt  zurück, ob der key gesetzt ist. (Bsp: pgm.exe [-reset]) )
        /// </summary>
        /// <param name="keyWord">Schlüsselwort ('key=' wird automatisch erkannt und erstezt)</param>
        /// <returns>Wert aus dem key-value-Paar</returns>
        public bool IsCommandLineArgumentSet(string keyWord)
        {
            var result = false;
            var keyValue = this._arguments.Where(n => n.Key.Equals(keyWord, StringComparison.InvariantCultureIgnoreCase)).FirstOrDefault();

            if (keyValue.Key != null)
                result = true;

            return result;
        }
        #endregion

        #region Private Methodes
        /// <summary>
        /// Übergebene CommandLine parsen
        /// </summary>
        /// <param name="commandLineArguments">erhält die CommandLine als string-Array</param>
        private void Parse(string[] commandLineArguments)
        {
            string[] args = commandLineArguments;
            this._arguments.Clear();

            if (args.Length > 1)
            {
                for (int n = 1; n < args.Length; n++)
                {
                    var arg = this.ParseArgument(args[n]);

                    if (arg != null) this._arguments.Add(arg.KeyWord, arg.Value);
                }

            }
        }

        /// <summary>
        /// Ein Argument aus einem Rohstring herauslösen
        /// </summary>
        /// <param name="argument">zu parsendes Argument als string</param>
        /// <returns>parsetes Argument</returns>
        /// <remarks>Wurde ein leeres Argument übergeben oder ist das Argument = null wird null zurück gegeben!</remarks>
        private CMDArgument ParseArgument(string argument)
        {
            if (string.IsNullOrEmpty(argument) || argument.Trim().Length == 0)
                return null;

            argument = argument.Trim();
            var delimiterPosition = argument.IndexOf("=");

            // keine Delimiter vorhanden und Argument beginnt mit "/"
            if (delimiterPosition == -1 && argument.StartsWith("/"))
                return new CMDArgument(argument, "");

            // kein Delimiter -> nur Value vorhanden
            if (delimiterPosition == -1)
                return new CMDArgument("", argument);

            // Delimiter am Ende -> es wurde nur ein Keyword übergeben ohne Value
            if (delimiterPosition == (argument.Length - 1))
                return new CMDArgument(argument.Substring(0, argument.Length - 1), "");


            // Key und Value übergeben
            var key = argument.Substring(0, delimiterPosition).Trim();
            var value = argument.Substring(delimiterPosition + 1).Trim();

            return new CMDArgument(key, value);
        }
        #endregion

        #region Overrides

        /// <summary>
        /// Ausgabe der CommandLine als string
        /// </summary>
        /// <returns>Liefert die CommandLine als string zurück</returns>
        public override string ToString()
        {
            return this._commandLine;
        }
        #endregion
    }
}
