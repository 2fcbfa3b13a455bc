using System;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using connectplusDP;
using Xunit;

public class LogShrinkTests
{
    [Fact]
    public void ShrinkLogFiles_ArchivesOnlyOldWebsyncLogs()
    {
        string root = Path.Combine(Path.GetTempPath(), "cpdp" + Guid.NewGuid().ToString("N"));
        string log = Path.Combine(root, "log");
        Directory.CreateDirectory(log);
        DateTime old = DateTime.Now.AddDays(-5);
        foreach (string f in new[] { "websync_1.log", "websync_log.txt", "other.log", "websync_2.log" })
        {
            File.WriteAllText(Path.Combine(log, f), f);
            if (f != "websync_2.log") File.SetLastWriteTime(Path.Combine(log, f), old);
            if (f != "websync_2.log") File.SetCreationTime(Path.Combine(log, f), old);
        }
        try
        {
            Assert.True(new LogShrink(log).shrinkLogFiles());
            // The active log, a non-websync file and a fresh websync file stay.
            Assert.Equal(new[] { "other.log", "websync_2.log", "websync_log.txt" },
                Directory.GetFiles(log).Select(Path.GetFileName).OrderBy(n => n).ToArray());
            // The old one moves to LogArchive\<creation date>\ with ticks after its name; the
            // program's backslashes are literal name characters on Linux, so match either.
            var rx = new Regex(@"LogArchive[\\/]+" + old.ToString("dd-MMM-yyyy") + @"[\\/]websync_1\.log\d+$");
            string moved = Directory.GetFiles(root, "*", SearchOption.AllDirectories).Single(p => rx.IsMatch(p));
            Assert.Equal("websync_1.log", File.ReadAllText(moved));
        }
        finally { Directory.Delete(root, true); }
    }
}
