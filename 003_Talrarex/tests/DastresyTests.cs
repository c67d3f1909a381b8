/*
 * Tests Safhe.Dastresy against a database reached through the connection string Ertebat and served
 * by stubs/sqlserver.py under python3. The StandIn fixture starts that process once for the class
 * and kills it afterwards. Each test starts on an empty Tbl_Access_Form, inserts rows, and
 * compares Access's one-string summary of Dastresy's answers. The cases show that a row for the
 * form decides alone, that the All row decides when there is no form row, and that rows of another
 * user or system do not count.
 */
using System;
using System.Data.SqlClient;
using System.Diagnostics;
using System.IO;
using System.Net.Sockets;
using System.Threading;
using System.Threading.Tasks;
using Talrarex;
using Xunit;

// Starts the SQL Server stand-in of stubs/ with a fresh database holding Tbl_Access_Form, on the
// port of the connection string Ertebat, and stops it after.
public sealed class StandIn : IDisposable
{
    private readonly Process server;

    public StandIn()
    {
        // Walks up from the output folder to the first folder holding stubs; TrimEnd('/') keeps
        // GetDirectoryName from dropping only a trailing slash.
        string root = AppDomain.CurrentDomain.BaseDirectory;
        while (!Directory.Exists(Path.Combine(root, "stubs")))
            root = Path.GetDirectoryName(root.TrimEnd('/'));
        // The port is the part after the comma in Data Source: "localhost,5000" gives "5000".
        string port = new SqlConnectionStringBuilder(Satina.Ertebat).DataSource.Split(',')[1];
        server = Process.Start(new ProcessStartInfo("python3")
        {
            Arguments = string.Join(" ", Path.Combine(root, "stubs", "sqlserver.py"), port, ":memory:",
                Path.Combine(root, "003_Talrarex", "src", "Tbl_Access_Form.sql")),
            UseShellExecute = false,
        });
        // Polls until a TCP connect succeeds, waiting 100 ms after each refusal. The when filter
        // lets the exception through after 100 tries or once the process has exited, so a server
        // that never listens fails the fixture instead of hanging it.
        for (int tries = 0; ; tries++)
        {
            try
            {
                using (new TcpClient("127.0.0.1", int.Parse(port)))
                    return;
            }
            catch (SocketException) when (tries < 100 && !server.HasExited)
            {
                Thread.Sleep(100);
            }
        }
    }

    public void Dispose()
    {
        server.Kill();
        server.WaitForExit();
    }
}

/// <summary>
/// xunit builds one StandIn for all tests here, while the constructor runs before each test.
/// </summary>
public class DastresyTests : IClassFixture<StandIn>
{
    public DastresyTests()
    {
        Execute("DELETE FROM Tbl_Access_Form", new object[0]);
    }

    private static void Execute(string sql, object[] values)
    {
        using (var connection = new SqlConnection(Satina.Ertebat))
        using (var command = new SqlCommand(sql, connection))
        {
            for (int i = 0; i < values.Length; i++)
                command.Parameters.AddWithValue("@p" + i, values[i] ?? DBNull.Value);
            connection.Open();
            command.ExecuteNonQuery();
        }
    }

    // Puts in one row: FORMID, USERID, SYSTEMID, then READING, ADDING, EDITING, DELETEING and
    // PRINTING, where null stands for NULL.
    private static void Row(string form, string user, string system, bool? read, bool? add, bool? edit, bool? delete, bool? print)
    {
        Execute("INSERT INTO Tbl_Access_Form VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7)",
            new object[] { form, user, system, read, add, edit, delete, print });
    }

    // Dastresy's answer for frmSale, the user (ali when none) and system acc, then new, edit,
    // delete and print.
    private static string Access(string user = "ali")
    {
        bool btnNew, btnEdit, btnDel, btnPrint;
        bool open = Safhe.Dastresy("frmSale", user, "acc", out btnNew, out btnEdit, out btnDel, out btnPrint);
        return open + ": " + btnNew + " " + btnEdit + " " + btnDel + " " + btnPrint;
    }

    [Fact]
    public void FormRowWinsOutrightFalseSwitchesOffAndNullLeavesOn()
    {
        // In the form row, false switches edit off and null leaves delete on, while the All row's
        // falses are ignored.
        Row("frmSale", "ali", "acc", true, true, false, null, true);
        Row("All", "ali", "acc", false, false, false, false, false);
        Assert.Equal("True: True False True True", Access());
    }

    [Theory]
    [InlineData(false)]
    [InlineData(null)]
    public void FormRowWithoutReadingTrueRefusesThePage(bool? read)
    {
        Row("frmSale", "ali", "acc", read, true, true, true, true);
        Assert.StartsWith("False", Access());
    }

    [Fact]
    public void WithoutFormRowTheSystemRowDecidesEachActionAndReading()
    {
        Row("All", "ali", "acc", true, true, false, null, true);
        // In the All row, null turns delete off, unlike in a form row; setting READING to false
        // then shuts the page but keeps the buttons.
        Assert.Equal("True: True False False True", Access());
        Execute("UPDATE Tbl_Access_Form SET READING = @p0", new object[] { false });
        Assert.Equal("False: True False False True", Access());
    }

    [Fact]
    public void RowsOfAnotherUserOrSystemDoNotCount()
    {
        Row("frmSale", "reza", "acc", true, true, true, true, true);
        Row("frmSale", "ali", "pay", true, true, true, true, true);
        Row("All", "reza", "acc", true, true, true, true, true);
        Row("All", "ali", "pay", true, true, true, true, true);
        Assert.Equal("False: False False False False", Access());
    }

    [Fact]
    public void ConcurrentChecksKeepTheirOwnRows()
    {
        Row("frmSale", "ali", "acc", true, true, false, true, true);
        Row("All", "reza", "acc", true, false, true, true, false);
        Parallel.For(0, 400, i =>
        {
            if (i % 2 == 0)
                Assert.Equal("True: True False True True", Access());
            else
                Assert.Equal("True: False True True False", Access("reza"));
        });
    }
}
