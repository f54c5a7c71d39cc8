/*
 * Holds one shared temp folder path, built from a user environment variable and the system name,
 * and recreates that folder empty when Initialize runs.
 */
using System;
using System.IO;

namespace BeamExport {
    internal class TempFolder {
        internal static void Initialize() {
            TempFolder.TempPath = Environment.GetEnvironmentVariable(StringTable.LoadText_29054_6(), EnvironmentVariableTarget.User)
                    + StringTable.LoadText_2088_2() + AppConfig.SystemName + StringTable.LoadText_2088_2();
            // A folder left over from an earlier run is deleted first, so CreateDirectory yields
            // an empty folder.
            if (Directory.Exists(TempFolder.TempPath)) {
                ClearTemp();
            }

            Directory.CreateDirectory(TempFolder.TempPath);
        }

        internal static void ClearTemp() {
            if (Directory.Exists(TempFolder.TempPath)) {
                ConfigDialogHelper.DeleteFolderTree(TempFolder.TempPath);
            }
        }

        internal static string TempPath = "";
    }
}
