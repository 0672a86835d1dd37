''' <summary>
''' Reads license-server log files listed in an input table, picks out lines shaped like "[date] …
''' LIC: user pid@host feature … action" and turns them into check-out, check-in or denial events
''' collected by cls_GenActions, returning a DataSet with the tables Detailed, Denials and LastUsed.
''' For each file, LastUsed records the line count and the last dated LIC line, so that a later call
''' can pass them back as LastRowId and LastRowString and only lines beyond that count are turned
''' into events. fillDataTable builds the input rows, Flexdebug reads the files, parseDateText turns
''' the bracketed timestamp into a date, and parseUserHostFeatureTexts takes the words apart.
''' fUserHostFeature and fAction are registries held in shared VB Collections, keyed by "@"-joined
''' names, that keep one object per key until Clear is called.
''' </summary>
Public Class DORRORIA_LogReader
    Private dtSystemDefault As Date = DateSerial(2001, 1, 1)

    ''' <summary>
    ''' Appends one input row by column name, so dtbInput must already have these columns, and
    ''' returns the same table. Tabs become spaces so that LastRowString compares equal to the
    ''' tab-normalised line that Flexdebug stores.
    ''' </summary>
    Function fillDataTable(ByVal CompleteLog As Boolean, ByVal FullPath As String, ByVal TimeZone As Double, ByVal LastRowId As Long, ByVal LastRowString As String, ByVal iFileSize As Long, ByVal FirstRowString As String, ByVal dtbInput As DataTable) As DataTable

        Dim drowNew As DataRow
        drowNew = dtbInput.NewRow
        drowNew.Item("CompleteLog") = CompleteLog
        drowNew.Item("FullPath") = FullPath.Trim
        drowNew.Item("TimeZone") = TimeZone
        drowNew.Item("LastRowId") = LastRowId
        drowNew.Item("LastRowString") = LastRowString.Trim.Replace(vbTab, " ")
        drowNew.Item("FileSize") = iFileSize
        drowNew.Item("FirstRowString") = FirstRowString.Replace(vbTab, " ")
        dtbInput.Rows.Add(drowNew)

        Return dtbInput

    End Function
    ''' <summary>
    ''' On any exception this returns a DataSet with a single "Error" table, whose one row is built
    ''' from the caught exception, instead of the three result tables.
    ''' </summary>
    Public Function Flexdebug(ByVal dtbInput As DataTable) As DataSet

        Try
            Dim CompleteLog As Boolean = False
            Dim FullPath As String = " "
            Dim TimeZone As Double
            Dim LastRowId As Long = 0
            Dim LastRowString As String = " "
            Dim iFileSize As Long = 0
            Dim FirstRowString As String = " "
            Dim tmpRowString As String = ""

            'creates starting point for rowitems counter
            Dim intRowcounter As Integer
            Dim tempText As String
            Dim TempDate As Date
            Dim strUsername As String = " "
            Dim strHostname As String = " "
            Dim strFeature As String = " "
            Dim strpID As String = ""

            Dim licenses As Integer
            Dim ds As New DataSet
            Dim dtbDetailed As New DataTable
            Dim dtbdenial As New DataTable
            Dim LastUsed As New DataTable

            Dim clsActions As New cls_GenActions
            ' Only a starting value; the parser overwrites it for every line it handles.
            Dim iAction As cls_GenActions.ActionType = cls_GenActions.ActionType.fCheckOut


            Dim NewColumn As New DataColumn

            'gather last which lines have been changed
            Dim LastRowIdColumn As New DataColumn
            ' Changed is a String column, so the True/False values stored later are kept as text.
            NewColumn.DataType = System.Type.GetType("System.String")
            NewColumn.ColumnName = "Changed"
            LastUsed.Columns.Add(NewColumn)

            LastRowIdColumn.DataType = System.Type.GetType("System.Int64")
            LastRowIdColumn.ColumnName = "LastRowId"
            LastUsed.Columns.Add(LastRowIdColumn)

            NewColumn = New DataColumn
            NewColumn.DataType = System.Type.GetType("System.String")
            NewColumn.ColumnName = "LastRowString"
            LastUsed.Columns.Add(NewColumn)

            NewColumn = New DataColumn
            NewColumn.DataType = System.Type.GetType("System.Int64")
            NewColumn.ColumnName = "FileSize"
            LastUsed.Columns.Add(NewColumn)

            NewColumn = New DataColumn
            NewColumn.DataType = System.Type.GetType("System.String")
            NewColumn.ColumnName = "FirstRowString"
            LastUsed.Columns.Add(NewColumn)


            ' Input columns are read by position, so dtbInput must keep the order CompleteLog,
            ' FullPath, TimeZone, LastRowId, LastRowString, FileSize, FirstRowString.
            For Each row As DataRow In dtbInput.Rows
                CompleteLog = CBool(row.Item(0))
                FullPath = row.Item(1).ToString
                TimeZone = CDbl(row.Item(2))
                LastRowId = CLng(row.Item(3))
                LastRowString = row.Item(4).ToString()
                iFileSize = CLng(row.Item(5))
                FirstRowString = row.Item(6).ToString

                ' Both are reset for each file; tmpRowString ends up holding the last dated LIC
                ' line of that file.
                intRowcounter = 0
                tmpRowString = ""
                Dim dorroriaRow As String
                ' FileShare.ReadWrite lets the log be read while another process still has it open
                ' for writing.
                Dim objReader As New System.IO.FileStream(FullPath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
                Dim sReader As New IO.StreamReader(objReader, System.Text.Encoding.Default)
                sReader.BaseStream.Seek(0, IO.SeekOrigin.Current)

                ' Clearing LastRowId makes every line count as new, so the whole file is turned
                ' into events again.
                If CompleteLog = True Then 'speed up the code if the log has been changed somewhere in the middle
                    LastRowId = 0
                    LastRowString = ""
                End If

                ' Read-ahead loop: the next line is fetched before the current one is handled, and
                ' ReadLine returns Nothing at end of file.
                dorroriaRow = sReader.ReadLine()
                Dim tmpString As String

                While Not dorroriaRow Is Nothing

                    tempText = ""
                    intRowcounter = intRowcounter + 1


                    tmpString = dorroriaRow
                    dorroriaRow = sReader.ReadLine()

                    tempText = tmpString.Replace(vbTab, " ").Replace(vbCrLf, "").Trim
                    ' The character classes match a literal "[" at the start, then a "]" and later
                    ' "LIC:"; any other line is only counted.
                    If tempText Like "[[]*[]]*LIC:*" Then

                        Dim blnDate As Boolean
                        Try
                            ' The text between the first "[" and the first "]" is the timestamp; a
                            ' parse failure leaves the line out both as an event and as the
                            ' last-row marker.
                            TempDate = CDate(parseDateText(tempText.Substring(1, tempText.IndexOf("]") - 1)))
                            blnDate = True
                        Catch ex As Exception
                            blnDate = False
                            'date cannot be parsed.
                        End Try
                        ' This runs for already-seen lines too, so the marker always reflects the
                        ' file's final dated line.
                        If blnDate = True Then tmpRowString = tempText.Trim       'make sure that carriage return and nextline marks are removed  
                        If intRowcounter > LastRowId Then

                            If blnDate = True Then
                                Try
                                    ' A line without a count has 0 licenses.
                                    licenses = 0
                                    'parse text and add actions
                                    parseUserHostFeatureTexts(tempText, strFeature, strUsername, strHostname, strpID, licenses, iAction)
                                    ' A line that fails to parse is dropped and the loop goes on.
                                    clsActions.Add(strpID, strUsername, strHostname, strFeature, iAction, TempDate, "", licenses)
                                Catch ex As Exception
                                End Try

                            End If
                        End If
                    End If
                End While
                ' Closing the StreamReader also closes the FileStream beneath it.
                sReader.Close()

                Dim drNew As DataRow
                drNew = LastUsed.NewRow
                ' The file counts as unchanged only if both the last dated line and the line count
                ' match. Example: stored 120 and a last line X, now 150 lines, gives Changed True
                ' with LastRowId 150.
                If (LastRowString.Trim = tmpRowString) And (LastRowId = intRowcounter) Then
                    drNew("Changed") = False
                    drNew("LastRowId") = LastRowId
                    drNew("LastRowString") = LastRowString.Trim
                Else
                    drNew("Changed") = True
                    drNew("LastRowId") = intRowcounter
                    drNew("LastRowString") = tmpRowString
                End If

                ' FileSize and FirstRowString are passed through as given; they are not measured
                ' here.
                drNew("FileSize") = iFileSize
                drNew("FirstRowString") = FirstRowString
                LastUsed.Rows.Add(drNew)
            Next row

            dtbdenial = clsActions.Output2
            dtbDetailed = clsActions.Output1
            ds.Tables.Add(dtbDetailed)
            ds.Tables.Add(dtbdenial)
            ds.Tables.Add(LastUsed)
            ' Tables are named by their position, so the add order above fixes which name each one
            ' gets.
            ds.Tables(0).TableName = "Detailed"
            ds.Tables(1).TableName = "Denials"
            ds.Tables(2).TableName = "LastUsed"
            Return ds
        Catch e As Exception
            Dim ds As New DataSet
            Dim dt As DataTable = ds.Tables.Add("Error")
            dt.Columns.Add("ErrorText")
            Dim dr As DataRow
            dr = dt.NewRow
            dr("ErrorText") = e
            dt.Rows.Add(dr)
            Return ds

        End Try
    End Function

    ''' <summary>
    ''' The text after "LIC:" is split on spaces: word 0 is the user, word 1 is "pid@host", word 2
    ''' is the feature, word 3 may be "name=count", and the last word is the action. Fewer than
    ''' three words, or a second word without "@", throws to the caller. Consecutive spaces produce
    ''' empty words that shift these positions.
    ''' </summary>
    Public Shared Sub parseUserHostFeatureTexts(ByVal fileContent As String, ByRef strFeature As String, ByRef strusername As String, ByRef strhostname As String, ByRef strpID As String, ByRef licenses As Integer, ByRef actionType As cls_GenActions.ActionType)
        Dim readerAction As String
        Dim Appendstr As String = fileContent.Substring(fileContent.IndexOf("LIC:") + 4).Trim()
        Dim appendAry As String() = Appendstr.Split(" ")

        strusername = appendAry(0)
        strhostname = appendAry(1)
        strFeature = appendAry(2)

        'We can assume that the actiontype is the last word, It may have the comma attached to it.
        readerAction = appendAry.Last().ToLower().TrimEnd(","c)

        ' licenses keeps the value the caller set when the fourth word holds no "=number".
        Try
            licenses = CInt(appendAry(3).Split("=")(1))
        Catch ex As Exception
            'do nothing
        End Try

        ' Only "started" and "queued" are recognised; every other final word, for example
        ' "finished", counts as a check-in.
        Select Case (readerAction)
            Case "started"
                actionType = cls_GenActions.ActionType.fCheckOut
            Case "queued"
                actionType = cls_GenActions.ActionType.fDenied
            Case Else
                actionType = cls_GenActions.ActionType.fCheckIn
        End Select

        'remove limiters from pID and hostname
        appendAry = strhostname.Split("@")
        strpID = appendAry(0)
        strhostname = appendAry(1)

    End Sub

    ''' <summary>
    ''' Slashes become spaces and only the first five parts are examined, so a shorter stamp throws.
    ''' Part length decides the meaning: four characters give the year and three give a month
    ''' abbreviation. An empty part from a double space reaches CInt and throws.
    ''' </summary>
    Public Shared Function parseDateText(ByVal tempDateString As String) As String
        'month names
        Dim aryMonth() As String = New String() {"JAN", "FEB", "MAR", "APR", "MAY", "JUN", "JUL", "AUG", "SEP", "OCT", "NOV", "DEC"}
        tempDateString = tempDateString.Replace("/", " ")
        Dim dateParts() As String = tempDateString.Split(" ")
        Dim sDatepart As String
        Dim i As Integer
        Dim iday, imonth, iyear As Integer
        For i = 0 To 4
            sDatepart = dateParts(i).Trim.ToUpper
            If sDatepart.Length = 4 Then
                iyear = CInt(sDatepart)
            ElseIf sDatepart.Length = 3 Then
                ' imonth = Nothing tests for 0, so the first recognised month name wins;
                ' three-letter words that are not months are ignored.
                If imonth = Nothing Then
                    Dim j As Integer = 0
                    For Each s In aryMonth
                        j = j + 1
                        If sDatepart = s Then
                            imonth = j : Exit For
                        End If
                    Next
                End If
            End If
        Next

        For i = 0 To 4
            sDatepart = dateParts(i).Trim.ToUpper

            ' With no month name, the first part of at most two characters becomes the month and
            ' later ones the day. With a month name, every such part is a day and the last one
            ' wins.
            If sDatepart.Length <= 2 Then
                If imonth = Nothing Then
                    imonth = CInt(sDatepart)
                Else
                    iday = CInt(sDatepart)
                End If
            End If
        Next
        ' DateSerial rolls an out-of-range month or day over instead of failing.
        Dim startdate As Date = DateSerial(iyear, imonth, iday)

        For i = 0 To 4
            sDatepart = dateParts(i).Trim

            ' Hours, minutes and seconds are added onto the midnight date built above.
            If sDatepart Like "*:*:*" Then
                'We have a valid time string of format 08:48:50
                Dim timepassage() As String = sDatepart.Split(":")
                startdate = startdate.AddHours(CInt(timepassage(0)))
                startdate = startdate.AddMinutes(CInt(timepassage(1)))
                startdate = startdate.AddSeconds(CInt(timepassage(2)))
            End If
        Next

        ' The date goes back as a current-culture string, which the caller turns into a date again
        ' with CDate.
        Return CStr(startdate)
    End Function
End Class

''' <summary>
''' Keeps one object per "user@host@feature" name in a shared collection. The constructor is
''' private, so objects are only created through Item, which registers them. VB Collection keys
''' compare case-insensitively.
''' </summary>
Class fUserHostFeature

    Public Shared Collection As New Microsoft.VisualBasic.Collection
    Private mName As String
    Public mActions As New Microsoft.VisualBasic.Collection
    Public currentRow As System.Data.DataRow
    Public Sub GetProperties(ByRef User As String, ByRef Host As String, ByRef Feature As String)

        ' Fewer than three "@"-separated parts makes the index access throw.
        Dim a() As String = mName.Split("@")
        User = a(0)
        Host = a(1)
        Feature = a(2)

    End Sub
    Public Shared Sub Clear()

        Collection.Clear()

    End Sub

    Private Sub New(ByVal Name As String)

        mName = Name
        ' Adding a key that already exists would throw; Item checks Contains first.
        Collection.Add(Me, Name)

    End Sub
    Public ReadOnly Property Name() As String
        Get
            Return mName
        End Get
    End Property
    Public Shared Function Item(ByVal Name As String) As fUserHostFeature

        If Collection.Contains(Name) Then
            Return DirectCast(Collection.Item(Name), fUserHostFeature)
        Else
            Return New fUserHostFeature(Name)
        End If

    End Function

End Class

''' <summary>
''' Keeps one object per "pID@user@host@feature" key in a shared collection. Each one links to the
''' fUserHostFeature registered for its user, host and feature.
''' </summary>
Class fAction
    Public Shared Collection As New Microsoft.VisualBasic.Collection
    Public CurrentRow As System.Data.DataRow
    'settable explicitly

    Public mPID As String
    'settable because fAction has a Share Item() function
    Public mUser As fUserHostFeature

    Private Sub New(ByVal pID As String, ByVal User As String)
        Dim strName = pID & "@" & User
        mPID = pID
        mUser = fUserHostFeature.Item(User)

        Collection.Add(Me, strName)
    End Sub
    Public Shared Sub Clear()
        'remove all items from the "database"

        Collection.Clear()

    End Sub
    ''' <summary>
    ''' This rebuilds the same key that the object was stored under in Collection.
    ''' </summary>
    Public Function Name() As String
        Return mPID & "@" & mUser.Name
    End Function

    Public Shared Function Item(ByVal pID As String, ByVal User As String, ByVal Host As String, ByVal Feature As String) As fAction
        ' User is rebuilt here as the composite key, so the constructor receives
        ' "user@host@feature" and not the bare user name.
        User = User & "@" & Host & "@" & Feature
        Dim Name As String = pID & "@" & User
        If Collection.Contains(Name) Then
            Return CType(Collection.Item(Name), fAction)
        Else
            Return New fAction(pID, User)
        End If
    End Function

End Class
