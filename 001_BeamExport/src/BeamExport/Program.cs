/*
 * Starts the application, records the command-line arguments and an icon in AppConfig, and, when
 * an argument follows the program path, parses it and opens the configuration dialog.
 */
using System;
using System.Windows.Forms;

namespace BeamExport {
    static class Program {
        [STAThread]
        static void Main() {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);

            AppConfig.CommandLineArgs = System.Environment.GetCommandLineArgs();
            AppConfig.AppIcon = new DiffTool.FrmConfInitial().Icon;
            if (AppConfig.CommandLineArgs.Length == 1) {
                // 通常起動

            } else {
                // 初期値設定起動

                string[] words = AppConfig.CommandLineArgs[1].Split('/');
                // Needs at least three slash-separated parts: "a/5/C:\tmp" sets the limit to 5 and
                // the temp path to C:\tmp, while fewer parts or a non-numeric limit exits without
                // showing anything.
                if (words.Length <= 2) {
                    return;
                }
                if (int.TryParse(words[1], out AppConfig.DefaultLimit) == false) {
                    return;
                }
                TempFolder.TempPath = words[2];

                ConfigDialogHelper.ShowConfigDialog();
            }
        }
    }
}
