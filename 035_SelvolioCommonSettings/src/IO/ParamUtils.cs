using System;
using galvolin.common.ramain;

namespace Selvolio.Common.Settings.IO
{
    /// <summary>
    /// Class containing utilities to read or write values like addons to a parameter file.
    /// </summary>
    public static class ParamUtils
    {

        /// <summary>
        /// Checks if an additional content is set on a parameter. By default, the parameter is located in the DAT directory,
        /// the parameter can be set in another location if a path is passed. 
        /// Can return false or true or null when an error occurs
        /// </summary>
        /// <exception cref="System.ArgumentException"></exception>
        public static bool? IsSet(int parameter, string partOfContent, string poolOrDatPath = null, int? userNumber = null)
        {
            // Null means the parameter could not be read, which is distinct from false.
            if (string.IsNullOrWhiteSpace(partOfContent))
                throw new System.ArgumentException("partOfContent must not be empty");
            return ReadParam(parameter, poolOrDatPath, userNumber)?.Contains(partOfContent);
        }


        /// <summary>
        /// Sets the value of a parameter to contain or not contain an additional content depending on bool setParameter.
        /// If setParameter is true the auxilaryContent is set, otherwise the value is removed from the parameter's content.
        /// </summary>
        /// <exception cref="System.ArgumentException"></exception>
        public static bool SetTo(int parameter, string partOfContent, bool setParameter, string poolOrDatPath = null, int? userNumber = null)
        {

            // An empty part would always be contained and could not be removed, so it is rejected.
            if (string.IsNullOrWhiteSpace(partOfContent)) throw new System.ArgumentException("partOfContent must not be empty");
            if (setParameter)
            {
                return Set(parameter, partOfContent, poolOrDatPath, userNumber);
            }
            else
            {
                return Unset(parameter, partOfContent, poolOrDatPath, userNumber);
            }
        }

        private static bool Set(int parameter, string partOfContent, string poolOrDatPath = null, int? userNumber = null)
        {
            var funcUnipParam = ReadParam(parameter, poolOrDatPath, userNumber);
            if (funcUnipParam == null) return false;
            if (funcUnipParam.Contains(partOfContent)) return true;
            // Content is appended with no separator, so the caller's part must carry its own
            // delimiter.
            funcUnipParam += partOfContent;
            return WriteParam(parameter, funcUnipParam, poolOrDatPath, userNumber);
        }

        /// <summary>
        /// Sets a parameter to not contain the content of a string. 
        /// </summary>
        private static bool Unset(int parameter, string partOfContent, string poolOrDatPath = null, int? userNumber = null)
        {
            string funcUnipParam = ReadParam(parameter, poolOrDatPath, userNumber);
            if (funcUnipParam == null) return false;
            if (!funcUnipParam.Contains(partOfContent)) return true;
            // Removes every occurrence, including matches inside longer content.
            funcUnipParam = funcUnipParam.Replace(partOfContent, "");
            return WriteParam(parameter, funcUnipParam, poolOrDatPath, userNumber);
        }
        
        /// <summary>
        /// Reads a parameter from the DAT. 
        /// </summary>
        /// <returns>The parameter content</returns>
        public static string ReadParam(int parameter, string poolOrDatPath = null, int? userNumber = null)
        {
            string content = null;
            int result;
            // Each combination of optional path and user number maps to its own runtime overload.
            if(poolOrDatPath == null && userNumber == null)
            {
                result = RARuntime.Instance.RADatDollarEx(parameter, ref content);
            }
            else if(userNumber == null)
            {
                result = RARuntime.Instance.RADatDollarEx(parameter, ref content, poolOrDatPath);
            }
            else if(poolOrDatPath == null)
            {
                result = RARuntime.Instance.RADatDollarEx(parameter, ref content, userNumber.Value);
            }
            else
            {
                result = RARuntime.Instance.RADatDollarEx(parameter, ref content, poolOrDatPath, userNumber.Value);
            }
            // Any nonzero runtime result is treated as failure and hidden behind null.
            if (result != 0)
            {
                return null;
            }
            return content;
        }

        /// <summary>
        /// Writes a parameter content.
        /// </summary>
        public static bool WriteParam(int parameter, string content, string poolOrDatPath = null, int? userNumber = null)
        {
            int result;
            if(poolOrDatPath == null && userNumber == null)
            {
                result = RARuntime.Instance.RAWriteDatDollarEx(parameter, content);
            }
            else if(userNumber == null)
            {
                 result = RARuntime.Instance.RAWriteDatDollarEx(parameter, content, poolOrDatPath);
            }
            else if(poolOrDatPath == null)
            {
                result = RARuntime.Instance.RAWriteDatDollarEx(parameter, content, userNumber.Value);
            }
            else
            {
                result = RARuntime.Instance.RAWriteDatDollarEx(parameter, content, poolOrDatPath, userNumber.Value);
            }
            // The runtime reports success as 0.
            return result == 0;
        }

    }
}
