using System;
using System.Collections.Generic;
using System.Linq;
using Selvolio.Common.Settings;
using Selvolio.Common.Settings.DynaMenge;
using Selvolio.Common.Settings.Exceptions;
using Selvolio.Common.Settings.Modifiables;
using Selvolio.CommonLib;

namespace Selvolio.Common.Settings.IO
{
    /// <summary>
    /// Central location for commonly used SettingIO-Routines
    /// </summary>
    public static class SettingIOUtils
    {
        /// <summary>
        /// Creates a new SettingIO containing all the SettingIO which are passed. Calling "Load" on this new SettingIO
        /// will invoke the "Load Routines" that are stored in the individual SettingIO's in the order determined by parameters position.
        /// Calling "Save" on the new SettingIO will call the "Save Routines" stored in the passed SettingIO's also in order determined by
        /// the parameters position. 
        /// Each SettingIO will be used in the order that the passed parameters are in.
        /// </summary>
        /// <param name="individualsInExecutionOrder"></param>
        /// <returns></returns>
        public static SettingIO BuildBulkSettingIO(params SettingIO[] individualsInExecutionOrder)
        {
            // Helper List so the Affected Settings Property has no routine computation but is just a property returning a list
            var affectedSettings = individualsInExecutionOrder.SelectMany(settingIO => settingIO.AffectedSettings).Distinct().ToList();

            // Load and Save both run every individual SettingIO even after one fails, because the
            // results are combined with a non-short-circuiting &=. The bulk result is true only if
            // all of them succeeded.
            return new SettingIO
            (
                // Loading routine is just invoking all loading routines from the individual SettingIO's insert order
                loadHandler: () =>
                {
                    bool result = true;
                    foreach (var settingIO in individualsInExecutionOrder)
                    {
                        // Using &= instead of && keeps later loaders running after an earlier one
                        // returns false.
                        result &= settingIO.Load();
                    }

                    return result;
                },
                //Saving routine is the same but for for saving
                saveHandler: () =>
                {
                    bool result = true;
                    foreach (var settingIO in individualsInExecutionOrder)
                    {
                        // Every save routine runs, even after a failed one, so that one bad store
                        // does not block the others.
                        result &= settingIO.Save();
                    }

                    return result;
                },
                affectedSettings: affectedSettings
            );
        }


        /// <summary>
        /// Allows you to quickly create a SettingIO that exchanges a bool with an ini-store.
        /// </summary>
        /// <param name="setting"></param>
        /// <param name="iniFile"></param>
        /// <param name="section"></param>
        /// <param name="key"></param>
        /// <param name="defaultIfLoadFailed"></param>
        /// <param name="trueValue"></param>
        /// <param name="falseValue"></param>
        /// <returns></returns>
        public static SettingIO BuildBooleanSettingIO(ISetting<bool> setting, string iniFile, string section, string key, bool defaultIfLoadFailed = false, string trueValue = "J", string falseValue = "N")
        {
            // Only exact, case-sensitive matches of trueValue or falseValue convert. Any other
            // string yields null, but isValid rejects such strings first, so the loader falls back
            // to the default.
            Func<string, object> fromIniValue = str =>
            {
                if (str == trueValue)
                {
                    return true;
                }

                if (str == falseValue)
                {
                    return false;
                }

                return null;
            };

            Func<object, string> toIniValue = obj =>
            {
                // A value that is not a bool writes null through IniUtils.Write.
                if (!(obj is bool))
                {
                    return null;
                }

                return (bool)obj ? trueValue : falseValue;
            };

            Predicate<string> isValid = s =>
                s == trueValue
                || s == falseValue;

            return BuildSettingIO(setting, iniFile, section, key, defaultIfLoadFailed, fromIniValue, toIniValue, isValid);
        }


