/*
 * Checks Mask's scripts: those set as TextBox attributes, the way digit_textbox reformats a box's
 * text, and those written into the current response. Page sets the AppDomain data that makes
 * HttpContext treat the test folder as a hosted application. It then gives the call a fresh
 * context over a StringWriter and returns what was written.
 */
using System;
using System.IO;
using System.Web;
using System.Web.UI.WebControls;
using Talrarex;
using Xunit;

public class MaskTests
{
    // What the scripts write into the current response, as a page's request would hold it. The
    // web server's part: a hosted application in the test folder, which reads its Web.config.
    private static string Page(Action scripts)
    {
        AppDomain.CurrentDomain.SetData(".appVPath", "/");
        AppDomain.CurrentDomain.SetData(".appPath", AppDomain.CurrentDomain.BaseDirectory);
        AppDomain.CurrentDomain.SetData(".:!MonoAspNetHostedApp!:.", "yes");
        var output = new StringWriter();
        HttpContext.Current = new HttpContext(new HttpRequest("", "http://localhost/", ""), new HttpResponse(output));
        scripts();
        return output.ToString();
    }

    [Fact]
    public void TextBoxScriptsGoIntoItsAttributes()
    {
        var box = new TextBox();
        Mask.digit_textbox(box, "#,###");
        // Key codes 48 to 57 are the digits; 8 and 13 are also let through, and any other key is
        // cancelled.
        Assert.Equal("if((event.keyCode < 48 || event.keyCode > 57)&&event.keyCode != 8&&event.keyCode != 13) event.returnValue = false;", box.Attributes["onkeydown"]);
        Mask.keydown(box, "Button1");
        Assert.Equal("event.returnValue=false; window.document.getElementById('Button1').click(); window.document.all('TextBox1').focus();", box.Attributes["onkeydown"]);
        Mask.keypress(box, "13", "Button1");
        Assert.StartsWith("javascript:if (event.keyCode=='13'){event.returnValue=false; window.document.getElementById('Button1').click();", box.Attributes["onkeypress"]);
    }

    /// <summary>
    /// 123 is too short for a separator, and the AAA format gives abc1 upper-cased.
    /// </summary>
    [Theory]
    [InlineData("1234567", "#,###", "1,234,567")]
    [InlineData("123", "#,###", "123")]
    [InlineData("abc1", "AAA", "ABC1")]
    public void DigitTextBoxFormatsTheText(string text, string format, string result)
    {
        var box = new TextBox { Text = text };
        Mask.digit_textbox(box, format);
        Assert.Equal(result, box.Text);
    }

    [Fact]
    public void PageScriptsAreWrittenIntoTheResponse()
    {
        string nl = Environment.NewLine;
        // The message's quotes and newline reach alert escaped as \" and \n.
        Assert.Equal("<SCRIPT LANGUAGE=\"JavaScript\">" + nl + "alert(\"say \\\"hi\\\"\\nnow\")" + nl + "</SCRIPT>", Page(() => Mask.message("say \"hi\"\nnow")));
        Assert.Equal("<SCRIPT LANGUAGE=\"JavaScript\">" + nl + "win.close();" + nl + "</SCRIPT>", Page(() => Mask.window_close("win")));
        Assert.Contains("Hidden1.value='';", Page(() => Mask.taeed("Sure?", "Hidden1")));
        // Each number is distinct, so the expected string shows which argument fills which window
        // feature: 1 top, 2 height, 3 left, 4 width, 5 location.
        Assert.Contains(" window.open('r.aspx','win','top=1,left=3,height=2,width=4,scrollbars=6,directories=7,menubar=8,toolbar=9,status=10,resizable=11,location=5')",
            Page(() => Mask.window_open("win", "r.aspx", 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11)));
    }
}
