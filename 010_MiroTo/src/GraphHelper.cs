/*
 * Groups the users and hosts held in a local store by the values of configured attributes. It
 * reads those attributes from Microsoft Graph when a Graph client could be built from encrypted
 * registry settings, and from an LDAP directory otherwise. InitializeGraphClient must run first:
 * it decrypts the tenant, client and secret values and sets the shared static graphClient, and
 * while that stays null both map methods take the LDAP path. Each map method builds a dictionary
 * from "attribute~value" keys to local ids, drops the local mapping of any record the directory
 * does not find, and hands the dictionary to LocalDbSync. Encrypt and Decrypt are the inverse pair
 * that stored registry values pass through.
 */
using Azure.Identity;
using Microsoft.Graph;
using Microsoft.Kiota.Abstractions;
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.DirectoryServices;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using System.Threading.Tasks;

namespace MiroTo
{

    /// <summary>
    /// All members are static, so the Graph client and the decrypted settings are shared by every
    /// caller in the process, and each call to InitializeGraphClient overwrites the same fields.
    /// </summary>
    public class GraphHelper
    {
        private static string accessToken = "";
        /// <summary>
        /// Tenant, client and secret hold the decrypted registry values set by
        /// InitializeGraphClient; each is empty when its registry value is missing or empty, or
        /// when Decrypt fails on it.
        /// </summary>
        private static string tenantId = "";
        private static string clientId = "";
        private static string AzureClientSecret = "";

        /// <summary>
        /// Null until InitializeGraphClient finds its registry key and builds a client; both map
        /// methods test it to choose between Graph and LDAP.
        /// </summary>
        private static GraphServiceClient graphClient;
        /// <summary>
        /// Encrypt and Decrypt derive the cipher key by hashing this text, so changing it stops
        /// Decrypt from recovering values stored under the previous text.
        /// </summary>
        private static string key = @"ENCRYPTION_KEY_PLACEHOLDER";
        /// <summary>
        /// If the registry key is absent nothing changes. Any exception, such as a malformed
        /// AuthorityHost or GraphBaseUrl, is swallowed, so graphClient keeps whatever value it had
        /// before the call.
        /// </summary>
        public static void InitializeGraphClient()
        {
            try
            {
                // The path names the WOW6432Node branch explicitly and is opened in the 64-bit
                // view, so the same values are reached whether the process runs as 32-bit or
                // 64-bit.
                string registryPath = @"SOFTWARE\WOW6432Node\FENROTOR World\FENROTOR FlexReport Core\LDAP\AzureAD\";
                using (RegistryKey baseKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64))
                {
                    using (RegistryKey subKey = baseKey.OpenSubKey(registryPath))
                    {
                        if (subKey != null)
                        {
                            // Each value is decrypted only when present, and a missing value
                            // becomes empty rather than null. A value that fails to decrypt also
                            // comes back empty from Decrypt.
                            tenantId = string.IsNullOrEmpty(subKey.GetValue("TenantId") as string) ? string.Empty : Decrypt(subKey.GetValue("TenantId") as string);
                            clientId = string.IsNullOrEmpty(subKey.GetValue("ClientId") as string) ? string.Empty : Decrypt(subKey.GetValue("ClientId") as string);
                            AzureClientSecret = string.IsNullOrEmpty(subKey.GetValue("ClientSecret") as string) ? string.Empty : Decrypt(subKey.GetValue("ClientSecret") as string);


                            // AuthorityHost and GraphBaseUrl are read as plain strings and are not
                            // passed through Decrypt, unlike the three identity values above.
                            var clientSecretCredential = new ClientSecretCredential(tenantId, clientId, AzureClientSecret, CredentialOptions(subKey.GetValue("AuthorityHost") as string));

                            graphClient = CreateGraphClient(clientSecretCredential, subKey.GetValue("GraphBaseUrl") as string);
                        }
                    }
                }


            }
            catch (Exception ex)
            {

            }

        }
        // AuthorityHost and GraphBaseUrl (plain values beside TenantId) point sign-in and Graph at another host; unset, the
        // SDK's defaults. Set, no instance discovery at Microsoft, the token goes to that Graph host, and a plain
        // HttpClient stands in for the SDK's WinHTTP handler (none under Mono). 009 signs in the same way.
        public static ClientSecretCredentialOptions CredentialOptions(string authorityHost)
        {
            // A non-null string that is not an absolute URI makes new Uri throw, which reaches the
            // catch in InitializeGraphClient and leaves graphClient unchanged.
            return new ClientSecretCredentialOptions { AuthorityHost = authorityHost == null ? null : new Uri(authorityHost), DisableInstanceDiscovery = authorityHost != null };
        }

