/*
 * Decides whether a folder holds a usable box. The folder must contain a "datum" file, and then
 * either a c-box.flg or an m-box.flg marker file. The IsCloudBoxPath and IsMobileBox overloads
 * fill in defaults and end in their fullest overload. With strict validation, a mobile path is
 * rejected when its parent folder name matches a ready box in the excluded list, unless the path
 * lies under the user's documents folder or the local install drive. It also caches, per process,
 * whether the user preference asks for cloud boxes.
 */
namespace ra.business.cloudbox.provider.Base;

using System.Collections.Generic;
using System.IO;
using ra.business.cloudbox.Controller;
using ra.business.cloudbox.Logic;
using ra.business.cloudbox.Logic.Provider.helper;
using ra.business.cloudbox.Model;
using ra.business.cloudbox.provider;
using galvolin.common.ramain;

internal class BaseCloudBoxCollector
{
    /// <summary>
    /// Null until IsUserPreferenceCloudBox is first read; after that it holds the cached answer for
    /// the rest of the process.
    /// </summary>
    private static bool? isUserPreferenceCloudBox;

    #region protected methods

    public static bool IsCloudBoxPath(string raPath)
    {
        string unusedLicense = string.Empty;
        // The same local is passed for both license values, so callers of this overload get only
        // the yes/no answer.
        return IsCloudBoxPath(raPath, ref unusedLicense, ref unusedLicense);
    }

    public static bool IsCloudBoxPath(string raPath, ref string licenseOwner, ref string licenseNr)
    {
        return IsCloudBoxPath(raPath, ref licenseOwner, ref licenseNr, true);
    }

    public static bool IsCloudBoxPath(string raPath, ref string licenseOwner, ref string licenseNr, bool strictValidation)
    {
        return IsCloudBoxPath(raPath, ref licenseOwner, ref licenseNr, strictValidation, new List<CloudBox>());
    }
    public static bool IsCloudBoxPath(string raPath, ref string licenseOwner, ref string licenseNr, bool strictValidation, List<CloudBox> excludedBoxes)
    {
        if (!IsValidDataStructure(raPath))
        {
            return false;
        }

        // License owner and number are filled before the marker checks, so they are set even when
        // neither marker file exists.
        SystemInfos.GetLicenseInfo(raPath, ref licenseOwner, ref licenseNr);

        // The cloud marker is checked first; when it exists, the mobile check and its exclusion
        // logic are not run.
        return IsCloudBox(raPath) || IsMobileBox(raPath, strictValidation, excludedBoxes);
    }

    public static bool IsCloudBox(string raPath)
    {
        return File.Exists(Path.Combine(raPath, "c-box.flg"));
    }

    public static bool IsMobileBox(string raPath, bool strictValidation)
    {
        return IsMobileBox(raPath, strictValidation, new List<CloudBox>());
    }

    public static bool IsMobileBox(string raPath, bool strictValidation, List<CloudBox> excludedBoxes)
    {
        LoggerC.LogInfo(nameof(IsMobileBox), $"IN (excluded={excludedBoxes.Count})", raPath);

        if (strictValidation && HasToValidatePath(raPath))
        {
            // For a path like X:\Box1\ra the parent name is "Box1", which is compared with the
            // folder names of the excluded boxes.
            string dirName = Directory.GetParent(raPath).Name;
            // A match means a ready box with that name is already known, so this path is not
            // reported as a mobile box even if its marker exists.
            if (IsLocalBoxStillReady(excludedBoxes, dirName))
            {
                LoggerC.LogInfo(nameof(IsMobileBox), "OUT (local ready)", dirName);
                return false;
            }
        }

        bool hasMobileBoxFlag = HasMobileBoxFlag(raPath);
        LoggerC.LogInfo(nameof(IsMobileBox), $"OUT ({hasMobileBoxFlag})");
        return hasMobileBoxFlag;
    }

    private static bool HasToValidatePath(string raPath)
    {
        if(string.IsNullOrEmpty(raPath))
        {
            return false;
        }

        // Both sides are lowercased before the prefix test, so differences in casing do not
        // matter.
        if (raPath.ToLower().StartsWith(SystemPaths.GetUserDocumentsFolderPath().ToLower()))
        {
            return false;
        }

        if (raPath.ToLower().StartsWith(RARuntime.Instance.RAPlatz.sLocalInstallDrive.ToLower()))
        {
            return false;
        }

        return true;
    }

    protected static bool IsLocalBoxStillReady(List<CloudBox> compareBoxes, string compareBoxName)
    {
        if (compareBoxes == null || string.IsNullOrEmpty(compareBoxName) || compareBoxes.Count < 1)
        {
            return false;
        }

        foreach (var compareBox in compareBoxes)
        {
            if (IsLocalBoxStillReady(compareBox, compareBoxName))
            {
                LoggerC.LogInfo(nameof(IsLocalBoxStillReady), compareBox.SourcePath);
                return true;
            }
        }

        return false;
    }

    protected static bool IsLocalBoxStillReady(CloudBox compareBox, string compareBoxName)
    {
        if (compareBox == null || string.IsNullOrEmpty(compareBoxName) || !compareBox.IsReady)
        {
            return false;
        }

        // For BoxCryptor boxes the suffix is removed first, so a folder "Box1.bc" matches the name
        // "Box1"; the comparison ignores case, and boxes that are not ready never match.
        string boxName =
            compareBox.UsesBoxCryptor
                ? compareBox.FolderName.Replace(BoxCryptorCloudBoxCollector.BOXCRYPTOR_SUFFIX, string.Empty)
                : compareBox.FolderName;
        return boxName.Equals(compareBoxName, System.StringComparison.OrdinalIgnoreCase);
    }

    #endregion

    #region private methods

    private static bool HasMobileBoxFlag(string raPath)
    {
        return File.Exists(Path.Combine(raPath, "m-box.flg"));
    }

    ///<summary>
    ///Checks if a RA-directory and a datum-file exists. This is too short, but is fast and sufficient for
    ///folder mapping.
    ///</summary>
    internal static bool IsValidDataStructure(string raPath)
    {
        if (!Directory.Exists(raPath))
        {
            return false;
        }

        if (!File.Exists(Path.Combine(raPath, "datum")))
        {
            return false;
        }

        return true;
    }

    internal static bool IsUserPreferenceCloudBox
    {
        get
        {
            if (!isUserPreferenceCloudBox.HasValue)
            {
                string cValue = string.Empty;
                // Q : Ist es Cloudboxbenutzer ?
                RARuntime.Instance.RADatDollarEx(137, ref cValue);

                // The value is read only once; the result is true when it contains an "s" in
                // either case, and later changes are not seen by this process.
                isUserPreferenceCloudBox = cValue.ToLower().Contains("s");
            }

            return isUserPreferenceCloudBox.Value;
        }
    }

    #endregion
}
