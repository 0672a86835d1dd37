Imports System.Globalization

Namespace RanorexReader
    ''' <summary>
    ''' Reads a Ranorex licence-server log into a DataSet with one table, "Detailed": one row per
    ''' session (Feature, UserName, HostName, SessionId, LeasedCount, DateAndTimeIn, DateAndTimeOut).
    ''' The log holds one line per lease event, its fields separated by semicolons:
    '''   time;event;feature;user;host;session id;leased count
    '''   2026-03-02 08:15:00;Lease;Ranorex Studio;anna;pc-anna;1001;1
    '''   2026-03-02 11:40:12;Release;Ranorex Studio;anna;pc-anna;1001;1
    ''' A Lease opens the session with that id (DateAndTimeOut, the checkout), a Release closes it
    ''' (DateAndTimeIn, the check-in). A session begun before the file has only DateAndTimeIn, one
    ''' still open at its end only DateAndTimeOut (the other is DBNull).
    ''' Lines with any other event, such as a header, are skipped.
    ''' </summary>
    Public Class RanorexReader

        ''' <summary>
        ''' Parses the log. Unless bComplete is True, the lines up to lastRowId are skipped when that
        ''' line still reads lastRowString; otherwise the whole file is read.
        ''' </summary>
        Public Function ReadData(ByVal path As String, ByVal bComplete As Boolean, ByVal lastRowId As Long, ByVal lastRowString As String) As DataSet
            Dim Table_D As New DataTable("Detailed")
            Table_D.Columns.Add(New DataColumn("Feature", System.Type.GetType("System.String")))
            Table_D.Columns.Add(New DataColumn("UserName", System.Type.GetType("System.String")))
            Table_D.Columns.Add(New DataColumn("HostName", System.Type.GetType("System.String")))
            Table_D.Columns.Add(New DataColumn("SessionId", System.Type.GetType("System.String")))
            Table_D.Columns.Add(New DataColumn("LeasedCount", System.Type.GetType("System.Int32")))
            Table_D.Columns.Add(New DataColumn("DateAndTimeIn", System.Type.GetType("System.DateTime")))
            Table_D.Columns.Add(New DataColumn("DateAndTimeOut", System.Type.GetType("System.DateTime")))

            Dim lines As String() = IO.File.ReadAllLines(path)
            Dim iFirst As Integer = 0
            If Not bComplete AndAlso lastRowId > 0 AndAlso lastRowId <= lines.Length AndAlso lines(CInt(lastRowId) - 1) = lastRowString Then
                iFirst = CInt(lastRowId)
            End If

            ' Open sessions by session id, until their Release is read.
            Dim openRows As New Dictionary(Of String, DataRow)
            For i As Integer = iFirst To lines.Length - 1
                Dim r As String() = lines(i).Split(";"c)
                If r.Length < 7 Then Continue For
                Dim sEvent As String = r(1).Trim.ToUpper
                If sEvent <> "LEASE" And sEvent <> "RELEASE" Then Continue For
                Dim DateAndTime As Date = Date.ParseExact(r(0).Trim, "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
                Dim sSession As String = r(5).Trim

                Dim dr As DataRow = Nothing
                If sEvent = "LEASE" OrElse Not openRows.TryGetValue(sSession, dr) Then
                    dr = Table_D.NewRow()
                    dr("Feature") = r(2).Trim
                    dr("UserName") = r(3).Trim
                    dr("HostName") = r(4).Trim
                    dr("SessionId") = sSession
                    dr("LeasedCount") = CInt(r(6).Trim)
                    Table_D.Rows.Add(dr)
                End If
                If sEvent = "LEASE" Then
                    dr("DateAndTimeOut") = DateAndTime
                    openRows(sSession) = dr
                Else
                    dr("DateAndTimeIn") = DateAndTime
                    openRows.Remove(sSession)
                End If
            Next

            Dim DSet As New DataSet
            DSet.Tables.Add(Table_D)
            Return DSet
        End Function
    End Class
End Namespace
