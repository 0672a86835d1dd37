' Example: reads the DSLS report log named on the command line and prints the Detailed and Denials
' tables. With a saved row id and row text after the file name, it reads only the lines added since.
Module Program
    Sub Main(args As String())
        Dim lastRowId As Long = 0
        Dim lastRow As String = ""
        If args.Length > 2 Then
            lastRowId = CLng(args(1))
            lastRow = args(2)
        End If
        Dim ds As DataSet = New DSLS.DSLSRptLog().LoadDSLSReportLog(args(0), args.Length <= 2, lastRowId, lastRow)
        For Each t As DataTable In ds.Tables
            Console.WriteLine(t.TableName)
            For Each r As DataRow In t.Rows
                Console.WriteLine("  " & String.Join(" | ", r.ItemArray))
            Next
        Next
        Console.WriteLine("Last row: " & lastRowId & " " & lastRow)
    End Sub
End Module
