// Compile-only stand-in for MahApps.Metro, written from 002's callers: MetroWindow, ProgressRing and the namespaces they import.
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://metro.mahapps.com/winfx/xaml/controls", "MahApps.Metro.Controls")]

namespace MahApps.Metro
{
    /// <summary>Holds the namespace popup.xaml.cs imports; the stand-in has no themes.</summary>
    public static class ThemeManager { }
}

namespace MahApps.Metro.Controls
{
    /// <summary>A plain Window; the title bar and overlay are not drawn by the stand-in.</summary>
    public class MetroWindow : Window
    {
        public bool ShowTitleBar { get; set; } = true;

        /// <summary>The stand-in shows no overlay, so there is nothing to hide.</summary>
        public Task HideOverlayAsync() => Task.FromResult(0);
    }

    /// <summary>A busy indicator; the stand-in draws nothing.</summary>
    public class ProgressRing : Control
    {
        public bool IsActive { get; set; }
    }
}

namespace MahApps.Metro.Controls.Dialogs
{
    /// <summary>Holds the namespace DetailPopup.xaml.cs imports; no dialog is shown from it.</summary>
    public static class DialogManager { }
}
