/*
 * Prints what the Talrarex helpers return for a yyyy/MM/dd date, a day count and a number from the
 * command line, one padded line each. Main first sets up a hosted web application and a current
 * HttpContext, since Mask's page scripts go into the current response, which here is the console.
 * Then come the date sums, today's values before and after Jahat becomes "rtl", the number formats
 * and the TextBox scripts. The page scripts follow and, given six or more arguments, the access
 * check.
 */
using System;
using System.Web;
using System.Web.UI.WebControls;
using Talrarex;

// Usage: TalrarexExample.exe YYYY/MM/DD DAYS NUMBER [FORM USER SYSTEM]
// The access check reads the database that App.config's connection string Ertebat names.
static class Program
{
    static void Show(string name, object value)
    {
        Console.WriteLine(name.PadRight(20) + value);
    }

    static void Today()
    {
        Show("Shamsi", Tarix.Shamsi);
        Show("Shamsi_reverse", Tarix.Shamsi_reverse);
        Show("Sal/Mah/Rooz", Tarix.Sal + " " + Tarix.Mah + " " + Tarix.Rooz);
    }

    static void Main(string[] args)
    {
        // The web server's part: the application's virtual and physical paths (its configuration
        // file is this program's), and a current request whose response writes to the console.
        AppDomain.CurrentDomain.SetData(".appVPath", "/");
        AppDomain.CurrentDomain.SetData(".appPath", AppDomain.CurrentDomain.BaseDirectory);
        // A response over Console.Out puts each written script into the program's output, between
        // the labelled lines.
        HttpContext.Current = new HttpContext(new HttpRequest("", "http://localhost/", ""), new HttpResponse(Console.Out));

        string date = args[0];
        int days = int.Parse(args[1]);
        Show("Ezafe_rooz", Tarix.Ezafe_rooz(date, days));
        Show("Ezafe_rooz30", Tarix.Ezafe_rooz30(date, days));
        Show("Menha_rooz", Tarix.Menha_rooz(date, days));

        new Tarix();
        Today();
        Show("ReverseTarikh", Tarix.ReverseTarikh(Tarix.Shamsi_reverse));
        Show("GetDateDiffer", Tarix.GetDateDiffer(date));
        Tarix.Jahat = "rtl";
        Console.WriteLine("After Jahat = \"rtl\":");
        Today();

        // As AdadTests shows, Rialy drops the fraction and groups thousands: 1234567.89 gives
        // 1,234,567.
        Show("Rialy", adad.Rialy(args[2]));
        Show("Mamouly", adad.Mamouly(args[2]));
        Show("Hazf_Ezafe", adad.Hazf_Ezafe(args[2]));

        TextBox box = new TextBox { Text = args[2].Split('.')[0] };
        Mask.digit_textbox(box, "#,###");
        Show("digit_textbox", box.Attributes["onkeydown"]);
        Show("digit_textbox Text", box.Text);
        // keydown replaces the onkeydown script that digit_textbox set, so the two printed
        // attributes differ.
        Mask.keydown(box, "Button1");
        Show("keydown", box.Attributes["onkeydown"]);
        Mask.keypress(box, "13", "Button1");
        Show("keypress", box.Attributes["onkeypress"]);

        Mask.message("Saved \"" + args[2] + "\"\nOK");
        Mask.taeed("Delete?", "Hidden1");
        Mask.window_open("win", "report.aspx", 10, 300, 20, 400, 0, 1, 0, 0, 0, 1, 1);
        Mask.window_close("win");
        Console.WriteLine();

        // Arguments 4 to 6 are form, user and system; with fewer arguments the database is never
        // read.
        if (args.Length >= 6)
        {
            bool btnNew, btnEdit, btnDel, btnPrint;
            bool open = Safhe.Dastresy(args[3], args[4], args[5], out btnNew, out btnEdit, out btnDel, out btnPrint);
            Show("Dastresy", open + " (new " + btnNew + ", edit " + btnEdit + ", delete " + btnDel + ", print " + btnPrint + ")");
        }
    }
}
