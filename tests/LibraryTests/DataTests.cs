/*
 * Checks DataFactory in two ways: the connection string it fills in from a nordaTecion's template,
 * and, when built with an empty string, the failure value each call returns and the count of
 * errors it logs.
 */
using ctxCore.Models;
using ctxDBS;

public class DataTests
{
    [Fact]
    public void ConnectionStringIsBuiltFromTheProjectTemplate()
    {
        var con = new nordaTecion { ProjectConnectionString = "Server={server};Database={db};User Id={username};Password={password}", DbName = "Fleet", ServerName = "127.0.0.1,1433" };
        var df = new DataFactory("ann", "s3cret", con);
        // ServerName fills {server}, DbName fills {db}, and the two constructor strings fill
        // {username} and {password}.
        Assert.Equal("Server=127.0.0.1,1433;Database=Fleet;User Id=ann;Password=s3cret", df.ConStr);
    }

    [Fact]
    public async Task FailedCallsReturnTheirSentinelsAndLogErrors()
    {
        var df = new DataFactory("", false);
        Assert.False(df.CreateAzureSQLConnection());
        Assert.Equal(-99, await df.ExecuteCommandSQLAsync("SELECT 1"));
        Assert.Equal("", await df.GetOneValueAsync("SELECT 1"));
        Assert.Null(await df.GetDataTableFromProcAsync("dbo.Any", "t"));
        Assert.False(df.TestConnection());
        Assert.Equal(4, df.ErrorCount());
        df.ClearErrors();
        Assert.Equal(0, df.ErrorCount());
    }
}
