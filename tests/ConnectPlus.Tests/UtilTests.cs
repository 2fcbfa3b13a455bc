using System.IO;
using connectplusDP;
using Xunit;

public class UtilTests
{
    [Fact]
    public void AppendTimeStamp_PutsMillisecondStampBeforeExtensionAndDropsFolder()
    {
        Assert.Matches(@"^report\d{17}\.txt$", Path.Combine("dir", "report.txt").AppendTimeStamp());
    }
}
