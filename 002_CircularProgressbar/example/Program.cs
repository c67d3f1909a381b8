/*
 * Shows one window holding a CircularProgressbar, set through UpdateProgress to the first argument
 * as an integer, or to 0 without one.
 */
using System.Windows.Forms;

// Usage: CircularProgressbarExample.exe [PERCENT]
static class Program
{
    static void Main(string[] args)
    {
        var form = new Form { Text = "CircularProgressbar" };
        var bar = new CircularProgressbar.CircularProgressbar();
        form.Controls.Add(bar);
        bar.UpdateProgress(args.Length > 0 ? int.Parse(args[0]) : 0);
        Application.Run(form);
    }
}
