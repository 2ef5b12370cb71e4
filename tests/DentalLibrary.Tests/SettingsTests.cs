/*
 * Tests Settings' stored column lists and XMLRead's regedit.xml round trip. The constructor
 * requires the shipped config.xml beside the library, copies it into a fresh temp directory and
 * makes that directory current. Dispose restores the old directory and deletes the temp one, so
 * each test sees only its own files.
 */
using System;
using System.IO;
using DentalLibrary.current;
using SydeDex;
using Xunit;

// Settings reads and writes config.xml in the current directory; each test runs in a temp
// directory holding a copy of the config.xml the library ships beside itself (and, for XMLRead,
// a regedit.xml of its own).
public class SettingsTests : IDisposable
{
    /// <summary>
    /// Captured before the constructor changes Environment.CurrentDirectory, so Dispose can put it
    /// back.
    /// </summary>
    readonly string oldDir = Environment.CurrentDirectory;
    readonly string dir = Path.Combine(Path.GetTempPath(), "settings-" + Guid.NewGuid().ToString("N"));

    public SettingsTests()
    {
        string shipped = Path.Combine(Path.GetDirectoryName(typeof(Settings).Assembly.Location), "config.xml");
        Assert.True(File.Exists(shipped), "config.xml is not copied beside DentalLibrary.dll");
        Directory.CreateDirectory(dir);
        File.Copy(shipped, Path.Combine(dir, "config.xml"));
        Environment.CurrentDirectory = dir;
    }

    public void Dispose()
    {
        Environment.CurrentDirectory = oldDir;
        Directory.Delete(dir, true);
    }

    [Fact]
    public void ShippedConfigGives123AndKeepsWhatIsSaved()
    {
        Assert.Equal("1,2,3", Settings.getOrderSearchSettings());
        Assert.Equal("1,2,3", Settings.getOrderExportSettings());

        Settings.setOrderSearchSettings("0,5,30");
        Settings.setOrderExportSettings("4");
        Assert.Equal("0,5,30", Settings.getOrderSearchSettings());
        Assert.Equal("4", Settings.getOrderExportSettings());
    }

    [Fact]
    public void ColumnBeyondTheLastFallsBackTo123()
    {
        // There are 31 columns (0..30).
        Settings.setOrderSearchSettings("2,31");
        // One column out of range (31 or 40) is enough to discard the whole list, so both settings
        // read back as "1,2,3".
        Settings.setOrderExportSettings("40,1");
        Assert.Equal("1,2,3", Settings.getOrderSearchSettings());
        Assert.Equal("1,2,3", Settings.getOrderExportSettings());
    }

    [Fact]
    public void WriteXmlSavesTheServerAndLoginThatXmlWAndRReads()
    {
        File.WriteAllText("regedit.xml", "<?xml version=\"1.0\" encoding=\"utf-8\"?>\n<item>\n  <isRemember /><username /><uPwd />\n" +
            "  <SName>old</SName>\n  <DBName>old</DBName>\n  <DBUser>old</DBUser>\n  <DBPass>old</DBPass>\n</item>\n");
        // XMLRead keeps these values in static fields; writeXML writes them out, and xmlWAndR
        // reads them back into SQLconn_str.
        XMLRead.server = "127.0.0.1,1433";
        XMLRead.database = "lab";
        XMLRead.Suid = "sa";
        XMLRead.Spwd = "123";
        new XMLRead().writeXML("regedit.xml");

        new XMLRead().xmlWAndR("regedit.xml");
        // The connection string is built as server, database, uid and pwd, each followed by a
        // semicolon.
        Assert.Equal("server=127.0.0.1,1433;database=lab;uid=sa;pwd=123;", XMLRead.SQLconn_str);
    }
}
