''' <summary>
''' Reads pipe-delimited license-usage log files listed in an input table and turns each session
''' line into a checkout and a checkin action held by cls_GenActions. It returns that object's two
''' output tables plus a per-file progress table. fillDataTable builds the input rows that
''' RunLogReader later reads by column position. A header line containing "USER NAME@HOST" sets
''' which pipe-separated column holds feature, user, pid, start and end, and later lines are read
''' with those positions. parseDateText turns the start and end text into a date. fUserHostFeature
''' and fAction keep shared keyed collections that return an existing instance by key or create and
''' register a new one.
''' </summary>
Public Class beta_lm_LogReader


  Dim dtSystemDefault As Date = DateSerial(2001, 1, 1)

  ''' <summary>
  ''' Appends one descriptor row to dtbInput and returns that same table. dtbInput must already
  ''' define these seven columns in this order, because RunLogReader reads them by index 0 to 6.
  ''' </summary>
  Public Function fillDataTable(ByVal CompleteLog As Boolean, ByVal FullPath As String, ByVal TimeZone As Double, ByVal LastRowId As Long, ByVal LastRowString As String, ByVal iFileSize As Long, ByVal FirstRowString As String, ByVal dtbInput As DataTable) As DataTable
    Dim dTable As New DataTable
    Dim dtr As DataRow = dtbInput.NewRow
    dtr("CompleteLog") = CompleteLog
    dtr("FullPath") = FullPath.Trim
    dtr("TimeZone") = TimeZone
    dtr("LastRowId") = LastRowId
    ' Tabs become spaces and the text is trimmed, matching how RunLogReader normalises each line,
    ' so the next run's "unchanged" comparison can succeed.
    dtr("LastRowString") = LastRowString.Trim.Replace(vbTab, " ")
    dtr("FileSize") = iFileSize
    dtr("FirstRowString") = FirstRowString.Replace(vbTab, " ")
    dtbInput.Rows.Add(dtr)
    Return dtbInput
  End Function

  ''' <summary>
  ''' Each file is read to the end and every line is counted, but actions are added only for lines
  ''' whose count exceeds the stored LastRowId, so a later run resumes after lines already handled.
  ''' Any exception discards all results and returns a dataset with a single "Error" table holding
  ''' the exception.
  ''' </summary>
  Public Function RunLogReader(ByVal dtbInput As DataTable) As DataSet
    Dim sr As System.IO.StreamReader = Nothing
    Try
      Dim iSwitch As Integer

      Dim CompleteLog As Boolean = False
      Dim FullPath As String = " "
      Dim TimeZone As Double
      Dim LastRowId As Long = 0
      Dim LastRowString As String = " "
      Dim FileSize As Long = 0
      Dim FirstRowString As String = " "

      Dim currentRowString As String = " "
      Dim lastProcessedString As String = ""
      Dim lastProcessedId As Integer = 0
      Dim sHost As String = " "
      Dim sFeature As String = " "
      Dim sPID As String = ""
      Dim sUser As String = " "

      Dim AllDS As New DataSet
      Dim dTable1 As New DataTable
      Dim dTable2 As New DataTable
      Dim dTable3 As New DataTable
      Dim dCol As DataColumn

      ' Becomes Output3: one row per input file, saying whether its last line changed and carrying
      ' the new position forward for the next run.
      dCol = New DataColumn()
      dCol.DataType = System.Type.GetType("System.String")
      dCol.ColumnName = "Changed"
      dTable3.Columns.Add(dCol)
      dCol = New DataColumn()
      dCol.DataType = System.Type.GetType("System.Int64")
      dCol.ColumnName = "LastRowId"
      dTable3.Columns.Add(dCol)
      dCol = New DataColumn()
      dCol.DataType = System.Type.GetType("System.String")
      dCol.ColumnName = "LastRowString"
      dTable3.Columns.Add(dCol)
      dCol = New DataColumn()
      dCol.DataType = System.Type.GetType("System.Int64")
      dCol.ColumnName = "FileSize"
      dTable3.Columns.Add(dCol)

      dCol = New DataColumn()
      dCol.DataType = System.Type.GetType("System.String")
      dCol.ColumnName = "FirstRowString"
      dTable3.Columns.Add(dCol)


      Dim oGActions As New cls_GenActions
      Dim oActionType As cls_GenActions.ActionType = cls_GenActions.ActionType.fCheckOut
      Dim iConfiguration As Integer = 0
      ' Default column positions, used until a header line overrides them. They are declared
      ' outside the file loop, so a header found in one file also applies to the files after it.
      Dim FEATURE As Integer = 0
      Dim USER As Integer = 1
      Dim PID As Integer = 2
      Dim START1 As Integer = 3
      Dim End1 As Integer = 4


      Dim drr As DataRow

      For Each drr In dtbInput.Rows
        ' Positional reads, which depend on the column order fillDataTable's caller set up.
        CompleteLog = drr(0)
        FullPath = drr(1).ToString
        TimeZone = drr(2) 'decimal places needed
        LastRowId = drr(3)
        LastRowString = drr(4).ToString
        FileSize = drr(5)
        FirstRowString = drr(6).ToString
        lastProcessedId = 0

        ' A complete reread makes every line count as new.
        If CompleteLog Then
          LastRowId = 0
          LastRowString = ""
        End If

        ' FileShare.ReadWrite lets the log be read while another process still has it open for
        ' writing.
        Dim fs As New System.IO.FileStream(FullPath, IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
        sr = New System.IO.StreamReader(fs, System.Text.Encoding.Default)

        sr.BaseStream.Seek(0, IO.SeekOrigin.Current)
        ' The next line is fetched before the current one is processed, so the loop ends once
        ' ReadLine returns Nothing.
        Dim currentLine As String = sr.ReadLine
        Do While Not currentLine Is Nothing
          currentRowString = ""
          ' Counts every physical line, including header lines and lines without pipes, so the
          ' count stays comparable with LastRowId on the next run.
          lastProcessedId += 1 '8op
          Dim temp As New String(currentLine.ToCharArray) '1.5op
          currentLine = sr.ReadLine
          currentRowString = temp.Replace(vbTab, " ").Replace(vbNewLine, "").Trim '10.5op
          ' Only lines with at least four pipes are parsed; for example "a|b|c|d|e" matches, while
          ' "a|b|c" is skipped but still counted.
          If currentRowString Like "*|*|*|*|*" Then  '3op

            Dim arrCurrentLine() As String = currentRowString.Split("|")  '8op
            ' Each header cell is upper-cased and tested in the order FEATURE, USER, PID, START,
            ' END, and the first match wins. For example, "FEATURE|USER NAME@HOST|PID|START|END"
            ' yields positions 0, 1, 2, 3, 4.
            If currentRowString.ToUpper.Contains("USER NAME@HOST") Then
              Dim i As Integer = 0
              For Each s As String In arrCurrentLine
                s = s.ToUpper
                If s.Contains("FEATURE") Then
                  FEATURE = i
                ElseIf s.Contains("USER") Then
                  USER = i
                ElseIf s.Contains("PID") Then
                  PID = i
                ElseIf s.Contains("START") Then
                  START1 = i
                ElseIf s.Contains("END") Then
                  End1 = i
                End If
                i += 1
              Next
            Else
              sFeature = arrCurrentLine(FEATURE).Trim
              sPID = arrCurrentLine(PID)
              Dim sSTART As String = arrCurrentLine(START1).Trim
              Dim sEnd As String = arrCurrentLine(End1).Trim
              sUser = arrCurrentLine(USER).Trim


              'test de fecha
              Dim dStart As Date
              Dim bCorrect As Boolean
              Try 'ojo, el bug esta en ParseDateText con String(?)01:00:19 de caracteres extras en algunas fechas
                ' Double spaces become " 0", so a space-padded day such as " 5" becomes "05" and
                ' is kept as one token when parseDateText splits on spaces.
                dStart = parseDateText(sSTART.Replace("  ", " 0"))
                bCorrect = True
              Catch ex As Exception
                bCorrect = False
              End Try
              ' Updated even for lines at or below LastRowId, so it ends as the last line in the
              ' file whose start date parses.
              If bCorrect Then lastProcessedString = currentRowString.Trim

              ' Lines counted in an earlier run are still parsed for lastProcessedString but
              ' produce no actions.
              If lastProcessedId > LastRowId Then 'getting id not yet processed.

                'a) crear objecto UserHostFeature y crear objeto pID
                If bCorrect Then
                  Try 'si string1 no tiene formato @ salta catch
                    ' A user cell like "u@h(x)" gives user "u" and host "h". If there is no "@" or
                    ' no "(", the indexing or Substring(0, -1) throws and the catch skips the
                    ' line.
                    arrCurrentLine = sUser.Split("@")
                    sUser = arrCurrentLine(0)
                    sHost = arrCurrentLine(1)
                    sHost = sHost.Substring(0, sHost.IndexOf("("c))
                    oActionType = cls_GenActions.ActionType.fCheckOut
                    oGActions.Add(sPID, sUser, sHost, sFeature, oActionType, dStart, "", iConfiguration)

                    oActionType = cls_GenActions.ActionType.fCheckIn
                    ' The checkout is already added at this point, so if the end text fails to
                    ' parse, the line leaves a checkout without a matching checkin.
                    dStart = parseDateText(sEnd.Replace("  ", " 0"))

                    oGActions.Add(sPID, sUser, sHost, sFeature, oActionType, dStart, "", iConfiguration)
                  Catch ex As Exception 'e.g. feature/user line ends with cmd: "END"
                      'skip this line
                  End Try
                End If '(bcorrect)

              End If

            End If

          End If
          iSwitch = 1
        Loop
        sr.Close()


        Dim dRowCounter As DataRow = dTable3.NewRow
        ' The file is reported unchanged only when both the line count and the last parsable line
        ' equal the stored values. FileSize and FirstRowString are copied through in both cases.
        If LastRowString.Trim = lastProcessedString And LastRowId = lastProcessedId Then
          dRowCounter("Changed") = False
          dRowCounter("LastRowId") = LastRowId
          dRowCounter("LastRowString") = LastRowString.Trim
        Else
          dRowCounter("Changed") = True
          dRowCounter("LastRowId") = lastProcessedId
          dRowCounter("LastRowString") = lastProcessedString
        End If

        dRowCounter("FileSize") = FileSize
        dRowCounter("FirstRowString") = FirstRowString
        dTable3.Rows.Add(dRowCounter)
      Next


      ' One oGActions is shared across all files, so these tables hold the actions from every
      ' input row.
      dTable2 = oGActions.Output2
      dTable1 = oGActions.Output1
      AllDS.Tables.Add(dTable1)
      AllDS.Tables.Add(dTable2)
      AllDS.Tables.Add(dTable3)
      AllDS.Tables(0).TableName = "Output1"
      AllDS.Tables(1).TableName = "Output2"
      AllDS.Tables(2).TableName = "Output3"

      Return AllDS
    Catch ex As Exception
      If sr IsNot Nothing Then sr.Close()
      Dim ds As New DataSet
      Dim dt As DataTable = ds.Tables.Add("Error")
      dt.Columns.Add("ErrorText")
      Dim dr As DataRow = dt.NewRow
      dr("ErrorText") = ex

      dt.Rows.Add(dr)
      Return ds
    End Try
  End Function

  ''' <summary>
  ''' Splits the text after "LIC:" on single spaces. Token 0 is the user, token 1 is "pid@host",
  ''' token 2 is the feature, and the last token is the state. Repeated spaces create empty tokens
  ''' and shift these positions. If "LIC:" is absent, IndexOf returns -1, so parsing starts at
  ''' character 3.
  ''' </summary>
  Public Shared Sub parseUserHostFeatureTexts(ByVal fileContent As String, ByRef strFeature As String, ByRef strusername As String, ByRef strhostname As String, ByRef strpID As String, ByRef licenses As Integer, ByRef actionType As cls_GenActions.ActionType)
    Dim aryFileContent() As String = fileContent.Substring(fileContent.IndexOf("LIC:") + 4).Trim.Split(" ")
    strusername = aryFileContent(0)
    strhostname = aryFileContent(1)
    strFeature = aryFileContent(2)
    Dim sState As String = aryFileContent.Last.ToLower
    Try
      ' Token 5 is read as "key=value", and licenses becomes value plus one, for example "n=3"
      ' gives 4. If the token is missing or not numeric, licenses keeps its incoming value.
      Dim keyAndValue() As String = aryFileContent(5).Split("=")
      licenses = keyAndValue(1) + 1
    Catch ex As Exception

    End Try

    ' "started" maps to checkout and "queued" to denied; any other state counts as a checkin.
    If sState = "started" Then
      actionType = cls_GenActions.ActionType.fCheckOut
    ElseIf sState = "queued" Then
      actionType = cls_GenActions.ActionType.fDenied
    Else
      actionType = cls_GenActions.ActionType.fCheckIn
    End If

    ' Throws when token 1 has no "@".
    aryFileContent = strhostname.Split("@")
    strpID = aryFileContent(0)
    strhostname = aryFileContent(1)


  End Sub

  ''' <summary>
  ''' Slashes become spaces, and only the first five space-separated tokens are examined; fewer
  ''' tokens, an empty token, or a non-numeric token of length 4 or less throws.
  ''' </summary>
  Public Shared Function parseDateText(ByVal tempDateString As String) As String
    Dim aryDateComponent() As String
    Dim arrComponent As String
    Dim monthsArr() As String = {"JAN", "FEB", "MAR", "APR", "MAY", "JUN", "JUL", "AUG", "SEP", "OCT", "NOV", "DEC"}
    Dim day, month, year As Integer
    Dim dateObj As New Date
    tempDateString = tempDateString.Replace("/", " ")
    aryDateComponent = tempDateString.Split(" ")

    ' First pass: a 4-character token sets the year, and the first 3-character token matching a
    ' month abbreviation sets the month. Other 3-character tokens, such as day names, are ignored.
    For i As Integer = 0 To 4
      arrComponent = aryDateComponent(i).Trim.ToUpper
      If arrComponent.Length = 4 Then
        year = CInt(arrComponent)
      ElseIf arrComponent.Length = 3 AndAlso month = 0 Then
        Dim loopCounter As Integer = 0
        For Each s As String In monthsArr
          loopCounter += 1
          If arrComponent = s Then month = loopCounter : Exit For
        Next
      End If
    Next
    ' Second pass: tokens of up to two characters set the month if it is still 0, otherwise the
    ' day, and the last such token wins. For example, "3/7 ..." gives month 3 and day 7, while
    ' "MAR 07 ..." gives day 7.
    For i As Integer = 0 To 4
      arrComponent = aryDateComponent(i).Trim.ToUpper
      If arrComponent.Length <= 2 Then
        If month = 0 Then
          month = CInt(arrComponent)
        Else
          day = CInt(arrComponent)
        End If
      End If
    Next
    dateObj = DateSerial(year, month, day)
    ' A token like "10:20:30" adds 10 hours, 20 minutes and 30 seconds to the date built from
    ' year, month and day.
    For i As Integer = 0 To 4
      arrComponent = aryDateComponent(i).Trim
      If arrComponent Like "*:*:*" Then
        Dim arrTime() = arrComponent.Split(":")

        dateObj = dateObj.AddHours(CInt(arrTime(0)))
        dateObj = dateObj.AddMinutes(CInt(arrTime(1)))
        dateObj = dateObj.AddSeconds(CInt(arrTime(2)))
      End If
    Next
    Return dateObj
  End Function

End Class 'beta_lm_LogReader


''' <summary>
''' Holds one shared instance per "user@host@feature" name. The private constructor registers each
''' instance in the shared Collection under that name, and Item returns the registered one or
''' creates it. Entries persist across calls until Clear.
''' </summary>
Class fUserHostFeature  'objetos: agregacion de que 2 objetos
  Public Shared Collection As New Collection
  Private mName As String
  Public mActions As New Collection
  Public currentRow As DataRow
  Public Sub GetProperties(ByRef User As String, ByRef Host As String, ByRef Feature As String)
    ' Expects at least two "@" in the name; an "@" inside the user or host shifts the three parts.
    Dim arr() As String = mName.Split("@")
    User = arr(0) : Host = arr(1) : Feature = arr(2)
  End Sub
  Public Shared Sub Clear()
    Collection.Clear()
  End Sub

  Private Sub New(ByVal Name As String)
    mName = Name
    Collection.Add(Me, Name)
  End Sub
  ReadOnly Property Name As String
    Get
      Return mName
    End Get
  End Property

  Public Shared Function Item(ByVal Name As String) As fUserHostFeature
    If Collection.Contains(Name) Then
      Return Collection(Name)
    Else
      Return New fUserHostFeature(Name)
    End If
  End Function

End Class 'fUserHostFeature

''' <summary>
''' Holds one shared instance per pid and user-host-feature. Constructing one also gets or creates
''' the matching fUserHostFeature through its Item.
''' </summary>
Class fAction

  Public Shared Collection As New Collection
  Public CurrentRow As DataRow
  Public mPID As String
  Public mUser As fUserHostFeature
  Public Shared Sub Clear()
    Collection.Clear()
  End Sub
  Private Sub New(ByVal pID As String, ByVal User As String) 'object constructor
    Dim sKey As String = pID + "@" + User
    mPID = pID
    mUser = fUserHostFeature.Item(User)
    Collection.Add(Me, sKey)
  End Sub
  Public Function Name() As String
    Return mPID + "@" + mUser.Name
  End Function

  Public Shared Function Item(ByVal pID As String, ByVal User As String, ByVal Host As String, ByVal Feature As String) As fAction
    ' The key is built the same way as Name(); for example, pid "12" with "u", "h", "f" gives
    ' "12@u@h@f".
    User = User + "@" + Host + "@" + Feature
    Dim Key As String = pID + "@" + User

    If Collection.Contains(Key) Then
      Return Collection(Key)
    Else
      Return New fAction(pID, User)
    End If

  End Function

End Class 'fAction
