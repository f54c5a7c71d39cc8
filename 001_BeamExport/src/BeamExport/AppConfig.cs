/*
 * Holds process-wide static values and a small settings store that keeps one folder path under the
 * current user's registry hive. LoadSettings first sets a default under the user's Documents
 * folder and then lets a stored registry value override it; SaveSettings writes the current
 * SettingsFolder back. SettingsFolder holds a usable path only after LoadSettings has run.
 */
using System;
using System.Windows.Forms;
using FarPoint.Win.Spread;
using FarPoint.Win.Spread.CellType;
using System.Drawing;

namespace BeamExport {
    /// <summary>
    /// 共通変数
    /// </summary>
    static class AppConfig {
        internal static string[] CommandLineArgs;
        internal static Icon AppIcon;


        /// <summary>
        /// Fetched from the string table on every read; nothing is cached.
        /// </summary>
        internal static string SystemName { get => StringTable.LoadText_5424_42(); }

        internal static int DefaultLimit = 25;

        internal static class SettingsStorage
        {
            const string RegistryPath = "Software\\SoftwareCenter\\SIRBIM連携 for Archicad"; // レジストリパス
            internal static string SettingsFolder;

            private static void SetDefaultFolder()
            {
                SettingsFolder = Environment.GetFolderPath(Environment.SpecialFolder.Personal) + StringTable.LoadText_2088_2();
            }

            internal static void LoadSettings()
            {
                // The default must be set first because it doubles as the fallback passed to
                // GetValue below.
                SetDefaultFolder();
                // レジストリ値
                using (var r = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(StringTable.LoadText_15078_90(), false))
                {
                    if (r != null)
                    {
                        // GetValue returns its default argument when the value name is absent, so
                        // the folder set above survives a missing value as well as a missing key.
                        SettingsStorage.SettingsFolder = (string)r.GetValue(StringTable.LoadText_13996_32(), SettingsStorage.SettingsFolder);
                    }
                }
            }

            internal static void SaveSettings()
            {
                // CreateSubKey opens the key if it exists and creates it otherwise, so saving also
                // works before anything was ever stored.
                using (var r = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(StringTable.LoadText_15078_90()))
                {
                    r.SetValue(StringTable.LoadText_13996_32(), SettingsStorage.SettingsFolder);
                }
            }
        }

    }

}
