/*
 * Empty class marked obsolete as an error, so any use fails compilation.
 */
using System;
using SELVOLIO.SA.Core;
using SELVOLIO.SA.Central;

namespace SELVOLIO.Central
{
    [Obsolete("Bitte SELVOLIO.SA.Central.Data.NAMFiles.NAMFilesHelper verwenden", true)]
    public class RMNamFilesHelper
    {
    }
}
