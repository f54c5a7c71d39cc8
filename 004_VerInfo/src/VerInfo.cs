/*
 * Shows a version information window that checks its command-line arguments at startup and closes
 * the process unless there is one argument or five, with a fixed first token. When five are given,
 * the startup handler parses the other four as owner position and size into VerCommon's shared
 * static fields. MainWindow reads that flag when it initializes, and on load it fills a label with
 * the executing assembly's version. It closes on Escape or on the button, selects all text when
 * either textbox gets focus, and hands TextBox3's text to Process.Start when the image is clicked.
 */
using System;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Diagnostics;

namespace VerInfo
{
    class VerCommon
    {
        /// <summary>
        /// Set by Application_Startup before the window reads it; it is true only when five
        /// arguments were given, and only then do the four fields below hold parsed values.
        /// </summary>
        static internal bool OwnerPos = false;
        static internal int OwnerLeft;
        static internal int OwnerTop;
        static internal int OwnerWidth;
        static internal int OwnerHeight;
    }

    public partial class App : System.Windows.Application
    {
        private void Application_Startup(object sender, StartupEventArgs e)
        {
            // Any other argument count ends the process with exit code 0 before a window opens.
            if ( e.Args.Length != 1 && e.Args.Length != 5)
            {
                System.Environment.Exit(0);
                return;   
            }
            if ( e.Args[0] != "VALDANIA1" )
            {
                System.Environment.Exit(0);
                return;
            }
            if ( e.Args.Length != 5 ) 
            {
                VerCommon.OwnerPos = false;
                return;
            }
            VerCommon.OwnerPos = true;
            // int.Parse throws FormatException on text that is not a number, such as "12px". The
            // arguments are read in the order left, top, width, height.
            VerCommon.OwnerLeft = int.Parse(e.Args[1]);
            VerCommon.OwnerTop = int.Parse(e.Args[2]);
            VerCommon.OwnerWidth = int.Parse(e.Args[3]);
            VerCommon.OwnerHeight = int.Parse(e.Args[4]);
        }
    }

    /// <summary>
    /// Interaction logic for VerInfo.xaml
    /// </summary>
    public partial class MainWindow : Window
    {
        public MainWindow()
        {
            InitializeComponent();
        }

        private void Window_Initialized(object sender, EventArgs e)
        {
            // Runs while the window initializes, after Application_Startup has already set
            // OwnerPos.
            if (!VerCommon.OwnerPos) WindowStartupLocation = WindowStartupLocation.CenterScreen;
            else
            {
                WindowStartupLocation = WindowStartupLocation.Manual;
                WindowStartupLocation = WindowStartupLocation.CenterScreen;
            }
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            Version version = Assembly.GetExecutingAssembly().GetName().Version;
            
            Label2.Content = "Version " + version.ToString();
            // A NaN width lets the label size itself to its new text instead of keeping a fixed
            // width.
            Label2.Width = double.NaN;
            Label2.Margin = new System.Windows.Thickness(0, Label2.Margin.Top, Label2.Margin.Right, 0);
            Label2.UpdateLayout();
            this.UpdateLayout();
        }

        private void Window_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Escape)
            {
                // Marking the key as handled stops Escape from reaching the focused control.
                e.Handled = true;
                Close();
            }
        }

        private void TextBox1_GotFocus(object sender, RoutedEventArgs e)
        {
            TextBox1.SelectAll();
        }

        private void TextBox3_GotFocus(object sender, RoutedEventArgs e)
        {
            TextBox3.SelectAll();
        }

        private void Button1_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }

        private void Image2_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            // The text is passed to the shell as it stands, so what opens depends entirely on what
            // the textbox contains.
            Process.Start(TextBox3.Text);
        }
    }
}
