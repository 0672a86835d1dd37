using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Microsoft.Win32;
using MiroTo;
using TestSupport;
using Xunit;

public class DirectorySyncTests
{
    const string Ldap = @"SOFTWARE\WOW6432Node\FENROTOR World\FENROTOR FlexReport Core\LDAP\";
    const string Exe = "FENROTOR Directory Sync.exe";

    /// <summary>
    /// Expected rows in Sync's order: user groups sorted by group, then member, then host groups
    /// sorted the same way. The sample's Old:gone and OldHosts:oldpc are dropped, while anna's Old
    /// membership stays.
    /// </summary>
    static readonly string[] Groups = { "Old:anna", "R&D:carl", "Sales:anna", "Sales:bert", "Linux:pc2", "Windows:pc1" };

    [Fact]
    public void AzureAdSyncGroupsUsersAndDevicesByTheirValues()
    {
        Assert.Equal(Groups, SyncWithGraph("s3cret"));
    }

    [Fact]
    public void AzureAdSignInRefusedLeavesMemberships()
    {
        // These are the sample's own memberships, so a failed sign-in must change nothing.
        Assert.Equal(new[] { "Old:anna", "Old:gone", "OldHosts:oldpc" }, SyncWithGraph("wrong"));
    }

    [Fact]
    public void OnPremAdSyncGroupsUsersAndComputersByTheirValues()
    {
        using (var ad = new Slapd(File.ReadAllText("ad.ldif")))
        {
            SetRegistry("AD", "LDAPPath", ad.LdapPath(), "LDAPUserID", Slapd.AdminDn, "LDAPPassword", Slapd.AdminPassword);
            Assert.Equal(Groups, Sync());
        }
    }

    static string[] SyncWithGraph(string secret)
    {
        using (var graph = new GraphStandIn(File.ReadAllText("graph.json")))
        {
            SetRegistry("AzureAD", "TenantId", "contoso", "ClientId", "sync-app", "ClientSecret", secret);
            // AuthorityHost and GraphBaseUrl are written unencrypted after SetRegistry, because
            // SetRegistry first deletes the whole LDAP key; writing them before it would lose
            // them.
            using (RegistryKey key = Hklm().CreateSubKey(Ldap + "AzureAD"))
            {
                key.SetValue("AuthorityHost", graph.AuthorityHost);
                key.SetValue("GraphBaseUrl", graph.GraphBaseUrl);
            }
            return Sync();
        }
    }

    /// <summary>
    /// Loads example/sample.sql (gone and oldpc, unknown to the directory, and anna already in
    /// groups), runs the program and returns the groups it leaves as "group:member", users' then hosts'.
    /// </summary>
    static string[] Sync()
    {
        using (var sql = new SqlServerStandIn())
        using (var folder = new ProgramFolder(Exe, Exe + ".config"))
        {
            Exec(sql, File.ReadAllText("sample.sql"));
            string config = Path.Combine(folder.Folder, Exe + ".config");
            File.WriteAllText(config, Regex.Replace(File.ReadAllText(config), "name=\"Connectionstring\" connectionString=\"[^\"]*\"", "name=\"Connectionstring\" connectionString=\"" + sql.ConnectionString() + "\""));

            // Sets the variable for the whole test process, not only this run, and it is not reset
            // afterwards.
            Environment.SetEnvironmentVariable("MONO_PATH", Path.Combine(SqlServerStandIn.Root, "bin"));
            Assert.Equal(0, folder.Run(Exe));

            return Rows(sql, "SELECT g.GroupName, u.UserName FROM tblGroups g JOIN tblUserNameGroup m ON m.GroupId = g.GroupId JOIN tblUserDetails u ON u.UserID = m.UserName ORDER BY g.GroupName, u.UserName").Concat(
                Rows(sql, "SELECT g.HostGroupName, h.HostName FROM tblHostGroups g JOIN tblUserNameHostGroup m ON m.HostGroupId = g.HostGroupId JOIN tblHostDetails h ON h.HostID = m.HostName ORDER BY g.HostGroupName, h.HostName")).ToArray();
        }
    }

    static RegistryKey Hklm()
    {
        TestRegistry.Use();
        return RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64);
    }

    /// <summary>Leaves only the given directory's key, its values encrypted as the configurator saves them.</summary>
    static void SetRegistry(string directory, params string[] namesAndValues)
    {
        using (RegistryKey hklm = Hklm())
        {
            // Passing false lets a missing key pass without error, so the first run also works on
            // an empty registry.
            hklm.DeleteSubKeyTree(Ldap, false);
            using (RegistryKey key = hklm.CreateSubKey(Ldap + directory))
                for (int i = 0; i < namesAndValues.Length; i += 2)
                    key.SetValue(namesAndValues[i], GraphHelper.Encrypt(namesAndValues[i + 1]));
        }
    }

    static void Exec(SqlServerStandIn sql, string text)
    {
        using (var conn = new SqlConnection(sql.ConnectionString()))
        using (var cmd = new SqlCommand(text, conn))
        {
            conn.Open();
            cmd.ExecuteNonQuery();
        }
    }

    static string[] Rows(SqlServerStandIn sql, string query)
    {
        return SqlServerFixture.Rows(sql.ConnectionString(), query, ":");
    }
}
