/*
 * ShowAsync builds the dialog, fills its text and picks modal or modeless display, and the OK
 * handler closes it.
 */
using System.Threading.Tasks;
using Avalonia.Controls;
using ZentaLix.Services;


namespace ZentaLix.Views;

public partial class MessageDialog : Window
{
    public MessageDialog()
    {
        InitializeComponent();
        Loc.Attach(this);
    }

    public static async Task ShowAsync(Window owner, string message, string title = "Message")
    {
        var dlg = new MessageDialog()
        {
            Title = Loc.Retranslate(title),
        };
        dlg.LblMessage.Text = message;


        // With a null or hidden owner, Show returns at once, so the task completes before the
        // message is closed.
        if (owner != null && owner.IsVisible)
        {
            await dlg.ShowDialog(owner);
        }
        else
        {
            dlg.Show();
        }
    }

    private void BtnOk_Click(object sender, Avalonia.Interactivity.RoutedEventArgs e)
    {
        Close();
    }
}