        /// <summary>
        /// With a base URL, only the host part of graphBaseUrl (no scheme, port or path) is listed
        /// as an allowed host. The bearer token is therefore attached only to requests for that
        /// host, and graphBaseUrl replaces the SDK's default base address.
        /// </summary>
        public static GraphServiceClient CreateGraphClient(Azure.Core.TokenCredential credential, string graphBaseUrl)
        {
            return graphBaseUrl == null ? new GraphServiceClient(credential) : new GraphServiceClient(new System.Net.Http.HttpClient(), new Microsoft.Graph.Authentication.AzureIdentityAuthenticationProvider(credential, new[] { new Uri(graphBaseUrl).Host }, isCaeEnabled: true), graphBaseUrl);
        }

        /// <summary>
        /// Reads the configured user attribute names and the local users, looks each user up in
        /// Graph (or in LDAP when graphClient is null), and stores the grouping through
        /// MapUserGroups. Returns false only when an exception escapes, for example from a
        /// LocalDbSync call. Failures for single users are swallowed and the method still returns
        /// true.
        /// </summary>
        public static async Task<bool> GetUsersMapGroupsAsync()
        {
            bool bReturn = false;
            try
            {
                // Attribute names come from local configuration for the "User" kind; with none
                // configured, the loops below produce no keys.
                var CustomProperties = await LocalDbSync.GetCustomProperties("User");
                var GroupsAssociateUsers = new Dictionary<string, List<int>>();

                var userList = await LocalDbSync.GetUserList();
                // The same names serve twice: as Graph select fields and, below, as property names
                // on the SDK's user model. Each must therefore fit both; for example, "Department"
                // selects department and reads the Department property.
                var propertiesToSelect = string.Join(",", CustomProperties);
                if (graphClient != null)
                {
                    try
                    {
                        foreach (var user in userList)
                        {
                            try
                            {
                                var userData = await graphClient.Users.GetAsync(requestConfiguration =>
                                    {
                                        // Single quotes are doubled for the OData string literal,
                                        // so x'y is sent as 'x''y'. A null UserName concatenates
                                        // as empty and filters for displayName eq ''.
                                        requestConfiguration.QueryParameters.Filter = "displayName eq '" + user.UserName?.Replace("'", "''") + "'";
                                        requestConfiguration.QueryParameters.Select = propertiesToSelect.Split(',');
                                    });
                                // When several directory users share the display name, only the
                                // first one returned is used.
                                var result = userData?.Value?.FirstOrDefault();
                                if (result != null)
                                {
                                    foreach (var CustomProperty in CustomProperties)
                                    {
                                        // Reflection lookup is case-sensitive here, so a name
                                        // whose case differs from the model property finds no
                                        // property and that attribute is skipped.
                                        var property = result.GetType().GetProperty(CustomProperty);
                                        if (property != null)
                                        {
                                            // Values become text through ToString, and a null
                                            // attribute adds nothing. The key joins name and value
                                            // with a tilde, so Department "Sales" gives
                                            // "Department~Sales", which collects every user id
                                            // with that value.
                                            var Value = property.GetValue(result)?.ToString();
                                            if (Value != null)
                                            {
                                                // The list is a reference, so removing it and adding
                                                // it back under the same key leaves one entry whose
                                                // list now also holds this user id. A user appears
                                                // once for each attribute it has a value for.
                                                if(GroupsAssociateUsers.ContainsKey(CustomProperty + "~" + Value))
                                                {
                                                    var list = GroupsAssociateUsers[CustomProperty + "~" + Value];
                                                    GroupsAssociateUsers.Remove(CustomProperty + "~" + Value);
                                                    list.Add(user.UserId);
                                                    GroupsAssociateUsers.Add(CustomProperty + "~" + Value, list);
                                                }
                                                else
                                                {
                                                    var list = new List<int>();
                                                    list.Add(user.UserId);
                                                    GroupsAssociateUsers.Add(CustomProperty + "~" + Value, list);
                                                }
                                            }
                                        }
                                    }
                                }
                                else 
                                {
                                    // A user that Graph does not return has its local mapping
                                    // deleted. A user whose lookup threw is caught below and is
                                    // neither mapped nor deleted.
                                    await LocalDbSync.DeleteUserMap(user.UserId);
                                }
                            }
                            catch (Exception ex)
                            { }
                        }
                    }
                    catch (Exception ex)
                    { }
                }
                else
                {
                    // Without a Graph client, the same kind of dictionary is built from the LDAP
                    // directory; it is empty when the LDAP settings are missing.
                    GroupsAssociateUsers = await GetLDAPGroupsAssociateUsersList(CustomProperties, userList);
                }
               
                // Runs even when the dictionary is empty, for example when every lookup failed or
                // matched nothing.
                await LocalDbSync.MapUserGroups(GroupsAssociateUsers);
                bReturn = true;
            }
            catch (Exception ex)
            {
                bReturn = false;
            }
            return bReturn;
        }
        /// <summary>
        /// Same flow as GetUsersMapGroupsAsync, applied to hosts. It uses the attribute names
        /// configured for "Host", looks up Graph devices by displayName or LDAP computer objects,
        /// calls DeleteHostMap for hosts not found, and stores the result through MapHostGroups.
        /// </summary>
        public static async Task<bool> GetDeviceMapGroupsAsync()
        {
            bool bReturn = false;
            try
            {
                var CustomProperties = await LocalDbSync.GetCustomProperties("Host");
                var GroupsAssociateDevices = new Dictionary<string, List<int>>();
                var deviceList = await LocalDbSync.GetDeviceList();
                var propertiesToSelect = string.Join(",", CustomProperties);

                if (graphClient != null)
                {
                    try
                {
                    foreach (var device in deviceList)
                    {
                        try
                        {
                                var deviceData = await graphClient.Devices.GetAsync(requestConfiguration =>
                                {
                                    // Quotes in the device name are doubled as for users. The keys
                                    // built below use the same "attribute~value" form, with device
                                    // ids in the lists.
                                    requestConfiguration.QueryParameters.Filter = "displayName eq '" + device.DevicesName?.Replace("'", "''") + "'";
                                    requestConfiguration.QueryParameters.Select = propertiesToSelect.Split(',');
                                });
                                var result = deviceData?.Value?.FirstOrDefault();
                            if (result != null)
                            {
                                foreach (var CustomProperty in CustomProperties)
                                {
                                    var property = result.GetType().GetProperty(CustomProperty);
                                    if (property != null)
                                    {
                                        var Value = property.GetValue(result)?.ToString();
                                        if (Value != null)
                                        {
                                            if (GroupsAssociateDevices.ContainsKey(CustomProperty + "~" + Value))
                                            {
                                                var list = GroupsAssociateDevices[CustomProperty + "~" + Value];
                                                GroupsAssociateDevices.Remove(CustomProperty + "~" + Value);
                                                list.Add(device.DevicesId);
                                                GroupsAssociateDevices.Add(CustomProperty + "~" + Value, list);
                                            }
                                            else
                                            {
                                                var list = new List<int>();
                                                list.Add(device.DevicesId);
                                                GroupsAssociateDevices.Add(CustomProperty + "~" + Value, list);
                                            }
                                        }
                                    }
                                }
                            }
                            else
                            {
                                // Only a device missing from Graph is unmapped; one whose lookup
                                // threw keeps its current local mapping.
                                await LocalDbSync.DeleteHostMap(device.DevicesId);
                            }
                        }
                        catch (Exception ex)
                        {
                        }
                    }
                }
                catch (Exception ex)
                {
                }
            }
            else
                {
                    GroupsAssociateDevices = await GetLDAPGroupsAssociateDeviceList(CustomProperties, deviceList);
                }
               
                await LocalDbSync.MapHostGroups(GroupsAssociateDevices);
                bReturn = true;
            }
            catch (Exception ex) 
            {
                bReturn = false;
            }
            return bReturn;
        }
        /// <summary>
        /// Reads the LDAP path and bind credentials from the AD registry key, searches the
        /// directory once per user by name, and groups user ids by "attribute~value". Returns an
        /// empty dictionary when any of the three settings is empty or setup throws. If a later
        /// step fails, the entries collected so far are still returned.
        /// </summary>
        public static async Task<Dictionary<string, List<int>>> GetLDAPGroupsAssociateUsersList(List<string> CustomProperties, List<Users> usersList)
        {
            var GroupsAssociateUsers = new Dictionary<string, List<int>>();
            try
            {
                string LDAPPath = string.Empty;
                string LDAPUserID = string.Empty;
                string LDAPPassword = string.Empty;
                string registryPath = @"SOFTWARE\WOW6432Node\FENROTOR World\FENROTOR FlexReport Core\LDAP\AD\";
                using (RegistryKey baseKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64))
                {
                    // CreateSubKey opens the key and creates it when it is missing, which needs
                    // write access to that hive. A failure there ends in the outer catch with an
                    // empty result.
                    using (RegistryKey subKey = baseKey.CreateSubKey(registryPath))
                    {
                        if (subKey != null)
                        {
                            LDAPPath = string.IsNullOrEmpty(subKey.GetValue("LDAPPath") as string) ? string.Empty : Decrypt(subKey.GetValue("LDAPPath") as string);
                            LDAPUserID = string.IsNullOrEmpty(subKey.GetValue("LDAPUserID") as string) ? string.Empty : Decrypt(subKey.GetValue("LDAPUserID") as string);
                            LDAPPassword = string.IsNullOrEmpty(subKey.GetValue("LDAPPassword") as string) ? string.Empty : Decrypt(subKey.GetValue("LDAPPassword") as string);
                            subKey.Close();
                        }
                    }
                }
                // All three settings must be non-empty after decryption. A value that fails
                // Decrypt comes back empty and so disables the LDAP lookup.
                if (LDAPPath != string.Empty && LDAPUserID != string.Empty && LDAPPassword != string.Empty)
                {
                    try
                    {
                        using (DirectoryEntry entry = new DirectoryEntry(LDAPPath))
                        {
                            // The bind credentials set on the entry apply to the searcher built
                            // from it; the directory is contacted when FindOne runs.
                            entry.Username = LDAPUserID;
                            entry.Password = LDAPPassword;
                            using (DirectorySearcher searcher = new DirectorySearcher(entry))
                            {
                                foreach (var user in usersList)
                                {
                                    try
                                    {
                                        // The filter is reset on every pass because the next line
                                        // wraps the current one; without the reset, each user's
                                        // clause would nest inside the previous ones. For a user
                                        // named a*b the result is
                                        // (&(objectClass=user)(name=a\2ab)).
                                        searcher.Filter = "(objectClass=user)";

                                            searcher.Filter = "(&" + searcher.Filter + "(name=" + EscapeLdapFilterValue(user.UserName) + "))";
                                        

                                            searcher.SearchScope = SearchScope.Subtree;


                                        // FindOne returns the first match in the subtree. No
                                        // PropertiesToLoad are set, so the result carries all of
                                        // the entry's attributes that have values.
                                        SearchResult searchResult = searcher.FindOne();
                                        if (searchResult != null)
                                        {
                                            foreach (var CustomProperty in CustomProperties)
                                            {
                                                try
                                                {
                                                    // GetProperty returns an empty string for an absent
                                                    // attribute, and that attribute is skipped. The try
                                                    // around each attribute means one failing attribute
                                                    // skips only itself.
                                                    var Value = GetProperty(searchResult, CustomProperty);
                                                    if (Value != string.Empty)
                                                    {

                                                        if (GroupsAssociateUsers.ContainsKey(CustomProperty + "~" + Value))
                                                        {
                                                            var list = GroupsAssociateUsers[CustomProperty + "~" + Value];
                                                            GroupsAssociateUsers.Remove(CustomProperty + "~" + Value);
                                                            list.Add(user.UserId);
                                                            GroupsAssociateUsers.Add(CustomProperty + "~" + Value, list);
                                                        }
                                                        else
                                                        {
                                                            var list = new List<int>();
                                                            list.Add(user.UserId);
                                                            GroupsAssociateUsers.Add(CustomProperty + "~" + Value, list);
                                                        }

                                                    }
                                                }
                                                catch (Exception)
                                                {
                                                }
                                            }
                                        }
                                        else
                                        {
                                            // A user absent from the directory loses its local
                                            // mapping, as on the Graph path.
                                            await LocalDbSync.DeleteUserMap(user.UserId);
                                        }
                                    }
                                    catch (Exception ex)
                                    { }
                                }
                            }
                        }
                    }
                    catch (Exception)
                    {
                    }
                }
            }
            catch (Exception ex)
            { }
            return GroupsAssociateUsers;
        }
        /// <summary>
        /// Device counterpart of GetLDAPGroupsAssociateUsersList, searching computer objects by
        /// name. There is no try around each attribute here, so an exception while reading one
        /// attribute skips that device's remaining attributes; ids already added stay.
        /// </summary>
        public static async Task<Dictionary<string, List<int>>> GetLDAPGroupsAssociateDeviceList(List<string> CustomProperties, List<Devices> deviceList)
        {
            var GroupsAssociateDevices = new Dictionary<string, List<int>>();
            try
            {
                string LDAPPath = string.Empty;
                string LDAPUserID = string.Empty;
                string LDAPPassword = string.Empty;
                string registryPath = @"SOFTWARE\WOW6432Node\FENROTOR World\FENROTOR FlexReport Core\LDAP\AD\";
                using (RegistryKey baseKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64))
                {
                    using (RegistryKey subKey = baseKey.CreateSubKey(registryPath))
                    {
                        if (subKey != null)
                        {
                            LDAPPath = string.IsNullOrEmpty(subKey.GetValue("LDAPPath") as string) ? string.Empty : Decrypt(subKey.GetValue("LDAPPath") as string);
                            LDAPUserID = string.IsNullOrEmpty(subKey.GetValue("LDAPUserID") as string) ? string.Empty : Decrypt(subKey.GetValue("LDAPUserID") as string);
                            LDAPPassword = string.IsNullOrEmpty(subKey.GetValue("LDAPPassword") as string) ? string.Empty : Decrypt(subKey.GetValue("LDAPPassword") as string);
                            subKey.Close();
                        }
                    }
                }
                if (LDAPPath != string.Empty && LDAPUserID != string.Empty && LDAPPassword != string.Empty)
                {
                    using (DirectoryEntry entry = new DirectoryEntry(LDAPPath))
                    {
                        entry.Username = LDAPUserID;
                        entry.Password = LDAPPassword;
                        using (DirectorySearcher searcher = new DirectorySearcher(entry))
                        {
                            foreach (var device in deviceList)
                            {
                                try
                                {
                                    // Reset before wrapping, as for users. A host named PC(1)
                                    // gives (&(objectClass=computer)(name=PC\281\29)).
                                    searcher.Filter = "(objectClass=computer)";

                                    searcher.Filter = "(&" + searcher.Filter + "(name=" + EscapeLdapFilterValue(device.DevicesName) + "))";


                                    searcher.SearchScope = SearchScope.Subtree;


                                    SearchResult searchResult = searcher.FindOne();
                                    if (searchResult != null)
                                    {
                                        foreach (var CustomProperty in CustomProperties)
                                        {
                                            var Value = GetProperty(searchResult, CustomProperty);
                                            if (Value != string.Empty)
                                            {
                                                if (GroupsAssociateDevices.ContainsKey(CustomProperty + "~" + Value))
                                                {
                                                    var list = GroupsAssociateDevices[CustomProperty + "~" + Value];
                                                    GroupsAssociateDevices.Remove(CustomProperty + "~" + Value);
                                                    list.Add(device.DevicesId);
                                                    GroupsAssociateDevices.Add(CustomProperty + "~" + Value, list);
                                                }
                                                else
                                                {
                                                    var list = new List<int>();
                                                    list.Add(device.DevicesId);
                                                    GroupsAssociateDevices.Add(CustomProperty + "~" + Value, list);
                                                }
                                            }
                                        }
                                    }
                                    else
                                    {
                                        await LocalDbSync.DeleteHostMap(device.DevicesId);
                                    }
                                }
                                catch (Exception)
                                {
                                }
                            }
                        }
                    }
                }
            }

            catch (Exception)
            {
            }
            return GroupsAssociateDevices;
        }

        /// <summary>
        /// Replaces the five characters that carry meaning in an LDAP filter value with
        /// backslash-hex escapes, so they match literally instead of acting as wildcards or
        /// grouping. Every other character passes through unchanged. For example, a(b)* becomes
        /// a\28b\29\2a, and null becomes empty, which gives the clause (name=).
        /// </summary>
        private static string EscapeLdapFilterValue(string value)
        {
            if (value == null)
            {
                return string.Empty;
            }
            var builder = new StringBuilder();
            foreach (char c in value)
            {
                switch (c)
                {
                    case '\\': builder.Append(@"\5c"); break;
                    case '*': builder.Append(@"\2a"); break;
                    case '(': builder.Append(@"\28"); break;
                    case ')': builder.Append(@"\29"); break;
                    case '\0': builder.Append(@"\00"); break;
                    default: builder.Append(c); break;
                }
            }
            return builder.ToString();
        }

        /// <summary>
        /// Joins every value of a multi-valued attribute with a comma and space. An entry with
        /// values x and y for one attribute is therefore grouped under the single key "attribute~x,
        /// y", not under two keys. An absent attribute gives an empty string.
        /// </summary>
        public static string GetProperty(SearchResult searchResult, string PropertyName)
        {

            if (searchResult.Properties.Contains(PropertyName))
            {
                return string.Join(", ", searchResult.Properties[PropertyName].Cast<object>());
            }

            return string.Empty;
        }
        /// <summary>
        /// The cipher key is the 16-byte MD5 hash of the key text, which TripleDES accepts as a
        /// key. Encryption uses ECB with PKCS7 padding, and the output is Base64. Any exception
        /// returns the input unchanged, so the result is not always ciphertext.
        /// </summary>
        public static string Encrypt(string text)
        {
            try
            {
                using (var md5 = new MD5CryptoServiceProvider())
                {
                    using (var tripleDES = new TripleDESCryptoServiceProvider())
                    {
                        // ECB uses no IV, so Decrypt needs nothing but the same key text to
                        // reverse the result.
                        tripleDES.Key = md5.ComputeHash(UTF8Encoding.UTF8.GetBytes(key));
                        tripleDES.Mode = CipherMode.ECB;
                        tripleDES.Padding = PaddingMode.PKCS7;

                        using (ICryptoTransform transform = tripleDES.CreateEncryptor())
                        {
                            byte[] textBytes = UTF8Encoding.UTF8.GetBytes(text);
                            byte[] bytes = transform.TransformFinalBlock(textBytes, 0, textBytes.Length);
                            return Convert.ToBase64String(bytes, 0, bytes.Length);
                        }
                    }
                }
            }
            catch (Exception ex) { return text; }
        }

        /// <summary>
        /// Reverses Encrypt in three steps: decode the Base64, decrypt with TripleDES ECB using the
        /// same MD5-derived key and strip the PKCS7 padding, then read the bytes as UTF-8. Invalid
        /// Base64, a different key or bad padding throw and yield an empty string, which the
        /// registry readers above treat as an unset value.
        /// </summary>
        public static string Decrypt(string cipher)
        {
            try
            {
                using (var md5 = new MD5CryptoServiceProvider())
                {
                    using (var tripleDES = new TripleDESCryptoServiceProvider())
                    {
                        tripleDES.Key = md5.ComputeHash(UTF8Encoding.UTF8.GetBytes(key));
                        tripleDES.Mode = CipherMode.ECB;
                        tripleDES.Padding = PaddingMode.PKCS7;

                        using (ICryptoTransform transform = tripleDES.CreateDecryptor())
                        {
                            byte[] cipherBytes = Convert.FromBase64String(cipher);
                            byte[] bytes = transform.TransformFinalBlock(cipherBytes, 0, cipherBytes.Length);
                            return UTF8Encoding.UTF8.GetString(bytes);
                        }
                    }
                }
            }
            catch (Exception ex) { return ""; }
        }
    }
}
