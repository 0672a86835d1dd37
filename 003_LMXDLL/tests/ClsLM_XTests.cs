/*
 * Tests ClsLM_X.GetData by writing small status reports to temporary files and checking the two
 * tables it returns. Table 0 has one row per FEATURE, holding the host and the license counts.
 * Table 1 has one row per USER, read by named columns. The cases cover users placed directly under
 * a FEATURE or inside a USED element, a USER element left open, a repair whose .tmp copy cannot be
 * written, and a blank path.
 */
using System.Data;
using System.IO;
using LM_X_DLL;
using Xunit;

public class ClsLM_XTests
{
    [Fact]
    public void GetDataReturnsFeatureAndUserRows()
    {
        string path = Path.GetTempFileName();
        File.WriteAllText(path,
            "<?xml version=\"1.0\"?>\n<LICSTAT>\n<LM-X>\n<LICENSE_PATH HOST=\"lmx1\">\n" +
            "<FEATURE NAME=\"Solver\" USED_LICENSES=\"2\" TOTAL_LICENSES=\"5\">\n" +
            "<USER NAME=\"anna\" HOST=\"pc1\" IP=\"10.0.0.1\" USED_LICENSES=\"1\" LOGIN_TIME=\"2026-01-01 08:00\" CHECKOUT_TIME=\"2026-01-01 08:01\" />\n" +
            "<USER NAME=\"bert\" HOST=\"pc2\" IP=\"10.0.0.2\" USED_LICENSES=\"1\" LOGIN_TIME=\"2026-01-01 09:00\" CHECKOUT_TIME=\"2026-01-01 09:01\" />\n" +
            "</FEATURE>\n" +
            "<FEATURE NAME=\"Mesher\" USED_LICENSES=\"1\" TOTAL_LICENSES=\"3\">\n" +
            "<USED>\n<USER NAME=\"carl\" HOST=\"pc3\" IP=\"10.0.0.3\" USED_LICENSES=\"1\" LOGIN_TIME=\"2026-01-01 10:00\" CHECKOUT_TIME=\"2026-01-01 10:01\" />\n</USED>\n" +
            "</FEATURE>\n</LICENSE_PATH>\n</LM-X>\n</LICSTAT>\n");

        DataSet ds = new ClsLM_X().GetData(path);

        DataTable features = ds.Tables[0];
        Assert.Equal(2, features.Rows.Count);
        // Counts come back as the strings in the XML, "2" and "5", not as numbers.
        Assert.Equal(new object[] { "lmx1", "Solver", "2", "5" }, features.Rows[0].ItemArray);
        Assert.Equal(new object[] { "lmx1", "Mesher", "1", "3" }, features.Rows[1].ItemArray);
        DataTable users = ds.Tables[1];
        Assert.Equal(3, users.Rows.Count);
        Assert.Equal("anna", users.Rows[0]["User Name"]);
        Assert.Equal("pc2", users.Rows[1]["User Host"]);
        // The third user sits inside the USED wrapper, yet its row still carries the name of the
        // enclosing feature.
        Assert.Equal("Mesher", users.Rows[2]["Feature"]);
        Assert.Equal("10.0.0.3", users.Rows[2]["User IP"]);
        Assert.Equal("2026-01-01 10:01", users.Rows[2]["Checkout Time"]);
        // The repaired copy goes beside the report at path + ".tmp", and none may be left once
        // GetData returns.
        Assert.False(File.Exists(path + ".tmp"));
    }

    [Fact]
    public void GetDataRepairsAnUnclosedUserLine()
    {
        string path = Path.GetTempFileName();
        File.WriteAllText(path,
            "<?xml version=\"1.0\"?>\n<LICSTAT>\n<LM-X>\n<LICENSE_PATH HOST=\"lmx1\">\n" +
            "<FEATURE NAME=\"Solver\" USED_LICENSES=\"2\" TOTAL_LICENSES=\"5\">\n" +
            "<USER NAME=\"anna\" HOST=\"pc1\" USED_LICENSES=\"1\">\n" +
            "<USER NAME=\"bert\" HOST=\"pc2\" USED_LICENSES=\"1\" />\n" +
            "</FEATURE>\n</LICENSE_PATH>\n</LM-X>\n</LICSTAT>\n");

        // The first USER element is never closed, so GetData has to repair it before both users
        // come back in document order.
        DataTable users = new ClsLM_X().GetData(path).Tables[1];

        Assert.Equal(new[] { "anna", "bert" }, new[] { users.Rows[0]["User Name"], users.Rows[1]["User Name"] });
    }

    [Fact]
    public void GetDataKeepsTheReportWhenItsRepairFails()
    {
        string path = Path.GetTempFileName();
        File.WriteAllText(path, "<?xml version=\"1.0\"?>\n<LM-X>\n</LM-X>\n");
        // A directory at the .tmp path makes writing the repaired copy fail, and the report itself
        // must survive the error that follows.
        Directory.CreateDirectory(path + ".tmp");

        Assert.ThrowsAny<System.Exception>(() => new ClsLM_X().GetData(path));
        Assert.True(File.Exists(path));
    }

    [Fact]
    public void GetDataWithABlankPathReadsNothing()
    {
        Assert.Empty(new ClsLM_X().GetData("").Tables);
    }
}
