/*
 * Checks Tarix's day sums on yyyy/MM/dd strings and their behaviour under two threads. It also
 * checks today's values against PersianCalendar under both Jahat settings, and GetDateDiffer's day
 * count.
 */
using System;
using System.Globalization;
using System.Threading.Tasks;
using Talrarex;
using Xunit;

// Tarix keeps its state in static fields: all of its tests stand in this one class, which
// xunit runs one test at a time.
public class TarixTests
{
    /// <summary>
    /// 1399/02/28 + 5 passes 02/29 to 02/31 before 03/01 and 03/02, so Ezafe_rooz gives month 2
    /// thirty-one days. Likewise 06/30 + 3 passes 06/31, and 1399/12/25 + 10 stops month 12 at day
    /// 30 and rolls into 1400/01/05.
    /// </summary>
    [Theory]
    [InlineData("1399/02/26", 5, "1399/02/31")]
    [InlineData("1399/02/28", 5, "1399/03/02")]
    [InlineData("1399/06/30", 3, "1399/07/02")]
    [InlineData("1399/12/25", 10, "1400/01/05")]
    public void EzafeRoozAddsDaysAcrossMonthHalfAndYear(string date, int days, string result)
    {
        Assert.Equal(result, Tarix.Ezafe_rooz(date, days));
    }

    /// <summary>
    /// Menha_rooz steps back the same way: 1399/01/05 − 10 reaches 1398/12/30 after five days.
    /// Ezafe_rooz30 counts every month as 30 days, so 1399/02/26 + 5 gives 03/01 where Ezafe_rooz
    /// gives 02/31.
    /// </summary>
    [Fact]
    public void MenhaRoozAndEzafeRooz30KeepTheLastDayInItsMonth()
    {
        Assert.Equal("1399/01/31", Tarix.Menha_rooz("1399/02/05", 5));
        Assert.Equal("1399/02/21", Tarix.Menha_rooz("1399/02/26", 5));
        Assert.Equal("1398/12/25", Tarix.Menha_rooz("1399/01/05", 10));
        Assert.Equal("1400/01/30", Tarix.Ezafe_rooz30("1400/01/01", 29));
        Assert.Equal("1399/03/01", Tarix.Ezafe_rooz30("1399/02/26", 5));
        Assert.Equal("1399/07/06", Tarix.Ezafe_rooz30("1399/06/30", 6));
    }

    [Fact]
    public async Task ConcurrentCallsKeepTheirOwnDates()
    {
        await Task.WhenAll(
            Task.Factory.StartNew(() => { for (int i = 0; i < 100000; i++) Assert.Equal("1399/02/31", Tarix.Ezafe_rooz("1399/02/26", 5)); }, TaskCreationOptions.LongRunning),
            Task.Factory.StartNew(() => { for (int i = 0; i < 100000; i++) Assert.Equal("1400/01/05", Tarix.Ezafe_rooz("1399/12/25", 10)); }, TaskCreationOptions.LongRunning));
    }

    [Fact]
    public void TodayAgreesWithPersianCalendarUnderBothDirections()
    {
        DateTime now = DateTime.Now;
        var calendar = new PersianCalendar();
        string today = string.Format("{0:d4}/{1:d2}/{2:d2}", calendar.GetYear(now), calendar.GetMonth(now), calendar.GetDayOfMonth(now));
        string reversed = Satina.Datereverse(today);
        new Tarix();
        try
        {
            Assert.Equal(today, Tarix.Shamsi);
            Assert.Equal(reversed, Tarix.Shamsi_reverse);
            Assert.Equal(today, Tarix.ReverseTarikh(Tarix.Shamsi_reverse));
            Assert.Equal(calendar.GetYear(now), Tarix.Sal);
            Assert.Equal(calendar.GetMonth(now), Tarix.Mah);
            Assert.Equal(calendar.GetDayOfMonth(now), Tarix.Rooz);
            // Under "rtl", Shamsi and Shamsi_reverse trade values.
            Tarix.Jahat = "rtl";
            Assert.Equal(reversed, Tarix.Shamsi);
            Assert.Equal(today, Tarix.Shamsi_reverse);
        }
        finally
        {
            // Restored even on failure, since Jahat stays set for the tests that follow.
            Tarix.Jahat = "ltr";
        }
    }

    [Fact]
    public void GetDateDifferCountsWholeDaysAheadAndBehind()
    {
        var calendar = new PersianCalendar();
        Func<int, string> inDays = days =>
        {
            DateTime day = DateTime.Now.AddDays(days);
            return string.Format("{0:d4}/{1:d2}/{2:d2}", calendar.GetYear(day), calendar.GetMonth(day), calendar.GetDayOfMonth(day));
        };
        // InRange accepts 9 or 10 days, so the check holds however a part day is counted.
        Assert.InRange(Tarix.GetDateDiffer(inDays(10)), 9, 10);
        Assert.InRange(Tarix.GetDateDiffer(inDays(-10)), -10, -9);
    }
}