        /// <summary>
        /// Unparsable text becomes defaultIfLoadFailed inside the converter. Such text already
        /// fails isValidStore, though, so the loader applies the default and returns false before
        /// the converter runs.
        /// </summary>
        public static SettingIO BuildDecimalSettingIO(ISetting<decimal?> setting, string iniFile, string section, string key,
                                                decimal? defaultIfLoadFailed = 0.0m)
        {
            Func<string, object> fromIniValue = str =>
            {
                decimal result;
                // decimal.TryParse uses the current culture, so the separator read back depends on
                // the machine's culture settings.
                if (!decimal.TryParse(str, out result))
                {
                    return defaultIfLoadFailed;
                }

                return result;
            };

            Func<object, string> toIniValue = obj =>
            {
                if (!(obj is decimal))
                {
                    return null;
                }

                // "G29" writes every significant digit without trailing zeros, for example 1.50m
                // becomes "1.5".
                return ((decimal)obj).ToString("G29");
            };

            Predicate<string> isValidStore = str =>
            {
                decimal x;
                return decimal.TryParse(str, out x);
            };

            return BuildSettingIO(setting, iniFile, section, key, defaultIfLoadFailed, fromIniValue, toIniValue, isValidStore);
        }


        /// <summary>
        /// Allows you to quickly create a SettingIO that exchanges an integer with an ini-store.
        /// </summary>
        public static SettingIO BuildIntSettingIO(ISetting<int?> setting, string iniFile, string section, string key,
                                                int? defaultIfLoadFailed = 0)
        {
            // The fallback here is reached only when isValidStore is bypassed. Normally invalid
            // text never gets this far.
            Func<string, object> fromIniValue = str =>
            {
                int result;
                if (!int.TryParse(str, out result))
                {
                    return defaultIfLoadFailed;
                }

                return result;
            };

            Func<object, string> toIniValue = obj =>
            {
                // The as-cast to int? yields null for any non-int value, including a boxed null,
                // and a null value writes null.
                var value = obj as int?;
                if (!value.HasValue)
                {
                    return null;
                }

                return value.Value.ToString();
            };

            Predicate<string> isValidStore = str =>
            {
                int x;
                return int.TryParse(str, out x);
            };

            return BuildSettingIO(setting, iniFile, section, key, defaultIfLoadFailed, fromIniValue, toIniValue, isValidStore);
        }

        /// <summary>
        /// Allows you to quickly create a SettingIO that exchanges an Enumeration with an ini-store.
        /// </summary>
        public static SettingIO BuildEnumSettingIO<T>(ISetting<T> setting, string iniFile, string section, string key,
            IDictionary<T, string> stringRepresentation, T defaultIfLoadFailed = default(T))
            where T : struct, IComparable
        {
            // The mapping is copied, so later changes to the caller's dictionary do not affect
            // this SettingIO.
            var dict = new Dictionary<T, string>(stringRepresentation);

            Func<string, object> fromIniValue = str =>
            {
                var trimmedStr = str?.Trim();
                // FirstOrDefault returns a default pair when nothing matches. The second
                // comparison below tells a real match apart from that default.
                var match = dict.FirstOrDefault(
                    kvp => string.Equals(kvp.Value, trimmedStr, StringComparison.InvariantCultureIgnoreCase));
                // If the default pair's null Value equals a null trimmedStr, the default key comes
                // back instead of defaultIfLoadFailed.
                if (string.Equals(match.Value, trimmedStr, StringComparison.InvariantCultureIgnoreCase))
                    return match.Key;

                return defaultIfLoadFailed;

            };

            Func<object, string> toIniValue = x =>
            {
                if (x is T)
                {
                    var data = (T)x;

                    string iniValue;
                    if (dict.TryGetValue(data, out iniValue))
                    {
                        return iniValue;
                    }
                }
                return null;
            };

            // Matching trims the text and ignores case, for example " yes " matches "YES".
            Predicate<string> isValidStore = str =>
            {
                var trimmedStr = str?.Trim();
                return dict.Values.Any(v => string.Equals(v, trimmedStr, StringComparison.InvariantCultureIgnoreCase));
            };

            return BuildSettingIO(setting, iniFile, section, key, defaultIfLoadFailed, fromIniValue, toIniValue, isValidStore);
        }




