/*
 * Checks adad's number-string helpers on fixed inputs, and that Mamouly and Rialy, called at once
 * from two threads, each still return the result for their own input.
 */
using System.Threading.Tasks;
using Talrarex;
using Xunit;

public class AdadTests
{
    [Theory]
    [InlineData("1234567.89", "1,234,567")]
    [InlineData("123456", "123,456")]
    public void RialyDropsTheFractionAndGroupsThousands(string number, string result)
    {
        Assert.Equal(result, adad.Rialy(number));
    }

    [Fact]
    public void MamoulyAndHazfEzafeCleanNumberStrings()
    {
        Assert.Equal("1234567", adad.Mamouly("1,,234,567"));
        Assert.Equal("12 34 5", adad.Hazf_Ezafe("  12   34 5  "));
    }

    [Fact]
    public async Task ConcurrentCallsKeepTheirOwnNumbers()
    {
        // Each task loops 100000 times on its own long-running thread so that calls overlap; a
        // result mixed up with the other thread's input fails its Assert.
        await Task.WhenAll(
            Task.Factory.StartNew(() => { for (int i = 0; i < 100000; i++) Assert.Equal("1234567", adad.Mamouly("1,234,567")); }, TaskCreationOptions.LongRunning),
            Task.Factory.StartNew(() => { for (int i = 0; i < 100000; i++) Assert.Equal("12", adad.Rialy("12.5")); }, TaskCreationOptions.LongRunning));
    }
}
