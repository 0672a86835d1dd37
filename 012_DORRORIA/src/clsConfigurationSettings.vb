Imports System.Xml

''' <summary>
''' Reads the application's own .exe.config file directly as XML and returns the name of the default
''' database connection it selects.
''' </summary>
Public Class clsConfigurationSettings


    ''' <summary>
    ''' If the configuration object is listed in the collection of connectionstrings, the name is returned.
    ''' This can be changed to give an external way of changing the connection settings.
    ''' 
    ''' </summary>
    Public Function ReadDefaultConnectionString() As String
        ' Stays empty when defaultDatabase names any connection other than the three accepted
        ' ones, or when the attribute is missing and the Catch below swallows the error.
        Dim strReturn As String = String.Empty
        Dim docCfg As XmlDocument = New XmlDocument
        loadConfigDoc(docCfg)
        Dim node As XmlNode = docCfg.SelectSingleNode("configuration/dataConfiguration")
        If node Is Nothing Then
            Throw New System.Exception("connectionStrings section not found")
        End If
        Try
            If (node.Attributes("defaultDatabase").Value = "FENROTOR_FlexReport_Config.My.MySettings.FENROTORFlexReport_NET_ConnectionString") Then
                strReturn = node.Attributes("defaultDatabase").Value.ToString()
            ElseIf (node.Attributes("defaultDatabase").Value = "ConnectionStringServer") Then
                strReturn = node.Attributes("defaultDatabase").Value.ToString()
            ElseIf (node.Attributes("defaultDatabase").Value = "Connectionstring") Then
                strReturn = node.Attributes("defaultDatabase").Value.ToString()
            End If

        Catch exc As Exception
            'eat empty string
        End Try
        Return strReturn
    End Function

    ''' <summary>
    ''' Loads into the document passed in and returns that same instance. Throws when the config
    ''' file is not in the application base directory.
    ''' </summary>
    Public Function loadConfigDoc(ByVal cfgDoc As XmlDocument) As XmlDocument
        Dim fle As String = "FENROTORFlexReport.exe.config"
        Dim fn = System.AppDomain.CurrentDomain.BaseDirectory & fle
        If Not System.IO.File.Exists(fn) Then
            Throw New Exception(fn & " not found")
        End If

        cfgDoc.Load(fn)
        Return cfgDoc
    End Function
End Class
