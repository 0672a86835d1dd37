''' <summary>
''' The error log: Save appends a dated entry to FENROTORFlexReportDBA.log in the temp folder.
''' A failure to write is ignored, so logging never raises an error of its own.
''' </summary>
Public Class ClsLogError

    Public Shared Sub Save(ByVal strTitle As String, ByVal strDetail As String)
        Try
            My.Computer.FileSystem.WriteAllText(IO.Path.Combine(IO.Path.GetTempPath(), "FENROTORFlexReportDBA.log"), _
                Now() & " " & strTitle & vbNewLine & strDetail & vbNewLine, True)
        Catch
            'do nothing
        End Try
    End Sub

End Class
