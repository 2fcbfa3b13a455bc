/*
 * Shows a small message window holding either a heading with a labeled hyperlink that opens in the
 * system's default handler, or a heading with plain text at a fixed height.
 */
using System.Diagnostics;
using System.Windows;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Navigation;
using MahApps.Metro.Controls;
using System.Text.RegularExpressions;

namespace connectplusDP
{
    /// <summary>
    /// Interaction logic for DefaultMessageWindow.xaml
    /// </summary>
    public partial class DefaultMessageWindow : MetroWindow
    {
        public string result { get; set; } 
        string heading;
        private const string numberRegex = "[^0-9]+";
        private string regexPattern = string.Empty;
        public DefaultMessageWindow( string heading,string key, string link, string link_meta)
        {

            InitializeComponent();
            tb_heading.Text = heading;
            tb_link.Inlines.Clear();
            tb_link.Inlines.Add(string.Format("{0} : ",key));
            // new Uri throws for a relative or malformed link, so the caller must pass an absolute
            // URI.
            Hyperlink m_link = new Hyperlink {NavigateUri = new System.Uri(link)};
            m_link.Inlines.Add(link_meta);
            m_link.RequestNavigate += Hyperlink_RequestNavigate;
            tb_link.Inlines.Add(m_link);
        }

        public DefaultMessageWindow(string heading, string content)
        {

            InitializeComponent();
            tb_heading.Text = heading;
            tb_link.Text = content;
            this.Height = 200;
        }

        private void Hyperlink_RequestNavigate(object sender, RequestNavigateEventArgs e)
        {
            try
            {
                // Any failure to start the handler is ignored, and the window then stays open.
                Process.Start(e.Uri.ToString());
                this.Close();
            }
            catch
            {
                
            }
        }

        private void btn_cancel_Click(object sender, RoutedEventArgs e)
        {
            result = string.Empty;
            this.Close();
        }

        /// <summary>
        /// The pattern matches any non-digit, so typing "a" is blocked while "7" passes; only
        /// digits reach the box.
        /// </summary>
        private void tb_text_PreviewTextInput(object sender, TextCompositionEventArgs e)
        {
            Regex regex = new Regex(numberRegex); 
            e.Handled = regex.IsMatch(e.Text);
        }

      

        /// <summary>
        /// Space does not raise PreviewTextInput in a WPF TextBox, so it is blocked here instead.
        /// </summary>
        private void tb_text_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Space)
            {
                e.Handled = true;
            }
        }
    }
}