        /// <summary>
        /// Allows you to quickly build a SettingIO, that exchanges string representations between data and ini-store.
        /// </summary>
        /// <typeparam name="T">Type which is stored and loaded in the setting.</typeparam>
        /// <param name="setting"></param>
        /// <param name="iniFile"></param>
        /// <param name="section"></param>
        /// <param name="key"></param>
        /// <param name="defaultIfLoadFailed">Value if setting could not be loaded from ini store.</param>
        /// <param name="fromIniValue">Function that converts a string value to the fitting data. Should throw a InvalidValueException, if the value cannot be converted.</param>
        /// <param name="toIniValue">Function that converts the setting's value to the desired string that should be put to the ini store</param>
        /// <param name="isIniValueValid">Predicate to validate string values. If returns false, the value will not be loaded.</param>
        /// <returns></returns>
        public static SettingIO BuildSettingIO<T>(ISetting setting, string iniFile, string section, string key,
                                                T defaultIfLoadFailed, Func<string, object> fromIniValue = null,
                                                Func<object, string> toIniValue = null, Predicate<string> isIniValueValid = null)
        {
            // The SettingIO affects exactly one setting, so IOContainer tracks dirtiness for that
            // setting alone.
            return new SettingIO(
                BuildIniLoader(setting, iniFile, section, key, defaultIfLoadFailed, fromIniValue, isIniValueValid),
                BuildIniWriter(setting, iniFile, section, key, toIniValue),
                new ISetting[] { setting });
        }

        /// <summary>
        /// Allows you to quickly build a SettingIO, that exchanges string representations between data and ini-store.
        /// </summary>
        /// <typeparam name="T">Type which is stored and loaded in the setting.</typeparam>
        /// <param name="setting"></param>
        /// <param name="iniFile"></param>
        /// <param name="section"></param>
        /// <param name="key"></param>
        /// <param name="defaultIfLoadFailed">Value if setting could not be loaded from ini store.</param>
        /// <param name="fromIniValue">Function that converts a string value to the fitting data. Should throw a InvalidValueException, if the value cannot be converted.</param>
        /// <param name="toIniValue">Function that converts the setting's value to the desired string that should be put to the ini store</param>
        /// <param name="isIniValueValid">Predicate to validate string values. If returns false, the value will not be loaded.</param>
        /// <returns></returns>
        public static SettingIO BuildSettingIO<T>(ISetting setting, string iniFile, string section, string key,
                                                  Func<T> defaultIfLoadFailed, Func<string, object> fromIniValue = null,
                                                  Func<object, string> toIniValue = null, Predicate<string> isIniValueValid = null)
        {
            // This overload takes a factory, so the default is evaluated anew on every failed load
            // instead of once at build time.
            return new SettingIO(
                BuildIniLoader(setting, iniFile, section, key, defaultIfLoadFailed, fromIniValue, isIniValueValid),
                BuildIniWriter(setting, iniFile, section, key, toIniValue),
                new ISetting[] { setting }
                );
        }


        /// <summary>
        /// Builds a LoadingDelegate, that sets a given setting's value to one retrieved from an IniStore given a section and a key.
        /// </summary>
        /// <typeparam name="T">Type which is stored and loaded in the setting.</typeparam>
        /// <param name="setting">Target setting where the value from the ini file will be stored.</param>
        /// <param name="iniFile">Path of the IniStore.</param>
        /// <param name="section">Section name of the data.</param>
        /// <param name="key">Key of the value.</param>
        /// <param name="settingDefaultValue">Default value in case the ini file value could not be loaded.</param>
        /// <param name="fromIniValue">Function that converts a string value to the fitting data. Should throw a InvalidValueException, if the value cannot be converted.</param>
        /// <param name="isIniValueValid">Predicate to validate string values. If returns false, the value will not be loaded.</param>
        public static Func<bool> BuildIniLoader<T>(ISetting setting, string iniFile, string section, string key, T settingDefaultValue,
                                                 Func<string, object> fromIniValue = null, Predicate<string> isIniValueValid = null)
        {
            return () =>
            {
                // Without a converter, Convert.ChangeType to T is used. It can throw exceptions
                // such as FormatException, which the catch below does not handle and so propagate.
                var fromIniValueConvert = fromIniValue ?? SimpleConvert<T>;

                var isValid = isIniValueValid ?? (_ => true);

                var iniValue = IniUtils.Read(iniFile, section, key);

                // A missing key or a rejected value still writes the default into the setting, so
                // the setting is never left unloaded. The false result marks it dirty in
                // IOContainer.
                if (iniValue == null || !isValid(iniValue))
                {
                    setting.Value = settingDefaultValue;
                    return false;
                }

                try
                {
                    // Only InvalidValueException is turned into a default plus false. Other
                    // exceptions from the converter or the setter escape the loader.
                    setting.Value = fromIniValueConvert(iniValue);
                    return true;
                }
                catch (InvalidValueException)
                {
                    setting.Value = settingDefaultValue;
                    return false;
                }
            };
        }

