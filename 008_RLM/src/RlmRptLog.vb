''' <summary>
''' Parses a license server report log into a DataSet holding three tables: per-checkout
''' reservations ("Detailed"), per-event usage rows ("Log") and denials ("Denials"). ReadRptLogFile
''' reads the file line by line and fills working tables for events, product definitions and
''' denials. It then calls Gen_dtbOutput3 to pair check-outs with check-ins and to add synthetic
''' check-ins for roaming licenses, and builds log rows through AddTo_dtbOutput4. Gen_Cur_roam then
''' keeps a running roaming count on those log rows. The ByRef row number and last-line text let a
''' later call skip lines already read. Any exception, and any unsupported format, is returned as an
''' "Error" table rather than thrown.
''' </summary>
Public Class RlmRptLog
    ''' <summary>
    ''' Reset to a separator line at the start of each ReadRptLogFile call; at the end of the call
    ''' the counter and the elapsed seconds are appended to it.
    ''' </summary>
    Public log As String
    ''' <summary>
    ''' Fallback check-in time used by Gen_dtbOutput3 when a roaming reservation has no check-in.
    ''' Any check-out later than this date therefore takes the expected-return branch there.
    ''' </summary>
    Public Shared dtSystemDefault As Date = DateSerial(2001, 1, 1)

    Private debugIndex As Integer
    Private debugTime As Double
    ''' <summary>
    ''' Whole seconds spent in the last ReadRptLogFile call: the difference of two Timer readings,
    ''' rounded by CInt.
    ''' </summary>
    Private mElapsedTime As Double

    ''' <summary>
    ''' Working table of every parsed event (OUT, IN, DENY and the SHUTDOWN markers). Its Index
    ''' column records each row's position at insertion, and Gen_dtbOutput3 and AddTo_dtbOutput4
    ''' read these rows.
    ''' </summary>
    Private dtbOutput1 As DataTable
    ''' <summary>
    ''' One row per PRODUCT line, stamped with the latest absolute time seen. AddTo_dtbOutput4 looks
    ''' up licence counts here.
    ''' </summary>
    Private dtbOutput2 As DataTable
    ''' <summary>
    ''' Reservation rows, each pairing a check-out with its check-in where one is found, or holding
    ''' a lone check-in.
    ''' </summary>
    Private dtbOutput3 As DataTable
    ''' <summary>
    ''' Usage log rows built from IN and OUT events, carrying Cur_roam for Gen_Cur_roam.
    ''' </summary>
    Private dtbOutput4 As DataTable
    ''' <summary>
    ''' Denial rows; this table is returned unchanged as "Denials".
    ''' </summary>
    Private dtbOutput5 As DataTable
    ''' <summary>
    ''' Empty clones of dtbOutput3 and dtbOutput4, filled in Index order just before return and then
    ''' returned.
    ''' </summary>
    Private dtbOutput3new As DataTable
    Private dtbOutput4new As DataTable

    ''' <summary>
    ''' Set by each START line and stamped on every row built afterwards. It is a class field so
    ''' that AddTo_dtbOutput4 can read it after the read loop, when it holds the server of the last
    ''' START read.
    ''' </summary>
    Private strServer As String = ""

    ''' <summary>
    ''' Reads the whole file on every call. Lines other than OUT, IN and DENY are always processed
    ''' so that server, year, format and products stay current. OUT, IN and DENY lines become rows
    ''' only when they lie after the position saved in RLMLastRowID and strRLMLastRowString by the
    ''' previous call, or on every line when bRLMCompleteLog is True. On success both ByRef values
    ''' are updated for the next call.
    ''' </summary>
    Public Function ReadRptLogFile(ByVal strFullpath As String, ByVal bRLMCompleteLog As Boolean, ByRef RLMLastRowID As Long, ByRef strRLMLastRowString As String) As DataSet
        debugIndex = 0
        debugTime = Microsoft.VisualBasic.DateAndTime.Timer
        log = "-------------------------------"
        Dim culture As New System.Globalization.CultureInfo("en-US")

        debugLog(Now & " Debug log (ProcessRLM) RlmRptLog start 1")
        ' FileShare.ReadWrite lets the file be opened while another process still holds it open
        ' for writing.
        Dim fs As New System.IO.FileStream(strFullpath, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)

        Dim sr As New IO.StreamReader(fs)
        Dim RowCount As Integer = 0
        Dim strfileContent As String = ""
        Try

            ' These locals carry the fields of the line being parsed. Each OUT, IN and DENY branch
            ' assigns every field it later writes, using Nothing for fields the format lacks, so
            ' values from an earlier line do not leak into the row.
            Dim strState As String = ""
            Dim strWhy As String = ""
            Dim strProduct As String = ""
            Dim strVersion As String = ""
            Dim strPoolNr As String = ""
            Dim strUser As String = ""
            Dim strHost As String = ""
            Dim strIsv_Def As String = ""
            Dim strCount As String = ""
            Dim strCur_Use As String = ""
            Dim strCur_Resuse As String = ""
            Dim strHandle As String = ""
            Dim strShare_Handle As String = ""
            Dim strProcess_Id As String = ""
            Dim strProject As String = ""
            Dim strOriginal_Product As String = ""
            Dim strOriginal_Version As String = ""
            Dim strLast_Attempt As String = ""
            strServer = ""

            Dim strName As String = ""
            Dim strNrReservations As String = ""
            Dim strSoft_Limit As String = ""
            Dim strHostId As String = ""
            Dim strContract As String = ""
            Dim strCustomer As String = ""
            Dim strIssuer As String = ""
            Dim strLine_Item As String = ""

            ' intFormat and dblVersion come from the header line. dtDateTime is the latest
            ' absolute date and time seen. strCurYear supplies the year for timestamps written as
            ' month/day only.
            Dim intFormat As Integer = 0
            Dim dblVersion As Double = 0
            Dim dtDateTime As New Date
            Dim dtEventDateTime As Date
            Dim strCurYear As String = ""
            Dim arrayString() As String

            Dim bFormatNotCorrect As Boolean = False

            'RLM_ROAMING
            dtbOutput1 = New DataTable
            dtbOutput2 = New DataTable
            dtbOutput3 = New DataTable
            dtbOutput4 = New DataTable
            dtbOutput5 = New DataTable
            dtbOutput3new = New DataTable
            dtbOutput4new = New DataTable

            Dim dtrOutput As DataRow
            ' Marker rows added only to bound reservations in Gen_dtbOutput3; they are removed
            ' from dtbOutput1 before return.
            Dim dtrDelete As New List(Of DataRow)
            Dim dtsOutput As DataSet = New DataSet


            ' Event table schema. Every field is kept as text, and only the event time is a
            ' DateTime.
            dtbOutput1.Columns.Add(New DataColumn("Server", System.Type.GetType("System.String")))
            dtbOutput1.Columns.Add(New DataColumn("State", System.Type.GetType("System.String")))
            dtbOutput1.Columns.Add(New DataColumn("Why", System.Type.GetType("System.String")))
            dtbOutput1.Columns.Add(New DataColumn("Product", System.Type.GetType("System.String")))
            dtbOutput1.Columns.Add(New DataColumn("Version", System.Type.GetType("System.String")))
            dtbOutput1.Columns.Add(New DataColumn("PoolNr", System.Type.GetType("System.String")))
            dtbOutput1.Columns.Add(New DataColumn("User", System.Type.GetType("System.String")))
            dtbOutput1.Columns.Add(New DataColumn("Host", System.Type.GetType("System.String")))
            dtbOutput1.Columns.Add(New DataColumn("Isv_Def", System.Type.GetType("System.String")))
            dtbOutput1.Columns.Add(New DataColumn("Count", System.Type.GetType("System.String")))
            dtbOutput1.Columns.Add(New DataColumn("Cur_Use", System.Type.GetType("System.String")))
            dtbOutput1.Columns.Add(New DataColumn("Cur_Resuse", System.Type.GetType("System.String")))
            dtbOutput1.Columns.Add(New DataColumn("Handle", System.Type.GetType("System.String")))
            dtbOutput1.Columns.Add(New DataColumn("Share_Handle", System.Type.GetType("System.String")))
            dtbOutput1.Columns.Add(New DataColumn("Process_Id", System.Type.GetType("System.String")))
            dtbOutput1.Columns.Add(New DataColumn("Project", System.Type.GetType("System.String")))
            dtbOutput1.Columns.Add(New DataColumn("Original_Product", System.Type.GetType("System.String")))
            dtbOutput1.Columns.Add(New DataColumn("Original_Version", System.Type.GetType("System.String")))
            dtbOutput1.Columns.Add(New DataColumn("Last_Attempt", System.Type.GetType("System.String")))
            dtbOutput1.Columns.Add(New DataColumn("DateAndTime", System.Type.GetType("System.DateTime")))

            ' Product definition schema, one column per field of a PRODUCT line plus the time it
            ' was read.
            dtbOutput2.Columns.Add(New DataColumn("Server", System.Type.GetType("System.String")))
            dtbOutput2.Columns.Add(New DataColumn("Name", System.Type.GetType("System.String")))
            dtbOutput2.Columns.Add(New DataColumn("Version", System.Type.GetType("System.String")))
            dtbOutput2.Columns.Add(New DataColumn("PoolNr", System.Type.GetType("System.String")))
            dtbOutput2.Columns.Add(New DataColumn("Count", System.Type.GetType("System.String")))
            dtbOutput2.Columns.Add(New DataColumn("NrReservations", System.Type.GetType("System.String")))
            dtbOutput2.Columns.Add(New DataColumn("Soft_Limit", System.Type.GetType("System.String")))
            dtbOutput2.Columns.Add(New DataColumn("HostId", System.Type.GetType("System.String")))
            dtbOutput2.Columns.Add(New DataColumn("Contract", System.Type.GetType("System.String")))
            dtbOutput2.Columns.Add(New DataColumn("Customer", System.Type.GetType("System.String")))
            dtbOutput2.Columns.Add(New DataColumn("Issuer", System.Type.GetType("System.String")))
            dtbOutput2.Columns.Add(New DataColumn("Line_Item", System.Type.GetType("System.String")))
            dtbOutput2.Columns.Add(New DataColumn("DateAndTime", System.Type.GetType("System.DateTime")))

            'RLM_ROAMING
            dtbOutput3.Columns.Add(New DataColumn("Server", System.Type.GetType("System.String")))
            ' Reservation schema: check-out and check-in times on one row, with the licence count
            ' carried as Licenses.
            dtbOutput3.Columns.Add(New DataColumn("Product", System.Type.GetType("System.String")))
            dtbOutput3.Columns.Add(New DataColumn("Version", System.Type.GetType("System.String")))
            dtbOutput3.Columns.Add(New DataColumn("User", System.Type.GetType("System.String")))
            dtbOutput3.Columns.Add(New DataColumn("Host", System.Type.GetType("System.String")))
            dtbOutput3.Columns.Add(New DataColumn("Handle", System.Type.GetType("System.String")))
            dtbOutput3.Columns.Add(New DataColumn("Project", System.Type.GetType("System.String")))
            dtbOutput3.Columns.Add(New DataColumn("DateAndTimeOut", System.Type.GetType("System.DateTime")))
            dtbOutput3.Columns.Add(New DataColumn("DateAndTimeIn", System.Type.GetType("System.DateTime")))
            dtbOutput3.Columns.Add(New DataColumn("Licenses", System.Type.GetType("System.String")))

            'RLM_ROAMING
            dtbOutput4.Columns.Add(New DataColumn("Server", System.Type.GetType("System.String")))
            dtbOutput4.Columns.Add(New DataColumn("Product", System.Type.GetType("System.String")))
            dtbOutput4.Columns.Add(New DataColumn("Version", System.Type.GetType("System.String")))
            dtbOutput4.Columns.Add(New DataColumn("Count", System.Type.GetType("System.String")))
            dtbOutput4.Columns.Add(New DataColumn("Cur_Use", System.Type.GetType("System.String")))
            dtbOutput4.Columns.Add(New DataColumn("Cur_Resuse", System.Type.GetType("System.String")))
            dtbOutput4.Columns.Add(New DataColumn("DateAndTime", System.Type.GetType("System.DateTime")))
            ' Denial schema with the denied product, requester and requested count.
            dtbOutput5.Columns.Add(New DataColumn("Product", System.Type.GetType("System.String")))
            dtbOutput5.Columns.Add(New DataColumn("Version", System.Type.GetType("System.String")))
            dtbOutput5.Columns.Add(New DataColumn("User", System.Type.GetType("System.String")))
            dtbOutput5.Columns.Add(New DataColumn("Host", System.Type.GetType("System.String")))
            dtbOutput5.Columns.Add(New DataColumn("Count", System.Type.GetType("System.String")))
            dtbOutput5.Columns.Add(New DataColumn("DateAndTime", System.Type.GetType("System.DateTime")))

            ' Index holds a row's insertion position. It keeps rows in file order after time
            ' sorting, and it keys the Collections that track matched check-ins.
            dtbOutput1.Columns.Add(New DataColumn("Index", System.Type.GetType("System.Int64")))
            'RLM_ROAMING
            dtbOutput3.Columns.Add(New DataColumn("Index", System.Type.GetType("System.Int64")))
            'RLM_ROAMING
            dtbOutput4.Columns.Add(New DataColumn("Index", System.Type.GetType("System.Int64")))
            'RLM_ROAMING
            dtbOutput1.Columns.Add(New DataColumn("Roam_days", System.Type.GetType("System.Int64")))
            ' Roam_days and Roam_handle default to 0 and "0" and are set only for format 2 OUT
            ' lines that carry the extra fields.
            dtbOutput1.Columns.Add(New DataColumn("Roam_handle", System.Type.GetType("System.String")))
            'RLM_ROAMING
            dtbOutput3.Columns.Add(New DataColumn("Roam_days", System.Type.GetType("System.Int64")))
            'RLM_ROAMING
            dtbOutput4.Columns.Add(New DataColumn("Cur_roam", System.Type.GetType("System.Int64")))
            'RLM_ROAMING

            dtbOutput3new = dtbOutput3.Clone()
            ' Cloned after all columns exist so the copies share the full schema, including Index,
            ' which is dropped at the end.
            dtbOutput4new = dtbOutput4.Clone()

            ' Reading starts at the beginning of the file, because lines before the saved position
            ' still update the current server, year and format.
            sr.BaseStream.Seek(0, IO.SeekOrigin.Begin)
            Dim bFirstRowFound As Boolean = False

            Dim bProceed As Boolean = True
            If bRLMCompleteLog = False Then
                bProceed = False
            End If
            If RLMLastRowID = 0 Then
                bProceed = True
            End If

            debugLog(Now & " Debug log (ProcessRLM) RlmRptLog bRLMCompleteLog:" & bRLMCompleteLog)
            debugLog(Now & " Debug log (ProcessRLM) RlmRptLog bProceed:" & bProceed)
            While sr.Peek > -1

                RowCount += 1
                Dim strIn As String = sr.ReadLine
                Dim iLength = strIn.Length
                ' strfileContent keeps the last line read, blank lines included. After the loop it
                ' becomes the saved last-line text.
                strfileContent = strIn

                ' Only the first 99 lines are echoed, to keep the debug output bounded.
                If RowCount < 100 Then
                    debugLog(strfileContent)
                End If

                ' Resynchronises on the saved position: both the line number and the exact text
                ' must match. If the file was replaced or truncated, no line matches and nothing
                ' is inserted.
                If bProceed = False Then
                    If RLMLastRowID = RowCount Then
                        If strRLMLastRowString = strfileContent Then
                            debugLog(Now & " Debug log (ProcessRLM) RlmRptLog bProceed set to True")
                            bProceed = True
                        End If
                    End If
                End If

                ' Blank lines still count toward RowCount, so saved positions stay aligned with
                ' physical line numbers. The first non-blank line must be the report header, or
                ' the call ends in the error DataSet.
                If iLength > 0 Then
                    If bFirstRowFound = False Then
                        If Not strfileContent.Contains("RLM Report Log") Then
                            Throw New ApplicationException("The first row is expected to contain the text 'RLM Report Log'")
                        Else
                            bFirstRowFound = True
                            debugLog(Now & " Debug log (ProcessRLM) RlmRptLog bFirstRowFound set to True")
                        End If
                    End If
                Else
                    Continue While
                End If

                Dim bInsert As Boolean = False
                ' bInsert is true only after resynchronisation, and only for lines past the saved
                ' row in incremental mode. The saved row itself was already read by the previous
                ' call.
                If bProceed = True AndAlso (bRLMCompleteLog = True Or RLMLastRowID < RowCount) Then
                    bInsert = True
                End If

                Dim strChar As String = strfileContent(1)
                ' Example: a header containing "Format 2, version 12.0," gives intFormat 2, from
                ' the text between "Format" and the first comma, and dblVersion 12.0, from the
                ' text after "version " up to the next comma.
                If strfileContent.IndexOf("RLM") = 0 Then
                    intFormat = CInt(strfileContent.Substring(strfileContent.IndexOf("Format") + 6, strfileContent.IndexOf(",") - strfileContent.IndexOf("Format") - 6).Trim())
                    dblVersion = Double.Parse(strfileContent.Substring(strfileContent.IndexOf("version") + 8).Split(","c)(0).Trim(), culture)
                    debugLog(Now & " Debug log (ProcessRLM) RlmRptLog dblVersion: " & dblVersion.ToString())
                    ' Only formats 0, 1 and 2 from version 2.0 on are accepted. Anything else
                    ' stops reading at once and produces the error table, with the ByRef position
                    ' left unchanged.
                    If intFormat = 0 OrElse intFormat = 1 OrElse intFormat = 2 Then
                        If dblVersion < 2.0 Then
                            bFormatNotCorrect = True
                            Exit While
                        End If
                    Else
                        bFormatNotCorrect = True
                        Exit While
                    End If
                ElseIf strfileContent.IndexOf("SHUTDOWN") = 0 Then
                    ' SHUTDOWN lines carry month/day only, so the year comes from strCurYear.
                    ' Parsing fails into the error DataSet if no earlier line set the year.
                    arrayString = splitter(strfileContent)
                    dtDateTime = Date.ParseExact(arrayString(3).ToString & "/" & strCurYear & " " & (arrayString(4).ToString).Substring(0, 8), "MM/dd/yyyy HH:mm:ss", culture)
                    strCurYear = dtDateTime.Year.ToString()
                    dtEventDateTime = dtDateTime
                    Dim dtRow As DataRow = dtbOutput1.NewRow()
                    dtRow("Server") = strServer
                    dtRow("State") = "IN"
                    dtRow("Why") = "SHUTDOWN"
                    dtRow("DateAndTime") = dtEventDateTime
                    ' Marker rows take an Index like real events so they sort and can be matched
                    ' consistently.
                    dtRow("Index") = dtbOutput1.Rows.Count
                    dtbOutput1.Rows.Add(dtRow)
                    ' Kept for removal before return; these rows serve only as reservation
                    ' boundaries in Gen_dtbOutput3.
                    dtrDelete.Add(dtRow)

                ElseIf strfileContent.IndexOf("START") = 0 Then
                    'START Wed 05/29/2002 14:31:24 RLM v3.0 BL9
                    arrayString = splitter(strfileContent)
                    ' START updates the current server and, from its full date, the year used by
                    ' later month/day timestamps. It also adds a SHUTDOWN marker row for the
                    ' server.
                    strServer = arrayString(1).ToString
                    debugLog(Now & " Debug log (ProcessRLM) RlmRptLog START date: " & arrayString(2).ToString & " " & arrayString(3).ToString)
                    ' Only the first eight characters of the time field are used, so anything
                    ' after hh:mm:ss is ignored.
                    dtDateTime = Date.ParseExact(arrayString(2).ToString & " " & (arrayString(3).ToString).Substring(0, 8), "MM/dd/yyyy HH:mm:ss", culture)
                    strCurYear = dtDateTime.Year.ToString()
                    Dim dtRow As DataRow = dtbOutput1.NewRow()
                    dtRow("Server") = strServer
                    dtRow("State") = "IN"
                    dtRow("Why") = "SHUTDOWN"
                    dtRow("DateAndTime") = dtEventDateTime
                    dtRow("Index") = dtbOutput1.Rows.Count
                    dtbOutput1.Rows.Add(dtRow)
                    dtrDelete.Add(dtRow)

                ElseIf strfileContent.IndexOf("REREAD") = 0 Then
                    ' REREAD only refreshes dtDateTime, which later PRODUCT rows and format 1
                    ' times are based on.
                    arrayString = splitter(strfileContent)
                    dtDateTime = Date.ParseExact(arrayString(3).ToString & "/" & strCurYear & " " & (arrayString(4).ToString).Substring(0, 8), "MM/dd/yyyy HH:mm:ss", culture)

                ElseIf strfileContent.IndexOf("PRODUCT") = 0 Then
                    'PRODUCT ERM 10.3 0 4 0 0 1 0 DVO
                    arrayString = splitter(strfileContent)
                    ' Fields 1 to 8 are required; a shorter PRODUCT line throws and the call ends
                    ' in the error DataSet.
                    strName = arrayString(1).ToString
                    strVersion = arrayString(2).ToString
                    strPoolNr = arrayString(3).ToString
                    strCount = arrayString(4).ToString
                    strNrReservations = arrayString(5).ToString
                    strSoft_Limit = arrayString(6).ToString
                    strHostId = arrayString(7).ToString
                    strContract = arrayString(8).ToString
                    ' Customer, issuer and line item are optional trailing fields; a missing index
                    ' falls back to an empty string instead of failing.
                    Try
                        strCustomer = arrayString(9).ToString
                    Catch
                        strCustomer = ""
                    End Try
                    Try
                        strIssuer = arrayString(10).ToString
                    Catch
                        strIssuer = ""
                    End Try
                    Try
                        strLine_Item = arrayString(11).ToString
                    Catch
                        strLine_Item = ""
                    End Try

                    Dim dtRow As DataRow = dtbOutput2.NewRow()
                    dtRow("Server") = strServer
                    dtRow("Name") = strName
                    dtRow("Version") = strVersion
                    dtRow("PoolNr") = strPoolNr
                    dtRow("Count") = strCount
                    dtRow("NrReservations") = strNrReservations
                    dtRow("Soft_Limit") = strSoft_Limit
                    dtRow("HostId") = strHostId
                    dtRow("Contract") = strContract
                    dtRow("Customer") = strCustomer
                    dtRow("Issuer") = strIssuer
                    dtRow("Line_Item") = strLine_Item
                    ' Stamped with the latest absolute time, so AddTo_dtbOutput4 can pick the
                    ' product definition in force at an event.
                    dtRow("DateAndTime") = dtDateTime

                    dtbOutput2.Rows.Add(dtRow)

                ElseIf bInsert AndAlso (strfileContent.IndexOf("OUT") = 0 OrElse strfileContent.IndexOf("IN") = 0 OrElse strfileContent.IndexOf("DENY") = 0) Then

                    ' Event lines before the resume point fall through here to no branch at all.
                    ' Their fields are never parsed.
                    arrayString = splitter(strfileContent)
                    ' Created before parsing; a branch that must not produce an event row sets
                    ' dtrOutput to Nothing.
                    dtrOutput = dtbOutput1.NewRow()
                    'RLM_ROAMING
                    Dim iRoam_days As Integer = 0
                    ' Defaults mean "not roaming", which Gen_dtbOutput3 and the log loop test for.
                    Dim strRoam_handle As String = "0"

                    Select Case arrayString(0)
                        Case "OUT" 'Named User
                            Select Case intFormat
                                Case 0, 2
                                    strState = arrayString(0).ToString
                                    strWhy = Nothing
                                    strProduct = arrayString(1).ToString
                                    strVersion = arrayString(2).ToString
                                    strPoolNr = arrayString(3).ToString
                                    strUser = arrayString(4).ToString
                                    strHost = arrayString(5).ToString
                                    strIsv_Def = arrayString(6).ToString
                                    strCount = arrayString(7).ToString
                                    strCur_Use = arrayString(8).ToString
                                    strCur_Resuse = arrayString(9).ToString
                                    strHandle = arrayString(10).ToString
                                    strShare_Handle = arrayString(11).ToString
                                    strProcess_Id = arrayString(12).ToString
                                    strProject = arrayString(13).ToString
                                    strOriginal_Product = arrayString(14).ToString
                                    strOriginal_Version = arrayString(15).ToString
                                    strLast_Attempt = Nothing
                                    ' Fields 16 and 17 give month/day and time; the year comes
                                    ' from the last START or date line.
                                    dtEventDateTime = Date.ParseExact(arrayString(16).ToString & "/" & strCurYear & " " & (arrayString(17).ToString).Substring(0, 8), "MM/dd/yyyy HH:mm:ss", culture)

                                    'RLM_ROAMING
                                    If intFormat = 2 Then
                                        ' Roaming data is read only when the line has more than 22
                                        ' fields. Val then CInt turns non-numeric text into 0, and
                                        ' any conversion error keeps the non-roaming defaults.
                                        Try
                                            If arrayString.Length() > 22 Then
                                                iRoam_days = CInt(Val(arrayString(20)))
                                                strRoam_handle = CStr(CInt(Val(arrayString(21))))
                                            End If
                                        Catch ex As Exception

                                        End Try
                                    End If

                                Case 1 'Concurrent user
                                    strState = arrayString(0).ToString
                                    strWhy = Nothing
                                    strProduct = arrayString(1).ToString
                                    strVersion = arrayString(2).ToString
                                    strPoolNr = Nothing
                                    strUser = arrayString(3).ToString
                                    strHost = arrayString(4).ToString
                                    strIsv_Def = arrayString(5).ToString
                                    strCount = arrayString(6).ToString
                                    strCur_Use = Nothing
                                    strCur_Resuse = Nothing
                                    strHandle = arrayString(7).ToString
                                    strShare_Handle = arrayString(8).ToString
                                    strProcess_Id = Nothing
                                    strProject = Nothing
                                    strOriginal_Product = Nothing
                                    strOriginal_Version = Nothing
                                    strLast_Attempt = Nothing
                                    ' Format 1 lines carry only hh:mm, so the date comes from
                                    ' dtDateTime and seconds are set to zero. Example: dtDateTime
                                    ' 05/29/2002 and time "14:31" give 05/29/2002 14:31:00.
                                    dtEventDateTime = Date.ParseExact(dtDateTime.ToString("MM/dd/yyyy", culture) & " " & arrayString(9).ToString & ":00", "MM/dd/yyyy HH:mm:ss", culture)
                                Case Else
                            End Select
                        Case "IN" 'Named User
                            Select Case intFormat
                                Case 0, 2
                                    strState = arrayString(0).ToString
                                    strWhy = arrayString(1).ToString
                                    strProduct = arrayString(2).ToString
                                    strVersion = arrayString(3).ToString
                                    strPoolNr = Nothing
                                    strUser = arrayString(4).ToString
                                    strHost = arrayString(5).ToString
                                    strIsv_Def = arrayString(6).ToString
                                    strCount = arrayString(7).ToString
                                    strCur_Use = arrayString(8).ToString
                                    strCur_Resuse = arrayString(9).ToString
                                    strHandle = arrayString(10).ToString
                                    strShare_Handle = Nothing
                                    strProcess_Id = Nothing
                                    strProject = Nothing
                                    strOriginal_Product = Nothing
                                    strOriginal_Version = Nothing
                                    strLast_Attempt = Nothing
                                    ' Fields 11 and 12 give month/day and time, with the year
                                    ' taken from strCurYear.
                                    dtEventDateTime = Date.ParseExact(arrayString(11).ToString & "/" & strCurYear & " " & (arrayString(12).ToString).Substring(0, 8), "MM/dd/yyyy HH:mm:ss", culture)
                                Case 1 'Concurrent user
                                    strState = arrayString(0).ToString
                                    strWhy = arrayString(1).ToString
                                    strProduct = Nothing
                                    strVersion = Nothing
                                    strPoolNr = Nothing
                                    strUser = Nothing
                                    strHost = Nothing
                                    strIsv_Def = Nothing
                                    strCount = arrayString(2).ToString
                                    strCur_Use = Nothing
                                    strCur_Resuse = Nothing
                                    strHandle = arrayString(3).ToString
                                    strShare_Handle = Nothing
                                    strProcess_Id = Nothing
                                    strProject = Nothing
                                    strOriginal_Product = Nothing
                                    strOriginal_Version = Nothing
                                    strLast_Attempt = Nothing
                                    dtEventDateTime = Date.ParseExact(dtDateTime.ToString("MM/dd/yyyy", culture) & " " & arrayString(4).ToString & ":00", "MM/dd/yyyy HH:mm:ss", culture)
                                    ' A format 1 IN line names no product, version, user or host.
                                    ' They are taken from the last OUT row with the same handle. An
                                    ' IN whose OUT was not read in this call gives no row.
                                    dtrOutput = Nothing
                                    ' When several OUT rows share the handle, the last row
                                    ' returned supplies the values, and a fresh event row is
                                    ' created for it.
                                    For Each dtrOutLine As DataRow In dtbOutput1.Select("State = 'OUT' AND Handle = '" & strHandle & "'")
                                        strProduct = dtrOutLine("Product") : strVersion = dtrOutLine("Version") : strUser = dtrOutLine("User") : strHost = dtrOutLine("Host")
                                        dtrOutput = dtbOutput1.NewRow()
                                    Next

                                Case Else
                            End Select
                        Case "DENY"
                            ' Field 8 is stored as Last_Attempt; a DENY whose value there is "0"
                            ' produces neither a denial nor an event row.
                            If arrayString(8).ToString <> "0" Then
                                Select Case intFormat
                                    Case 0, 1, 2
                                        strState = arrayString(0).ToString
                                        strWhy = arrayString(7).ToString
                                        strProduct = arrayString(1).ToString
                                        strVersion = arrayString(2).ToString
                                        strPoolNr = Nothing
                                        strUser = arrayString(3).ToString
                                        strHost = arrayString(4).ToString
                                        strIsv_Def = arrayString(5).ToString
                                        strCount = arrayString(6).ToString
                                        strCur_Use = Nothing
                                        strCur_Resuse = Nothing
                                        strHandle = Nothing
                                        strShare_Handle = Nothing
                                        strProcess_Id = Nothing
                                        strProject = Nothing
                                        strOriginal_Product = Nothing
                                        strOriginal_Version = Nothing
                                        strLast_Attempt = arrayString(8).ToString
                                        ' From version 11.3 on, when the line has more than eleven
                                        ' fields, the timestamp sits one field later. Only hh:mm
                                        ' is parsed in either case.
                                        If dblVersion >= 11.3 And arrayString.Length > 11 Then
                                            dtEventDateTime = Date.ParseExact(arrayString(10).ToString & "/" & strCurYear & " " & (arrayString(11).ToString).Substring(0, 5), "MM/dd/yyyy HH:mm", culture)
                                        Else
                                            dtEventDateTime = Date.ParseExact(arrayString(9).ToString & "/" & strCurYear & " " & (arrayString(10).ToString).Substring(0, 5), "MM/dd/yyyy HH:mm", culture)
                                        End If
                                End Select
                                ' The denial row is written in addition to the event row, which
                                ' keeps State "DENY" in dtbOutput1.
                                Dim dtrDenial As DataRow = dtbOutput5.NewRow()
                                dtrDenial("Product") = strProduct
                                dtrDenial("Version") = strVersion
                                dtrDenial("User") = strUser
                                dtrDenial("Host") = strHost
                                dtrDenial("Count") = strCount
                                dtrDenial("DateAndTime") = dtEventDateTime

                                dtbOutput5.Rows.Add(dtrDenial)
                            Else
                                dtrOutput = Nothing
                            End If
                        Case Else
                            ' Reached for lines whose first word only begins with OUT, IN or DENY;
                            ' no row is produced.
                            dtrOutput = Nothing
                    End Select

                    If dtrOutput IsNot Nothing Then

                        dtrOutput("Server") = strServer
                        dtrOutput("State") = strState
                        dtrOutput("Why") = strWhy
                        dtrOutput("Product") = strProduct
                        dtrOutput("Version") = strVersion
                        dtrOutput("PoolNr") = strPoolNr
                        dtrOutput("User") = strUser
                        dtrOutput("Host") = strHost
                        dtrOutput("Isv_Def") = strIsv_Def
                        dtrOutput("Count") = strCount
                        dtrOutput("Cur_Use") = strCur_Use
                        dtrOutput("Cur_Resuse") = strCur_Resuse
                        dtrOutput("Handle") = strHandle
                        dtrOutput("Share_Handle") = strShare_Handle
                        dtrOutput("Process_Id") = strProcess_Id
                        dtrOutput("Project") = strProject
                        dtrOutput("Original_Product") = strOriginal_Product
                        dtrOutput("Original_Version") = strOriginal_Version
                        dtrOutput("Last_Attempt") = strLast_Attempt
                        dtrOutput("DateAndTime") = dtEventDateTime
                        ' The current row count equals this row's zero-based position, giving each
                        ' event a unique Index.
                        dtrOutput("Index") = dtbOutput1.Rows.Count
                        'RLM_ROAMING
                        dtrOutput("Roam_days") = iRoam_days
                        dtrOutput("Roam_handle") = strRoam_handle

                        dtbOutput1.Rows.Add(dtrOutput)
                    End If
                ElseIf strfileContent.Length = 16 Then
                    'Check if the line holds a date
                    arrayString = splitter(strfileContent)
                    ' A line of exactly 16 characters is tried as "MM/dd/yyyy HH:mm". For example,
                    ' "05/29/2002 14:31" sets dtDateTime and the year 2002. Lines that fail to
                    ' parse are ignored.
                    Try
                        dtDateTime = Date.ParseExact(arrayString(0).ToString & " " & (arrayString(1).ToString).Substring(0, 5), "MM/dd/yyyy HH:mm", culture)
                        strCurYear = dtDateTime.Year.ToString()
                    Catch ex As Exception

                    End Try
                End If

            End While
            If Not bFormatNotCorrect Then
                debugLog(Now & " Debug log (ProcessRLM) RlmRptLog reading finished 1")
                debugLog(Now & " Debug log (ProcessRLM) RlmRptLog bProceed:" & bProceed)
                debugLog(Now & " Debug log (ProcessRLM) RlmRptLog bRLMCompleteLog:" & bRLMCompleteLog)
                sr.Close()
                fs.Close()

                ' If incremental mode never found the saved line, the position is reset to 0. The
                ' next call then reads the file as new, because a zero RLMLastRowID sets bProceed.
                ' Otherwise the last line number and its text are saved.
                If bRLMCompleteLog = False And bProceed = False Then
                    RLMLastRowID = 0
                    strRLMLastRowString = "FENROTOR World Re-read this log"
                Else
                    RLMLastRowID = RowCount
                    strRLMLastRowString = strfileContent
                End If

                debugLog(Now & " Debug log (ProcessRLM) RlmRptLog reading finished 2")
                ' An empty result, counting marker rows, is raised as an exception and so returned
                ' as the error DataSet.
                If dtbOutput1.Rows.Count = 0 AndAlso dtbOutput2.Rows.Count = 0 Then
                    Throw New ApplicationException("The 'RLM Report Log' is empty")
                Else
                    debugLog(Now & " Debug log (ProcessRLM) RlmRptLog reading finished 3")
                    ' Sorting by time matters: Gen_dtbOutput3 scans check-ins forward from a
                    ' remembered position, and AddTo_dtbOutput4 stops at the first later product
                    ' row.
                    Dim dtrIn As DataRow() = dtbOutput1.Select("State = 'IN'", "DateAndTime ASC")
                    Dim dtrOut As DataRow() = dtbOutput1.Select("State = 'OUT'", "DateAndTime ASC")
                    Dim dtrOutput2ASC As DataRow() = dtbOutput2.Select("", "DateAndTime ASC")

                    'RLM_ROAMING
                    Dim dtrInrow As DataRow
                    Dim dtrOutputRow As DataRow
                    Dim roamingInRows As New Microsoft.VisualBasic.Collection
                    ' dtrIn is passed ByRef; Gen_dtbOutput3 may append synthetic roaming check-ins
                    ' with Index -1 to it, and the loop below logs them.
                    If (dtrOut.Count <> 0) Then
                        Gen_dtbOutput3(dtbOutput3, dtrOut, dtrIn, roamingInRows)
                    End If
                    debugLog(Now & " Debug log (ProcessRLM) RlmRptLog reading finished 4")

                    'RLM_ROAMING
                    For Each dtrInrow In dtrIn
                        ' Check-ins that closed a roaming reservation, and synthetic ones (Index
                        ' -1), are marked -1 so Gen_Cur_roam lowers the roaming count.
                        If dtrInrow("Why") <> "SHUTDOWN" Then
                            dtrOutputRow = AddTo_dtbOutput4(dtrInrow, dtrOutput2ASC)
                            dtrOutputRow("Cur_roam") = 0
                            If (roamingInRows.Contains(CStr(dtrInrow("Index")))) OrElse (dtrInrow("Index") = -1) Then
                                dtrOutputRow("Cur_roam") = -1
                            End If
                        End If
                    Next

                    'RLM_ROAMING
                    For Each dtrOutrow In dtrOut
                        ' Only OUT rows whose Roam_handle is "0" are logged. A row with roaming
                        ' days adds 1 to the roaming count.
                        If (Not CBool(dtrOutrow("Roam_handle"))) Then
                            dtrOutputRow = AddTo_dtbOutput4(dtrOutrow, dtrOutput2ASC)
                            dtrOutputRow("Cur_roam") = 0
                            If dtrOutrow("Roam_days") > 0 Then
                                dtrOutputRow("Cur_roam") = 1
                            End If
                        End If
                    Next

                    ' Runs after every log row exists, because it needs them in time order to
                    ' build running totals.
                    Gen_Cur_roam(dtbOutput4)

                    ' Rows are copied in Index order, which is file order. Synthetic rows were
                    ' given the Index of the row before them in Gen_Cur_roam, so they sit next to
                    ' it.
                    dtrIn = dtbOutput3.Select("", "Index")
                    dtrOut = dtbOutput4.Select("", "Index")
                    For Each dtrInrow In dtrIn
                        dtbOutput3new.ImportRow(dtrInrow)
                    Next

                    For Each dtrOutRow In dtrOut
                        dtbOutput4new.ImportRow(dtrOutRow)
                    Next

                    ' Removes the SHUTDOWN and START markers, which were needed only as
                    ' boundaries.
                    For Each dtrOutput In dtrDelete
                        dtbOutput1.Rows.Remove(dtrOutput)
                    Next
                    dtbOutput1.Columns.Remove("Index")
                    dtbOutput3new.Columns.Remove("Index")
                    dtbOutput4new.Columns.Remove("Index")

                    ' Table order fixes the names set below: Detailed, Log, Denials.
                    dtsOutput.Tables.Add(dtbOutput3new)
                    dtsOutput.Tables.Add(dtbOutput4new)
                    dtsOutput.Tables.Add(dtbOutput5)

                    dtsOutput.Tables(0).TableName = "Detailed"
                    dtsOutput.Tables(1).TableName = "Log"
                    dtsOutput.Tables(2).TableName = "Denials"
                    debugLog(Now & " Debug log (ProcessRLM) RlmRptLog reading finished 5")
                    'RLM_ROAMING
                End If
            End If
            ' The format error path closes the file here because the success branch, which also
            ' closes it, was skipped.
            If bFormatNotCorrect Then
                sr.Close()
                fs.Close()
                Dim dtErrorTable As DataTable = dtsOutput.Tables.Add("Error")
                dtErrorTable.Columns.Add("ErrorText")
                Dim strError As String
                strError = "File is not in correct Format or Version," & ControlChars.NewLine & "Details are here : " & ControlChars.NewLine & _
                                            "Format : " & intFormat.ToString & ", " & ControlChars.NewLine & _
                                            "Version : " & dblVersion.ToString & " ."
                Dim dtrError As DataRow = dtErrorTable.NewRow()
                dtrError("ErrorText") = strError
                dtErrorTable.Rows.Add(dtrError)
                debugLog(Now & " Debug log (ProcessRLM) RlmRptLog blnError message: " & strError)
            End If

            ' Elapsed seconds come from two Timer readings and are rounded to whole seconds.
            mElapsedTime = CInt(DateAndTime.Timer - debugTime)
            log += ControlChars.NewLine & debugIndex.ToString & " : " & mElapsedTime.ToString

            Return dtsOutput
        Catch ex As Exception
            debugLog(Now & " Debug log (ProcessRLM) RlmRptLog error: " & ex.Message)
            debugLog(Now & " Debug log (ProcessRLM) RlmRptLog error: " & ex.StackTrace)
            debugLog(Now & " Debug log (ProcessRLM) strfileContent: " & strfileContent)
            ' Every exception, including the empty-log and header checks thrown above, is returned
            ' as a single-row "Error" table holding the exception.
            Dim dtsError As DataSet = New DataSet
            Dim dtErrorTable As DataTable = dtsError.Tables.Add("Error")
            dtErrorTable.Columns.Add("ErrorText")
            Dim dtrError As DataRow = dtErrorTable.NewRow()
            dtrError("ErrorText") = ex
            dtErrorTable.Rows.Add(dtrError)

            sr.Close()
            fs.Close()
            mElapsedTime = CInt(DateAndTime.Timer - debugTime)
            log += ControlChars.NewLine & debugIndex.ToString & " : " & mElapsedTime.ToString
            Return dtsError

        End Try

    End Function

    ''' <summary>
    ''' Builds reservations by pairing each time-sorted check-out with the first later unclaimed
    ''' check-in that has the same product, version, user, host and handle. The search stops at a
    ''' SHUTDOWN of the same server. Unpaired check-ins become rows of their own. For roaming
    ''' check-outs it then fixes the roaming days or derives an expected return, appending a
    ''' synthetic check-in to InRows and roamingInRows when that return falls within the log.
    ''' </summary>
    Private Sub Gen_dtbOutput3(ByVal dtbOutput3 As DataTable, ByRef OutRows As DataRow(), ByRef InRows As DataRow(), ByVal roamingInRows As Microsoft.VisualBasic.Collection)

        'RLM_ROAMING
        Dim OutRow As DataRow
        Dim Pos_InRows, Start_Pos_InRows As Long
        Dim InRow As DataRow
        Dim bFound_IN As Boolean
        Dim DtrReservation As DataRow
        ' Precondition: OutRows is non-empty, as checked by the caller.
        Dim Max_In_Rows As Long = InRows.Length - 1
        Start_Pos_InRows = 0
        ' Check-ins already paired, keyed by Index, so that one check-in never closes two
        ' check-outs.
        Dim InRowsCorrespondingToOutRows As New Microsoft.VisualBasic.Collection
        Dim RoamingOutRows As New Microsoft.VisualBasic.Collection
        Dim dtDateTimeOut As Date
        Dim tsToMidnight As TimeSpan
        Dim dtDateTimeIn As Date
        Dim LastLogDateAndTime As Date
        For Each OutRow In OutRows

            'RLM_ROAMING
            If OutRow("Roam_handle") = "0" Then
                ' Only non-roaming-handle check-outs become reservations here.
                DtrReservation = dtbOutput3.NewRow()
                AddDataTo_drwOutput3(DtrReservation, OutRow)
                DtrReservation("DateAndTimeOut") = OutRow("DateAndTime")
                DtrReservation("Roam_days") = OutRow("Roam_days")
                ' Roaming reservations are revisited after pairing to set their return time.
                If DtrReservation("Roam_days") <> 0 Then
                    RoamingOutRows.Add(DtrReservation, Nothing, Nothing, Nothing)
                End If
                bFound_IN = False
                ' The scan starts at the first check-in not earlier than the previous check-out.
                ' Check-outs are sorted by time, so earlier check-ins cannot belong to later
                ' check-outs.
                For Pos_InRows = Start_Pos_InRows To Max_In_Rows
                    InRow = InRows(CInt(Pos_InRows))
                    ' Remembers the first check-in at or after this check-out as the start for the
                    ' next check-out.
                    If Not bFound_IN AndAlso InRow("DateAndTime") >= OutRow("DateAndTime") Then
                        bFound_IN = True
                        Start_Pos_InRows = Pos_InRows
                    End If
                    If bFound_IN Then
                        ' A server shutdown ends the reservation at the shutdown time. A roaming
                        ' reservation keeps no check-in here and gets one in the roaming pass.
                        If InRow("Why") = "SHUTDOWN" AndAlso InRow("Server") = DtrReservation("Server") Then
                            If DtrReservation("Roam_days") = 0 Then
                                DtrReservation("DateAndTimeIn") = InRow("DateAndTime")
                            End If
                            Exit For
                        Else
                            ' A check-in is claimed by the earliest check-out that matches it,
                            ' because check-outs are processed in time order.
                            If Not InRowsCorrespondingToOutRows.Contains(CStr(InRow("Index"))) Then
                                If (InRow("Product") = DtrReservation("Product")) AndAlso (InRow("Version") = DtrReservation("Version")) AndAlso (InRow("User") = DtrReservation("User")) AndAlso (InRow("Host") = DtrReservation("Host")) AndAlso (InRow("Handle") = DtrReservation("Handle")) Then
                                    DtrReservation("DateAndTimeIn") = InRow("DateAndTime")
                                    InRowsCorrespondingToOutRows.Add(InRow, InRow("Index").ToString, Nothing, Nothing)
                                    If DtrReservation("Roam_days") <> 0 Then
                                        ' Check-ins that closed roaming reservations are recorded
                                        ' so the caller marks their log rows with Cur_roam -1.
                                        roamingInRows.Add(InRow, CStr(InRow("Index")), Nothing, Nothing)
                                    End If
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next
                ' A reservation with no check-in found keeps DateAndTimeIn as DBNull.
                dtbOutput3.Rows.Add(DtrReservation)
            End If
        Next

        ' Check-ins that no check-out claimed become reservations holding only a check-in time.
        ' Shutdown markers are skipped.
        For Each InRow In InRows
            If InRow("Why") = "SHUTDOWN" Then Continue For
            If InRowsCorrespondingToOutRows.Contains(CStr(InRow("Index"))) Then Continue For
            DtrReservation = dtbOutput3.NewRow()
            AddDataTo_drwOutput3(DtrReservation, InRow)
            DtrReservation("DateAndTimeIn") = InRow("DateAndTime")
            dtbOutput3.Rows.Add(DtrReservation)
        Next

        ' Both arrays are time-sorted, so their last rows give the latest logged event, which
        ' bounds synthetic check-ins.
        dtDateTimeOut = OutRows.Last()("DateAndTime")
        dtDateTimeIn = InRows.Last()("DateAndTime")
        LastLogDateAndTime = IIf(dtDateTimeIn > dtDateTimeOut, dtDateTimeIn, dtDateTimeOut)

        'RLM_ROAMING: Roaming code from here
        For Each DtrReservation In RoamingOutRows
            dtDateTimeOut = DtrReservation("DateAndTimeOut")
            Try
                ' Reading a DBNull DateAndTimeIn as a Date throws, which selects the fallback
                ' date.
                dtDateTimeIn = DtrReservation("DateAndTimeIn")
            Catch ex As Exception
                dtDateTimeIn = dtSystemDefault
            End Try
            ' Example: check-out 03/01 10:00 and check-in 03/03 09:00 span 1 day 23 hours, so
            ' Roam_days becomes 1 + 1 = 2.
            If dtDateTimeIn > dtDateTimeOut Then
                DtrReservation("Roam_days") = dtDateTimeIn.Subtract(dtDateTimeOut).Days + 1
                Continue For
            End If
            ' Example: check-out 03/01 10:00 with 3 roaming days gives 03/04 10:00, which is
            ' pushed to the following midnight, 03/05 00:00. A time of exactly midnight moves a
            ' full day.
            dtDateTimeIn = dtDateTimeOut.AddDays(DtrReservation("Roam_days"))
            tsToMidnight = New TimeSpan(24, 0, 0)
            tsToMidnight -= dtDateTimeIn.TimeOfDay
            dtDateTimeIn = dtDateTimeIn.Add(tsToMidnight)
            DtrReservation("DateAndTimeIn") = dtDateTimeIn
            ' A synthetic check-in is added only if the expected return is not later than the last
            ' logged event. The reservation keeps the expected return either way.
            If dtDateTimeIn <= LastLogDateAndTime Then
                Dim dtrInput As DataRow = dtbOutput1.NewRow()
                dtrInput("Server") = DtrReservation("Server")
                dtrInput("State") = "IN"
                dtrInput("Why") = ""
                dtrInput("Product") = DtrReservation("Product")
                dtrInput("Version") = DtrReservation("Version")
                dtrInput("User") = DtrReservation("User")
                dtrInput("Host") = DtrReservation("Host")
                dtrInput("Cur_Use") = "0"
                dtrInput("Cur_Resuse") = "0"
                dtrInput("Handle") = DtrReservation("Handle")
                dtrInput("DateAndTime") = DtrReservation("DateAndTimeIn")
                ' Index -1 marks a synthetic row; Gen_Cur_roam replaces it with the Index of the
                ' preceding log row.
                dtrInput("Index") = -1

                'RLM_ROAMING
                dtrInput("Roam_days") = 0
                dtrInput("Roam_handle") = "0"

                ' Grows the caller's array by one because InRows is ByRef. The row is never added
                ' to dtbOutput1.
                ReDim Preserve InRows(InRows.Length)
                InRows(InRows.Length - 1) = dtrInput
                roamingInRows.Add(dtrInput, Nothing, Nothing, Nothing)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Walks log rows in time order and keeps, per server, product and version, a running sum of
    ''' Cur_roam (+1 for roaming check-outs, -1 for their returns). For synthetic returns it also
    ''' sets Index and derives Cur_use from the previous roaming row of the same key.
    ''' </summary>
    Private Sub Gen_Cur_roam(ByVal dtbOutput4 As DataTable)

        Dim dtrOutput As DataRow
        Dim Cur_roam, LastCurInRowIndex As Integer
        Dim dtrPrevious As DataRow

        ' Sorted copy of the rows; updates go to the table's own rows.
        Dim Dtrs As DataRow() = dtbOutput4.Select("", "DateAndTime ASC")

        Dim dtrRoamActive As New Microsoft.VisualBasic.Collection
        Dim dtrRoamCount As New Microsoft.VisualBasic.Collection
        For Each dtrOutput In Dtrs
            ' Rows with Cur_roam 0 are skipped but still advance LastCurInRowIndex below.
            If Not IsDBNull(dtrOutput("Cur_roam")) AndAlso dtrOutput("Cur_roam") <> 0 Then
                Dim strKey As String = dtrOutput("Server") + " " + dtrOutput("Product") + " " + dtrOutput("Version")
                ' A synthetic return takes the Index of the row just before it in time, so it
                ' sorts next to that row in the final output.
                If dtrOutput("Index") = -1 Then
                    dtrOutput("Index") = LastCurInRowIndex
                    Try
                        dtrPrevious = dtrRoamActive.Item(strKey)
                    Catch ex As Exception
                        dtrPrevious = Nothing
                    End Try
                    ' Example: the previous row for the key has Cur_use "3", so this return gets
                    ' "2". With no previous row, Cur_use is Cur_roam itself, "-1".
                    If dtrPrevious Is Nothing Then
                        dtrOutput("Cur_use") = dtrOutput("Cur_roam").ToString()
                    Else
                        dtrOutput("Cur_use") = (Val(dtrPrevious("Cur_use")) + dtrOutput("Cur_roam")).ToString()
                        dtrOutput("Cur_resuse") = dtrPrevious("Cur_resuse").ToString()
                    End If
                End If
                ' Replaces the key's latest row; Remove throws on a missing key, which is ignored.
                Try
                    dtrRoamActive.Remove(strKey)
                Catch ex As Exception
                Finally
                    dtrRoamActive.Add(dtrOutput, strKey, Nothing, Nothing)
                End Try

                If dtrRoamCount.Contains(strKey) Then
                    Cur_roam = CInt(dtrRoamCount.Item(strKey))
                    dtrRoamCount.Remove(strKey)
                Else
                    Cur_roam = 0
                End If
                ' Turns the per-row step into a running total. Example: +1, +1, then -1 for one
                ' key give 1, 2, 1.
                dtrOutput("Cur_roam") += Cur_roam
                dtrRoamCount.Add(dtrOutput("Cur_roam"), strKey, Nothing, Nothing)
            End If
            ' Taken from every row, counted or not, so a synthetic return inherits the Index of
            ' whichever row directly precedes it.
            LastCurInRowIndex = CInt(dtrOutput("Index"))
        Next
    End Sub

    ''' <summary>
    ''' Copies an event's identity into a reservation row. The original product and version are
    ''' preferred when present, and the event's Count becomes Licenses.
    ''' </summary>
    Private Sub AddDataTo_drwOutput3(ByVal drwOutput3 As DataRow, ByVal Row As DataRow)
        drwOutput3("Server") = Row("Server")
        ' A null or empty original product falls back to the product named on the line.
        If IsDBNull(Row("Original_Product")) OrElse Row("Original_Product") = "" Then
            drwOutput3("Product") = Row("Product")
        Else
            drwOutput3("Product") = Row("Original_Product")
        End If
        If IsDBNull(Row("Original_Version")) OrElse Row("Original_Version") = "" Then
            drwOutput3("Version") = Row("Version")
        Else
            drwOutput3("Version") = Row("Original_Version")
        End If
        drwOutput3("User") = Row("User")
        drwOutput3("Host") = Row("Host")
        drwOutput3("Handle") = Row("Handle")
        drwOutput3("Project") = Row("Project")
        drwOutput3("Index") = Row("Index")

        'RLM_ROAMING

        drwOutput3("Licenses") = Row("Count")

    End Sub

    ''' <summary>
    ''' Adds one log row for an event and returns it so the caller can set Cur_roam. Count comes
    ''' from the latest PRODUCT definition of the same name at or before the event time, and is
    ''' empty when there is none.
    ''' </summary>
    Private Function AddTo_dtbOutput4(ByVal Row As DataRow, ByVal productRows As DataRow()) As DataRow
        Dim productRow As DataRow = Nothing

        Dim dtrNewRow As DataRow = dtbOutput4.NewRow()
        ' Uses the class field, which after the read loop holds the server of the last START line.
        dtrNewRow("Server") = strServer
        If IsDBNull(Row("Original_Product")) OrElse (Row("Original_Product") = "") Then
            dtrNewRow("Product") = Row("Product")
        Else
            dtrNewRow("Product") = Row("Original_Product")
        End If
        If IsDBNull(Row("Original_Version")) OrElse (Row("Original_Version") = "") Then
            dtrNewRow("Version") = Row("Version")
        Else
            dtrNewRow("Version") = Row("Original_Version")
        End If

        Dim drowProduct As DataRow = Nothing
        ' productRows is sorted by time, so the loop can stop at the first later definition; the
        ' last name match before that point wins.
        For Each productRow In productRows
            If productRow("DateAndTime") > Row("DateAndTime") Then Exit For
            If productRow("Name") = dtrNewRow("Product") Then
                drowProduct = productRow
            End If
        Next
        If drowProduct IsNot Nothing Then
            dtrNewRow("Count") = drowProduct("Count")
        Else
            dtrNewRow("Count") = ""
        End If

        dtrNewRow("Cur_Use") = Row("Cur_Use")
        dtrNewRow("Cur_Resuse") = Row("Cur_Resuse")
        dtrNewRow("DateAndTime") = Row("DateAndTime")
        dtrNewRow("Index") = Row("Index")
        dtbOutput4.Rows.Add(dtrNewRow)
        Return dtrNewRow
    End Function

    ''' <summary>
    ''' Splits a log line on spaces outside double quotes and drops the quote characters. Example: x
    ''' "a b" y gives "x", "a b", "y". Each space, and any tab already in the line, is a separator,
    ''' so repeated spaces give empty fields that shift later indexes.
    ''' </summary>
    Private Function splitter(ByVal StringToSplit As String) As String()
        Dim quotes As Boolean = False
        Dim chrCur As Char
        Dim strSplitted As String = ""

        For intCount As Integer = 0 To StringToSplit.Length - 1

            chrCur = StringToSplit(intCount)
            ' A double quote toggles quoted mode and is never copied to the result.
            If chrCur = Chr(34) And quotes = False Then
                quotes = True
            ElseIf chrCur = Chr(34) And quotes = True Then
                quotes = False
            Else
                If quotes = False And chrCur = Chr(32) Then
                    chrCur = Chr(9)
                End If
            End If
            If chrCur <> Chr(34) Then
                strSplitted += chrCur
            End If
        Next
        ' Spaces outside quotes were turned into tabs above, so one split on tab separates the
        ' fields.
        Return strSplitted.Split(Chr(9))
    End Function

End Class
