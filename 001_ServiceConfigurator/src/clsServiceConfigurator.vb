Imports System.Xml

''' <summary>
''' Reads and writes the database connection kept in this program's own .exe.config: the three
''' connection strings the suite uses and the dataConfiguration defaultDatabase that selects one.
''' </summary>
Public Class clsServiceConfigurator
    Private Const AccessName As String = "FENROTOR_FlexReport_Config.My.MySettings.FENROTORFlexReport_NET_ConnectionString"
    Private Const SqlLoginName As String = "ConnectionStringServer"
    Private Const WindowsLoginName As String = "Connectionstring"

    Public strSqlServerName As String = String.Empty
    Public strSqlDatabase As String = String.Empty
    Public strSqlUserId As String = String.Empty
    Public strSqlPassword As String = String.Empty
    Public strSqlWindowServerName As String = String.Empty
    Public strSqlWindowDatabase As String = String.Empty
    ' The Access database path.
    Public strAccessPath As String = String.Empty

    Private Function ConfigFile() As String
        Return System.AppDomain.CurrentDomain.BaseDirectory & "FENROTOR FlexReport Config.exe.config"
    End Function

    Private Function LoadConfig() As XmlDocument
        Dim doc As New XmlDocument()
        doc.Load(ConfigFile())
        Return doc
    End Function

    ''' <summary>
    ''' The connection name that dataConfiguration's defaultDatabase selects, when it is one of the
    ''' three; else an empty string.
    ''' </summary>
    Public Function ReadDefaultConnectionString() As String
        Dim node As XmlNode = LoadConfig().SelectSingleNode("configuration/dataConfiguration")
        If node Is Nothing OrElse node.Attributes("defaultDatabase") Is Nothing Then
            Return String.Empty
        End If
        Dim strName As String = node.Attributes("defaultDatabase").Value
        If strName = AccessName OrElse strName = SqlLoginName OrElse strName = WindowsLoginName Then
            Return strName
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Fills the fields from the three connection strings of the config file. The form passes its
    ''' Access path box; the values come from the file only.
    ''' </summary>
    Public Sub ReadConfigValue(ByVal strDBName As String)
        Dim doc As XmlDocument = LoadConfig()
        Dim sql As New System.Data.Common.DbConnectionStringBuilder()
        sql.ConnectionString = ReadConnectionString(doc, SqlLoginName)
        strSqlServerName = Value(sql, "Data Source")
        strSqlDatabase = Value(sql, "Initial Catalog")
        strSqlUserId = Value(sql, "User ID")
        strSqlPassword = Value(sql, "Password")

        Dim windows As New System.Data.Common.DbConnectionStringBuilder()
        windows.ConnectionString = ReadConnectionString(doc, WindowsLoginName)
        strSqlWindowServerName = Value(windows, "Data Source")
        strSqlWindowDatabase = Value(windows, "Initial Catalog")

        ' The importers read the path as everything after ";Data Source=", quotes trimmed.
        Dim access As String = ReadConnectionString(doc, AccessName)
        If access.Contains(";Data Source=") Then
            strAccessPath = access.Substring(access.IndexOf(";Data Source=") + 13).Trim(Chr(34))
        Else
            strAccessPath = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Saves a SQL Server connection ("SQL": SQL login, else Windows login) and selects it as the
    ''' default. strExtra is appended to the connection string.
    ''' </summary>
    Public Sub UpdateInstance(ByVal strUserId As String, ByVal strPassword As String, ByVal strServer As String, ByVal strDatabase As String, ByVal strExtra As String, ByVal strLoginType As String)
        If strLoginType = "SQL" Then
            WriteConnection(SqlLoginName, "Data Source=" & strServer & ";Initial Catalog=" & strDatabase & ";User ID=" & strUserId & ";Password=" & strPassword & ";" & strExtra, "System.Data.SqlClient")
        Else
            WriteConnection(WindowsLoginName, "Data Source=" & strServer & ";Initial Catalog=" & strDatabase & ";Integrated Security=True;" & strExtra, "System.Data.SqlClient")
        End If
    End Sub

    ''' <summary>
    ''' Saves the Access database path and selects it as the default. strExtra is appended to the
    ''' connection string.
    ''' </summary>
    Public Sub UpdateInstancemdb(ByVal strPath As String, ByVal strExtra As String)
        WriteConnection(AccessName, "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strPath & strExtra, "System.Data.OleDb")
    End Sub

    Private Function ReadConnectionString(ByVal doc As XmlDocument, ByVal strName As String) As String
        Dim node As XmlNode = doc.SelectSingleNode("configuration/connectionStrings/add[@name='" & strName & "']")
        If node Is Nothing OrElse node.Attributes("connectionString") Is Nothing Then
            Return String.Empty
        End If
        Return node.Attributes("connectionString").Value
    End Function

    Private Shared Function Value(ByVal builder As System.Data.Common.DbConnectionStringBuilder, ByVal strKey As String) As String
        Dim obj As Object = Nothing
        If builder.TryGetValue(strKey, obj) AndAlso obj IsNot Nothing Then
            Return obj.ToString()
        End If
        Return String.Empty
    End Function

    Private Sub WriteConnection(ByVal strName As String, ByVal strConnection As String, ByVal strProvider As String)
        Dim doc As XmlDocument = LoadConfig()
        Dim strings As XmlNode = doc.SelectSingleNode("configuration/connectionStrings")
        Dim node As XmlElement = CType(strings.SelectSingleNode("add[@name='" & strName & "']"), XmlElement)
        If node Is Nothing Then
            node = doc.CreateElement("add")
            node.SetAttribute("name", strName)
            strings.AppendChild(node)
        End If
        node.SetAttribute("connectionString", strConnection)
        node.SetAttribute("providerName", strProvider)
        CType(doc.SelectSingleNode("configuration/dataConfiguration"), XmlElement).SetAttribute("defaultDatabase", strName)
        doc.Save(ConfigFile())
    End Sub
End Class