        public static Func<bool> BuildIniLoader<T>(ISetting setting, string iniFile, string section, string key, Func<T> settingDefaultValue,
                                                 Func<string, object> fromIniValue = null, Predicate<string> isIniValueValid = null)
        {
            return () =>
            {
                var fromIniValueConvert = fromIniValue ?? SimpleConvert<T>;

                var isValid = isIniValueValid ?? (_ => true);

                var iniValue = IniUtils.Read(iniFile, section, key);

                if (iniValue == null || !isValid(iniValue))
                {
                    // The factory runs at load time, once per failed load.
                    setting.Value = settingDefaultValue();
                    return false;
                }

                try
                {
                    setting.Value = fromIniValueConvert(iniValue);
                    return true;
                }
                catch (InvalidValueException)
                {
                    setting.Value = settingDefaultValue();
                    return false;
                }
            };
        }
        /// <summary>
        /// Builds a SaveDelegate that saves a Setting's value to an IniStore.
        /// </summary>
        /// <param name="setting">Source setting, where the value is stored.</param>
        /// <param name="iniFile">Path of the IniStore.</param>
        /// <param name="section">Section name of the data.</param>
        /// <param name="key">Key of the data to be saved.</param>
        /// <param name="toIniValue">Function that converts the setting's value to the desired string that should be put to the ini store</param>
        public static Func<bool> BuildIniWriter(ISetting setting, string iniFile, string section, string key, Func<object, string> toIniValue = null)
        {
            // Without a converter, the value is written via ToString, and a null value writes
            // null.
            Func<object, string> convert = toIniValue ?? (x => x?.ToString());
            // The value is read when Save runs, not when the writer is built.
            return () => IniUtils.Write(iniFile, section, key, convert(setting.Value));
        }

        private static object SimpleConvert<T>(string str) => Convert.ChangeType(str, typeof(T));


        /// <summary>
        /// Builds a SettingIO that exchanges a boolean setting with a parameter of the given content.
        /// </summary>
        /// <param name="setting"></param>
        /// <param name="parameter"></param>
        /// <param name="partOfContent"></param>
        /// <param name="defaultIfLoadFailed"></param>
        /// <param name="poolOrDatPath"></param>
        /// <returns></returns>
        public static SettingIO BuildBooleanParameterSettingIO(BooleanSetting setting, int parameter, string partOfContent,
                                                               bool defaultIfLoadFailed = false, string poolOrDatPath = null, int? userNumber = null)
        {
            return BuildBooleanParameterSettingIO((ISetting<bool>)setting, parameter, partOfContent, defaultIfLoadFailed, poolOrDatPath, userNumber);
        }

        /// <summary>
        /// Builds a SettingIO that exchanges a boolean setting with a parameter of the given content.
        /// </summary>
        /// <param name="setting"></param>
        /// <param name="parameter"></param>
        /// <param name="partOfContent"></param>
        /// <param name="defaultIfLoadFailed"></param>
        /// <param name="poolOrDatPath"></param>
        /// <returns></returns>
        public static SettingIO BuildBooleanParameterSettingIO(ISetting<bool> setting, int parameter, string partOfContent,
                                                               bool defaultIfLoadFailed = false, string poolOrDatPath = null, int? userNumber = null)
        {
            // An empty or whitespace partOfContent is rejected at build time rather than on the
            // first load or save.
            if (String.IsNullOrWhiteSpace(partOfContent))
            {
                throw new ArgumentException("partOfContent must not be empty");
            }

            return new SettingIO(
                setting,

                () => {
                    bool? parameterIsSet = ParamUtils.IsSet(parameter, partOfContent, poolOrDatPath, userNumber);
                    // A null result means the parameter state could not be determined, so the
                    // default is applied and the load reports failure.
                    if (parameterIsSet != null)
                    {
                        setting.Value = (bool)parameterIsSet;
                        return true;
                    }

                    setting.Value = defaultIfLoadFailed;
                    return false;
                },

                () => ParamUtils.SetTo(parameter, partOfContent, setting.Value, poolOrDatPath, userNumber)
            );
        }
    }
}
