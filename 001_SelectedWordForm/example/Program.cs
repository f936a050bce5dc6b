// The calling program's part, and no more: its own window, then SelectedWordForm.frmWinForm.FormService
// with the bounds and the address given as arguments (address [left top width height]) and that window as owner.
using System;
using System.Windows.Forms;

static class Program
{
    [STAThread]
    static void Main(string[] args)
    {
        var host = new Form { Text = "Caller" };
        host.Show();
        int Arg(int i, int dflt) => args.Length > i ? int.Parse(args[i]) : dflt;
        SelectedWordForm.frmWinForm.FormService(Arg(1, 100), Arg(2, 100), Arg(3, 640), Arg(4, 365),
            args.Length > 0 ? args[0] : "", host.Handle);
        Application.Run(host);
    }
}
