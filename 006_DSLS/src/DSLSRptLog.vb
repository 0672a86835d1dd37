''' <summary>
''' Reads a license server text log and turns its grant, return, timeout and denial lines into a
''' DataSet with tables named Detailed, Log and Denials. LoadDSLSReportLog walks the file line by
''' line and tags each matching line as OUT, IN or DENY. It cuts user, host, product and timestamp
''' out of each such line into a working table, then pairs each checkout with the first later
''' return. Lines in the realtime layout are split on "!", and the others go through splitter, which
''' breaks them on spaces outside quotes. Through its ByRef arguments the function hands back the
''' number and text of the last line read, so a later call can resume after that line.
''' </summary>
Public Class DSLSRptLog

    ''' <summary>
    ''' Returns the result DataSet, or, on any failure inside the Try, a DataSet whose only table is
    ''' Error. With bDSLSCompleteLog False, only lines after the one whose number equals
    ''' DSLSLastRowID and whose text equals strDSLSLastRowString are processed, and both ByRef
    ''' values are rewritten at the end. With bOnlyDenials True only denial lines get a state, so
    ''' the Detailed table stays empty.
    ''' </summary>
    Public Function LoadDSLSReportLog(ByVal strFullpath As String, ByVal bDSLSCompleteLog As Boolean, ByRef DSLSLastRowID As Long, ByRef strDSLSLastRowString As String, Optional ByVal bOnlyDenials As Boolean = False) As DataSet
        Dim strActualRow As String
        ' The file is opened before the Try, so a missing or locked file raises to the caller
        ' instead of producing the Error DataSet. FileShare.ReadWrite lets another process keep
        ' writing the log while it is read.
        Dim aFile As System.IO.FileStream = New System.IO.FileStream(strFullpath, _
                                           System.IO.FileMode.Open, _
                                           System.IO.FileAccess.Read, _
                                           System.IO.FileShare.ReadWrite)
        Dim oReader As System.IO.StreamReader = New System.IO.StreamReader(aFile)
        Dim strRowBefore As String = ""
        Dim ActualRowNumber As Integer = 0
        Try

            Dim Status As String = ""
            Dim Why As String = ""
            Dim Product As String = ""
            Dim User As String = ""
            Dim Host As String = ""
            Dim Licenses As String = ""
            Dim Server As String = ""
            Dim DateAndTime As Date
            Dim r As Array

            Dim HasError As Boolean = False
            Dim Format As Integer
            Dim Version_Nr As Double
            Dim Table_M As New DataTable
            Dim Table_Log As New DataTable
            Dim Table_Denials As New DataTable
            Dim Table_H As New DataTable
            Dim Table_D As New DataTable

            ' Only Table_D, Table_Log and Table_Denials are put into this DataSet; Table_M and
            ' Table_H stay local.
            Dim DSet As New DataSet
            Table_M.Columns.Add(New DataColumn("Server", System.Type.GetType("System.String")))
            Table_M.Columns.Add(New DataColumn("State", System.Type.GetType("System.String")))
            Table_M.Columns.Add(New DataColumn("Why", System.Type.GetType("System.String")))
            Table_M.Columns.Add(New DataColumn("Product", System.Type.GetType("System.String")))
            Table_M.Columns.Add(New DataColumn("Version", System.Type.GetType("System.String")))
            Table_M.Columns.Add(New DataColumn("PoolNr", System.Type.GetType("System.String")))
            Table_M.Columns.Add(New DataColumn("User", System.Type.GetType("System.String")))
            Table_M.Columns.Add(New DataColumn("Host", System.Type.GetType("System.String")))
            Table_M.Columns.Add(New DataColumn("Isv_Def", System.Type.GetType("System.String")))
            Table_M.Columns.Add(New DataColumn("Count", System.Type.GetType("System.String")))
            Table_M.Columns.Add(New DataColumn("Cur_Use", System.Type.GetType("System.String")))
            Table_M.Columns.Add(New DataColumn("Cur_Resuse", System.Type.GetType("System.String")))
            Table_M.Columns.Add(New DataColumn("Handle", System.Type.GetType("System.String")))
            Table_M.Columns.Add(New DataColumn("Share_Handle", System.Type.GetType("System.String")))
            Table_M.Columns.Add(New DataColumn("Process_Id", System.Type.GetType("System.String")))
            Table_M.Columns.Add(New DataColumn("Project", System.Type.GetType("System.String")))
            Table_M.Columns.Add(New DataColumn("Original_Product", System.Type.GetType("System.String")))
            Table_M.Columns.Add(New DataColumn("Original_Version", System.Type.GetType("System.String")))
            Table_M.Columns.Add(New DataColumn("Last_Attempt", System.Type.GetType("System.String")))
            Table_M.Columns.Add(New DataColumn("DateAndTime", System.Type.GetType("System.DateTime")))

            Table_H.Columns.Add(New DataColumn("Server", System.Type.GetType("System.String")))
            Table_H.Columns.Add(New DataColumn("Name", System.Type.GetType("System.String")))
            Table_H.Columns.Add(New DataColumn("Version", System.Type.GetType("System.String")))
            Table_H.Columns.Add(New DataColumn("PoolNr", System.Type.GetType("System.String")))
            Table_H.Columns.Add(New DataColumn("Count", System.Type.GetType("System.String")))
            Table_H.Columns.Add(New DataColumn("NrReservations", System.Type.GetType("System.String")))
            Table_H.Columns.Add(New DataColumn("Soft_Limit", System.Type.GetType("System.String")))
            Table_H.Columns.Add(New DataColumn("HostId", System.Type.GetType("System.String")))
            Table_H.Columns.Add(New DataColumn("Contract", System.Type.GetType("System.String")))
            Table_H.Columns.Add(New DataColumn("Customer", System.Type.GetType("System.String")))
            Table_H.Columns.Add(New DataColumn("Issuer", System.Type.GetType("System.String")))
            Table_H.Columns.Add(New DataColumn("Line_Item", System.Type.GetType("System.String")))
            Table_H.Columns.Add(New DataColumn("DateAndTime", System.Type.GetType("System.DateTime")))


            Table_D.Columns.Add(New DataColumn("Server", System.Type.GetType("System.String")))
            Table_D.Columns.Add(New DataColumn("Product", System.Type.GetType("System.String")))
            Table_D.Columns.Add(New DataColumn("Version", System.Type.GetType("System.String")))
            Table_D.Columns.Add(New DataColumn("User", System.Type.GetType("System.String")))
            Table_D.Columns.Add(New DataColumn("Host", System.Type.GetType("System.String")))
            Table_D.Columns.Add(New DataColumn("Handle", System.Type.GetType("System.String")))
            Table_D.Columns.Add(New DataColumn("Project", System.Type.GetType("System.String")))
            Table_D.Columns.Add(New DataColumn("DateAndTimeOut", System.Type.GetType("System.DateTime")))
            Table_D.Columns.Add(New DataColumn("DateAndTimeIn", System.Type.GetType("System.DateTime")))
            Table_D.Columns.Add(New DataColumn("Licenses", System.Type.GetType("System.String")))

            Table_Log.Columns.Add(New DataColumn("Server", System.Type.GetType("System.String")))
            Table_Log.Columns.Add(New DataColumn("Product", System.Type.GetType("System.String")))
            Table_Log.Columns.Add(New DataColumn("Version", System.Type.GetType("System.String")))
            Table_Log.Columns.Add(New DataColumn("Count", System.Type.GetType("System.String")))
            Table_Log.Columns.Add(New DataColumn("Cur_Use", System.Type.GetType("System.String")))
            Table_Log.Columns.Add(New DataColumn("Cur_Resuse", System.Type.GetType("System.String")))

            Table_Log.Columns.Add(New DataColumn("DateAndTime", System.Type.GetType("System.DateTime")))


            Table_Denials.Columns.Add(New DataColumn("Product", System.Type.GetType("System.String")))
            Table_Denials.Columns.Add(New DataColumn("Version", System.Type.GetType("System.String")))
            Table_Denials.Columns.Add(New DataColumn("User", System.Type.GetType("System.String")))
            Table_Denials.Columns.Add(New DataColumn("Host", System.Type.GetType("System.String")))
            Table_Denials.Columns.Add(New DataColumn("Count", System.Type.GetType("System.String")))
            Table_Denials.Columns.Add(New DataColumn("DateAndTime", System.Type.GetType("System.DateTime")))

            ' Reading always starts at the first line. Resuming works by counting lines, not by
            ' byte offset, so the stored row number and text must refer to this same file.
            oReader.BaseStream.Seek(0, IO.SeekOrigin.Begin)
            ' bLastFound True means the resume point has been passed; a complete read starts with
            ' it already set.
            Dim bLastFound As Boolean = True
            If bDSLSCompleteLog = False Then
                bLastFound = False
            End If
            'Read Records
            Dim bLastRowActual As Boolean
            Dim StateFound As String = ""
            ' brealtime switches on at the first line holding a realtime keyword and is never
            ' reset, so every later non-denial line is split on "!" as well.
            Dim brealtime As Boolean = False
            Dim detailed As Boolean = True
            ' Peek returns -1 at end of stream, which ends the loop.
            Do While oReader.Peek() > -1
                ActualRowNumber = ActualRowNumber + 1
                strActualRow = oReader.ReadLine()

                Dim l As Integer = strActualRow.Length
                strRowBefore = strActualRow

                ' if not yet found This Row automaticaly all previous and This row is skyped
                If bLastFound = False Then
                    If bDSLSCompleteLog = False Then
                        ' Both the number and the text must match. If another line now sits at
                        ' that number, the marker is never found and no line is processed.
                        If DSLSLastRowID = ActualRowNumber Then
                            If strDSLSLastRowString = strRowBefore Then
                                bLastFound = True
                            End If
                        End If
                    End If
                End If

                bLastRowActual = bLastFound AndAlso (bDSLSCompleteLog Or DSLSLastRowID < ActualRowNumber)
                ' Empty lines are skipped but have already been counted, so row numbers stay
                ' aligned with the file.
                If l > 0 Then
                    Dim FirstChar As Char = strActualRow(0)
                    'start line of the record find 
                    If bLastRowActual Then
                        ' IndexOf > 0 means a keyword found at position 0 does not count as a
                        ' match.
                        If strRowBefore.IndexOf("detached from client") > 0 Or strRowBefore.IndexOf("detached by timeout from client") > 0 Or strRowBefore.IndexOf("granted to client") > 0 Or strRowBefore.IndexOf("no more available license") > 0 Or strRowBefore.IndexOf("Grant!") > 0 Or strRowBefore.IndexOf("Detachment!") > 0 Or strRowBefore.IndexOf("TimeOut!") > 0 Or strRowBefore.IndexOf("Extraction!") > 0 Or strRowBefore.IndexOf("Extraction!") > 0 Or strRowBefore.IndexOf("Return!") > 0 Or strRowBefore.IndexOf("Recovery!") > 0 Then
                            If detailed = True _
                            AndAlso (strRowBefore.IndexOf("Grant!") > 0 Or strRowBefore.IndexOf("Detachment!") > 0 Or strRowBefore.IndexOf("TimeOut!") > 0 Or strRowBefore.IndexOf("Extraction!") > 0 Or strRowBefore.IndexOf("Extraction!") > 0 Or strRowBefore.IndexOf("Return!") > 0 Or strRowBefore.IndexOf("Recovery!") > 0) Then
                                brealtime = True
                            End If
                            ' Only Why and StateFound are reset for each line; the other fields
                            ' carry over until a branch below sets them.
                            Why = ""
                            StateFound = ""
                            If bOnlyDenials = False Then
                                ' The checks run in order and later ones overwrite earlier ones: a
                                ' line with both return and grant text ends as OUT, and the DENY
                                ' test below overrides all of them.
                                If strRowBefore.IndexOf("detached from client") > 0 Or strRowBefore.IndexOf("Detachment!") > 0 Or strRowBefore.IndexOf("Return!") > 0 Or strRowBefore.IndexOf("Recovery!") > 0 Then
                                    StateFound = "IN"
                                End If
                                If strRowBefore.IndexOf("detached by timeout from client") > 0 Or strRowBefore.IndexOf("TimeOut!") > 0 Then
                                    StateFound = "IN"
                                    Why = "TIMEOUT"
                                End If
                                If strRowBefore.IndexOf("granted to client") > 0 Or strRowBefore.IndexOf("Grant!") > 0 Or strRowBefore.IndexOf("Extraction!") > 0 Then
                                    StateFound = "OUT"
                                End If
                            End If

                            If strRowBefore.IndexOf("no more available license") > 0 Then
                                StateFound = "DENY"
                            End If


                            ' Denial lines always go through splitter, even when brealtime is on,
                            ' because the DENY branch reads r(0) and r(1) as date and time.
                            If brealtime = True And StateFound <> "DENY" Then
                                r = strRowBefore.Split(CChar("!"))
                            Else
                                r = Splitter(strRowBefore)
                            End If

                            Select Case StateFound
                                Case "OUT"
                                    If brealtime = True Then
                                        ' In the realtime layout field 2 is the product, field 8
                                        ' the host followed by " (", field 10 the user, and field
                                        ' 0 the date and time separated by a space. If field 8 has
                                        ' no " (", IndexOf gives -1, Substring throws, and the
                                        ' call returns the Error DataSet.
                                        Host = r(8).ToString.Substring(0, r(8).indexof(" ("))
                                        User = r(10).ToString
                                        Status = StateFound
                                        Product = r(2).ToString
                                        Server = "DSLS"
                                        ' Licenses is a String, so the count is stored as "1". Each
                                        ' matched line stands for one license.
                                        Licenses = 1
                                        ' Slashes in the date become dashes. Of the time token the
                                        ' first eight characters are kept, the ninth is dropped
                                        ' and the next three follow a dot, so 10:11:12:345 becomes
                                        ' 10:11:12.345.
                                        DateAndTime = Convert.ToDateTime(r(0).split(" ")(0).Replace("/", "-") + " " + r(0).split(" ")(1).ToString.Substring(0, 8) + "." + _
                                         r(0).split(" ")(1).Substring(9, 3))
                                    Else
                                        ' Host is the text between the first two "|". The guard
                                        ' needs the first "|" after position 0 and a non-empty
                                        ' host; otherwise none of the fields change for this line.
                                        Dim StartIndex As Integer = strRowBefore.IndexOf("|")
                                        Dim EndIndex As Integer = strRowBefore.Substring(StartIndex + 1).IndexOf("|")
                                        If StartIndex > 0 And EndIndex > 0 Then
                                            Host = strRowBefore.Substring(StartIndex + 1, EndIndex)
                                            StartIndex = strRowBefore.IndexOf("to client")
                                            ' The offset skips "to client" plus one more
                                            ' character, the space. For "... to client u1 on ..."
                                            ' User becomes u1. If no space follows the user,
                                            ' EndIndex is -1, Substring throws, and the call
                                            ' returns the Error DataSet.
                                            EndIndex = strRowBefore.Substring(StartIndex + 1 + "to client".Length).IndexOf(" ")
                                            User = strRowBefore.Substring(StartIndex + 1 + "to client".Length, EndIndex)

                                            Status = StateFound
                                            ' In the space-split layout r(0) is the date, r(1) the
                                            ' time, r(3) the server and r(4) the product.
                                            Product = r(4).ToString
                                            Server = r(3).ToString
                                            Licenses = 1
                                            DateAndTime = Convert.ToDateTime(r(0).ToString.Replace("/", "-") & " " & r(1).ToString.Substring(0, 8) & "." & _
                                                                 r(1).ToString.Substring(9, 3))
                                        End If
                                    End If
                                ' This uses the same extraction as OUT, keyed on "from client",
                                ' which both the plain return and the timeout wording contain.
                                Case "IN"
                                    If brealtime = True Then
                                        Host = r(8).ToString.Substring(0, r(8).indexof(" ("))
                                        User = r(10).ToString
                                        Status = StateFound
                                        Product = r(2).ToString
                                        Server = "DSLS"
                                        Licenses = 1
                                        DateAndTime = Convert.ToDateTime(r(0).Split(" ")(0).Replace("/", "-") + " " + r(0).Split(" ")(1).ToString.Substring(0, 8) + "." + _
                                         r(0).Split(" ")(1).Substring(9, 3))
                                    Else
                                        Dim StartIndex As Integer = strRowBefore.IndexOf("|")
                                        Dim EndIndex As Integer = strRowBefore.Substring(StartIndex + 1).IndexOf("|")
                                        If StartIndex > 0 And EndIndex > 0 Then
                                            Host = strRowBefore.Substring(StartIndex + 1, EndIndex)
                                            StartIndex = strRowBefore.IndexOf("from client")
                                            EndIndex = strRowBefore.Substring(StartIndex + 1 + "from client".Length).IndexOf(" ")
                                            User = strRowBefore.Substring(StartIndex + 1 + "from client".Length, EndIndex)

                                            Status = StateFound
                                            Product = r(4).ToString
                                            Server = r(3).ToString
                                            Licenses = 1
                                            DateAndTime = Convert.ToDateTime(r(0).ToString.Replace("/", "-") & " " & r(1).ToString.Substring(0, 8) & "." & _
                                                                 r(1).ToString.Substring(9, 3))
                                        End If
                                    End If
                                Case "DENY"
                                    Status = StateFound

                                    '	LICENSESERV SHELL64BIT(1.00) not granted by license server on request from user=... Host=... Product=PWDMOA process_id=4388 handle=...

                                    Dim StartIndex As Integer = strRowBefore.IndexOf("LICENSESERV ")
                                    ' 12 is the length of "LICENSESERV " including its space.
                                    ' EndIndex is where "not granted" starts in the rest of the
                                    ' line, and length EndIndex - 1 drops the space before it. For
                                    ' "SHELL64BIT(1.00) not granted" EndIndex is 17, so Product is
                                    ' the 16 characters SHELL64BIT(1.00).
                                    Dim EndIndex As Integer = strRowBefore.Substring(StartIndex + 12).IndexOf("not granted")

                                    If StartIndex > 0 And EndIndex > 0 Then
                                        Product = strRowBefore.Substring(StartIndex + 12, EndIndex - 1)
                                        StartIndex = strRowBefore.IndexOf("|")
                                        EndIndex = strRowBefore.Substring(StartIndex + 1).IndexOf("|")
                                        Host = strRowBefore.Substring(StartIndex + 1, EndIndex)
                                        StartIndex = strRowBefore.IndexOf("from client")
                                        EndIndex = strRowBefore.Substring(StartIndex + 1 + "from client".Length).IndexOf(" ")
                                        User = strRowBefore.Substring(StartIndex + 1 + "from client".Length, EndIndex)

                                        ' Denials get an empty Server, and Version is never filled
                                        ' for them.
                                        Server = ""
                                        Licenses = 1
                                        DateAndTime = Convert.ToDateTime(r(0).ToString.Replace("/", "-") & " " & r(1).ToString.Substring(0, 8) & "." & _
                                                         r(1).ToString.Substring(9, 3))
                                    End If


                                    ' The denial row is added even when the guard above fails; it
                                    ' then carries the previous line's fields.
                                    Dim row_D As DataRow
                                    row_D = Table_Denials.NewRow
                                    row_D("Product") = Product.Trim
                                    row_D("User") = User.Trim
                                    row_D("Host") = Host.Trim
                                    row_D("Count") = Licenses.Trim
                                    row_D("DateAndTime") = DateAndTime
                                    Table_Denials.Rows.Add(row_D)
                            End Select
                            ' Every matched line adds a row here, DENY included (State DENY, so it
                            ' makes no session). Fields not set in this pass keep the values of the
                            ' previous matched line. Table_M is used only for pairing and the
                            ' emptiness check and is not returned.
                            Dim row_M As DataRow
                            row_M = Table_M.NewRow
                            row_M("Server") = Server.Trim
                            row_M("State") = Status.Trim
                            row_M("Why") = Why.Trim
                            row_M("Product") = Product.Trim
                            row_M("User") = User.Trim
                            row_M("Host") = Host.Trim
                            row_M("Count") = Licenses.Trim
                            row_M("DateAndTime") = DateAndTime
                            Table_M.Rows.Add(row_M)

                        End If
                    End If


                End If


            Loop
            oReader.Close()
            aFile.Close()

            ' The marker was never reached. Line numbers start at 1, so with ID 0 a later
            ' incremental call again finds no marker; only a complete read processes the file
            ' then.
            If bDSLSCompleteLog = False And bLastFound = False Then
                DSLSLastRowID = 0
                strDSLSLastRowString = "FENROTOR World Re-read this log"
            Else
                ' Otherwise the last line read, matched or not, becomes the resume point. This
                ' runs before the emptiness check, so the position is updated even when the call
                ' ends in the Error DataSet.
                DSLSLastRowID = ActualRowNumber
                strDSLSLastRowString = strActualRow
            End If


            ' An incremental call that meets no new matched line therefore returns the Error
            ' DataSet rather than empty tables.
            If Table_M.Rows.Count = 0 AndAlso Table_H.Rows.Count = 0 Then
                Throw New ApplicationException("The 'DSLS Report Log' is empty")
            End If
            'Create Detailed Table
            Dim Matches() As DataRow
            If bOnlyDenials = False Then
                ' Each OUT row becomes a session with its return time; each IN row without an
                ' earlier checkout becomes a session with only a return time.
                For Each row As DataRow In Table_M.Rows
                    If row("State") = "IN" Or row("State") = "OUT" Then
                        ' These are the OUT rows at or before this row for the same product, user
                        ' and host. Quotes are doubled so names with apostrophes stay valid filter
                        ' literals, and the time is written in round-trip format for the
                        ' comparison.
                        Matches = Table_M.Select("State='OUT' AND Product='" & row("Product").ToString.Replace("'", "''") & "' AND User='" & row("User").ToString.Replace("'", "''") & "' AND Host='" & row("Host").ToString.Replace("'", "''") & "' AND DateAndTime<='" & CDate(row("DateAndTime")).ToString("o") & "'", "DateAndTime")
                        ' And binds tighter than Or. OUT rows always produce a Detailed row, and
                        ' IN rows only when no earlier OUT exists, because a paired IN is already
                        ' covered by its OUT's row.
                        If row("State") = "IN" And Matches.Length = 0 Or row("State") = "OUT" Then
                            Dim row_D As DataRow = Table_D.NewRow
                            row_D("Server") = row("Server").Trim
                            row_D("Product") = row("Product").Trim
                            row_D("User") = row("User").Trim
                            row_D("Host") = row("Host").Trim
                            ' Handle is always set to 0 here.
                            row_D("Handle") = 0
                            If row("State") = "OUT" Then
                                row_D("DateAndTimeOut") = row("DateAndTime")
                            End If
                            If row("State") = "OUT" Then
                                ' These are the IN rows at or after the checkout, sorted
                                ' ascending, so Matches(0) is the first return. Several OUTs
                                ' before one IN all take that same IN, and an OUT with no later IN
                                ' leaves DateAndTimeIn null.
                                Matches = Table_M.Select("State='IN' AND Product='" & row_D("Product").ToString.Replace("'", "''") & "' AND User='" & row_D("User").ToString.Replace("'", "''") & "' AND Host='" & row_D("Host").ToString.Replace("'", "''") & "' AND DateAndTime>='" & CDate(row("DateAndTime")).ToString("o") & "'", "DateAndTime")
                                If Matches.Length > 0 Then
                                    row_D("DateAndTimeIn") = Matches(0)("DateAndTime")
                                End If
                            ElseIf row("State") = "IN" Then
                                row_D("DateAndTimeIn") = row("DateAndTime")
                            End If
                            row_D("Licenses") = row("Count")
                            Table_D.Rows.Add(row_D)
                        End If
                    End If
                Next
            End If
            ' The add order fixes indexes 0 to 2, and the names set below rely on it.
            DSet.Tables.Add(Table_D)
            DSet.Tables.Add(Table_Log)
            DSet.Tables.Add(Table_Denials)
            DSet.Tables(0).TableName = "Detailed"
            DSet.Tables(1).TableName = "Log"
            DSet.Tables(2).TableName = "Denials"
            ' When HasError is set, an Error table with format and version text is appended beside
            ' the three result tables.
            If HasError = True Then
                oReader.Close()
                aFile.Close()

                Dim E_Table As DataTable = DSet.Tables.Add("Error")
                E_Table.Columns.Add("ErrorText")
                Dim E_Row As DataRow = E_Table.NewRow
                E_Row("ErrorText") = "File is not in correct Format or Version," + Chr(13) + Chr(10) + _
                "Details are here : " + Chr(13) + Chr(10) + _
                    "Format : " + Format.ToString + ", " + Chr(13) + Chr(10) + _
                    "Version : " + Version_Nr.ToString + " ."
                E_Table.Rows.Add(E_Row)
            End If
            Return DSet
        Catch ex As Exception
            ' Any exception after the file is opened lands here, including the empty-log one and
            ' parse failures. Both handles are closed, and failure is signalled by a fresh DataSet
            ' holding only an Error table, not by an exception.
            oReader.Close()
            aFile.Close()

            Dim E_DSet As New DataSet
            Dim E_Table As DataTable = E_DSet.Tables.Add("Error")
            E_Table.Columns.Add("ErrorText")
            Dim E_Row As DataRow = E_Table.NewRow
            E_Row("ErrorText") = ex
            E_Table.Rows.Add(E_Row)
            Return E_DSet
        End Try
    End Function

    ''' <summary>
    ''' The quotes keep quoted text together. Example: a "b c" d yields the three fields a, b c and
    ''' d. Runs of spaces give empty fields that shift later indexes, tabs already in the input
    ''' split too, and an unmatched quote keeps the rest of the line in one field.
    ''' </summary>
    Private Function splitter(ByVal StringToSplit As String) As String()
        'Spaces outside quotes become tabs, quotes are dropped
        Dim InsideQuotes As Boolean = False
        Dim ActualChar As Char
        Dim buf As String = ""
        For i As Integer = 0 To StringToSplit.Length - 1
            ActualChar = StringToSplit(i)
            If ActualChar = """" And InsideQuotes = False Then
                InsideQuotes = True
            ElseIf ActualChar = """" And InsideQuotes = True Then
                InsideQuotes = False
            ElseIf InsideQuotes = False And ActualChar = " " Then
                ActualChar = Chr(9)
            End If
            If ActualChar <> """" Then
                buf = buf & ActualChar
            End If
        Next
        Return buf.Split(Chr(9))
    End Function

End Class
