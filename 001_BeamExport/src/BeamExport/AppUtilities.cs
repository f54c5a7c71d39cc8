using System;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;

namespace BeamExport {
    /// <summary>
    /// 共通処理
    /// </summary>
    internal static class AppUtilities {
        /// <summary>
        /// Writes the message and the exception to the trace listeners.
        /// </summary>
        internal static void LogException(Exception e, string message) {
            Trace.WriteLine(message + Environment.NewLine + e);
        }

        /// <summary>
        /// fileName gives the start (a folder, or a file whose folder is used) and receives the
        /// chosen file; false when the user cancels.
        /// </summary>
        internal static bool ShowOpenFileDialog(IWin32Window owner, ref string fileName, string title, string filter, string defaultExt, bool multiselect) {
            using (var dialog = new OpenFileDialog { Title = title, Filter = filter, DefaultExt = defaultExt, Multiselect = multiselect }) {
                if (Directory.Exists(fileName)) {
                    dialog.InitialDirectory = fileName;
                } else if (File.Exists(fileName)) {
                    dialog.InitialDirectory = Path.GetDirectoryName(fileName);
                    dialog.FileName = Path.GetFileName(fileName);
                }
                if (dialog.ShowDialog(owner) != DialogResult.OK) {
                    return false;
                }
                fileName = dialog.FileName;
                return true;
            }
        }

        internal static void SwapValues<T>(ref T a, ref T b) {
            T temp = a;
            a = b;
            b = temp;
        }
    }
}
