''' <summary>
''' Collects license check-out, check-in and denial events into a table kept in timestamp order,
''' then builds a summary of denial bursts from it. Add pairs each check-in with the open check-out
''' row held on the fAction returned for the same PID, user, host and feature, filling in that row
''' instead of adding one. Unmatched check-ins and repeated check-outs raise shared counters.
''' Output2 walks the sorted rows once, grouping close denials per user/host/feature and stamping
''' the next non-denial time as the group's OUT.
''' </summary>
Public Class cls_GenActions
    Public Enum ActionType

        fCheckOut
        fCheckIn
        fDenied
    End Enum
    ''' <summary>
    ''' Column 0 holds the fAction object itself, which Output2 casts back to reach its
    ''' user/host/feature key.
    ''' </summary>
    Public DActions As New DataTable
    Public initDate As Boolean
    ''' <summary>
    ''' Each entry is {closed row, Nothing, current time string}, added only while initDate is False
    ''' and only when a check-in closes an open check-out row.
    ''' </summary>
    Public noInitDateRows As New List(Of Array)
    ''' <summary>
    ''' Shared, so the counts add up over every instance rather than per table.
    ''' </summary>
    Public Shared checkInOrphantCount As Long
    Public Shared checkOutOrphantCount As Long
    ''' <summary>
    ''' Index of the row most recently inserted, used as the starting point for the next ordered
    ''' insert; -1 means the table is still empty.
    ''' </summary>
    Dim currentRow As Long = -1

    Public Sub New()

        DActions.Columns.Add("Action", GetType(fAction))
        DActions.Columns.Add("Out", Type.GetType("System.DateTime"))
        DActions.Columns.Add("In", Type.GetType("System.DateTime"))
        DActions.Columns.Add("Denied", Type.GetType("System.DateTime"))
        DActions.Columns.Add("Description", Type.GetType("System.String"))
        DActions.Columns.Add("Timestamp", Type.GetType("System.DateTime"))
        DActions.Columns.Add("Licenses", Type.GetType("System.Int32"))
        DActions.Columns.Add("ID", Type.GetType("System.Int32"))
    End Sub
    Public Sub Add(PID As String, User As String, Host As String, Feature As String, ActionType As ActionType, TimeStamp As DateTime, Optional Desc As String = "", Optional Licenses As Integer = 0)
        ' Normalising here lets case or spacing differences in the log map to the same fAction.
        User = User.Trim.ToUpper
        Host = Host.Trim.ToUpper
        Feature = Feature.Trim.ToUpper

        Dim NewRow As DataRow
        Dim NewAction As fAction = fAction.Item(PID, User, Host, Feature)
        If Desc Is Nothing Then Desc = ""
        If ActionType = cls_GenActions.ActionType.fCheckIn Then
            ' CurrentRow is the check-out row still waiting for its check-in; filling it keeps the
            ' row's Timestamp unchanged, so the sort order holds.
            NewRow = NewAction.CurrentRow
            If NewRow IsNot Nothing Then
                If initDate = False Then noInitDateRows.Add(New Object() {NewRow, Nothing, TimeString})
                NewRow.Item("In") = TimeStamp
                NewRow.Item("Description") = Desc
                ' A licence count recorded at check-out wins; the check-in value is used only when
                ' the stored count is 0.
                If NewRow.Item("Licenses") = 0 Then
                    NewRow.Item("Licenses") = Licenses
                End If
                NewRow.Item("ID") = PID
                NewAction.CurrentRow = Nothing
                Exit Sub
            Else

                ' With no open check-out, the check-in falls through and is stored as a row of its
                ' own with only In set.
                checkInOrphantCount += 1
                'add new row for now
            End If
        End If

        NewRow = DActions.NewRow()
        NewRow.Item(0) = NewAction
        NewRow.Item("Description") = Desc.Trim
        NewRow.Item("Timestamp") = TimeStamp

        NewRow.Item("Licenses") = Licenses

        NewRow.Item("ID") = PID
        If ActionType = cls_GenActions.ActionType.fCheckOut Then

            NewRow.Item("Out") = TimeStamp
            ' A second check-out before any check-in replaces the open row, so the earlier one is
            ' never closed.
            If NewAction.CurrentRow IsNot Nothing Then

                'this is probaly false alarm merge logs.
                checkOutOrphantCount += 1
            End If
            NewAction.CurrentRow = NewRow


        ElseIf ActionType = cls_GenActions.ActionType.fCheckIn Then
            NewRow.Item("In") = TimeStamp
        Else
            NewRow.Item("Denied") = TimeStamp
        End If

        If currentRow = -1 Then 'new table
            DActions.Rows.Add(NewRow)
            currentRow = 0
            Exit Sub
        End If
        ' The scan runs backward when the new time is earlier than the cursor row and forward
        ' otherwise. Forward scanning skips rows with equal times, so ties keep arrival order.
        ' Example: times 10, 20, 30 with the cursor on 30 and a new time of 15 step back to 10 and
        ' insert at index 1, which becomes the cursor.
        If Me.TimeStamp(DActions.Rows(currentRow)) > TimeStamp Then
            currentRow -= 1
            While currentRow >= 0 AndAlso Me.TimeStamp(DActions.Rows(currentRow)) > TimeStamp
                currentRow -= 1
            End While
            DActions.Rows.InsertAt(NewRow, currentRow + 1)
            currentRow += 1
        Else
            currentRow += 1
            While currentRow < DActions.Rows.Count AndAlso Me.TimeStamp(DActions.Rows(currentRow)) <= TimeStamp
                currentRow += 1
            End While
            If currentRow = DActions.Rows.Count Then
                DActions.Rows.Add(NewRow)
            Else
                DActions.Rows.InsertAt(NewRow, currentRow)
            End If

        End If

    End Sub
    Private Function TimeStamp(row As DataRow) As Date
        ' DataTable column lookups ignore case here, so this reads the "Timestamp" column.
        Return row.Item("TimeStamp")
    End Function
    Private Function ReplaceDate(OldDate As DateTime, NewDate As DateTime) As DateTime
        OldDate = OldDate & NewDate
        Return OldDate
    End Function
    Public Function Output1() As DataTable
        ' Hands back the live table, so later calls to Add still change what the caller holds.
        Return DActions
    End Function
    Public Function Output2() As DataTable 'Summary
        Dim DSummaryActions As New DataTable
        Dim newColumn As DataColumn
        newColumn = New DataColumn
        newColumn.DataType = GetType(fUserHostFeature)
        newColumn.ColumnName = "UserHostFeature"
        DSummaryActions.Columns.Add(newColumn)

        newColumn = New DataColumn
        newColumn.DataType = Type.GetType("System.DateTime")
        newColumn.ColumnName = "FirstDenial"
        DSummaryActions.Columns.Add(newColumn)

        newColumn = New DataColumn
        newColumn.DataType = Type.GetType("System.DateTime")
        newColumn.ColumnName = "LastDenial"
        DSummaryActions.Columns.Add(newColumn)

        newColumn = New DataColumn
        newColumn.DataType = Type.GetType("System.DateTime")
        newColumn.ColumnName = "OUT"
        DSummaryActions.Columns.Add(newColumn)

        newColumn = New DataColumn
        newColumn.DataType = Type.GetType("System.String")
        newColumn.ColumnName = "Denials"
        DSummaryActions.Columns.Add(newColumn)
        DSummaryActions.Columns.Add("Licenses", Type.GetType("System.Int32"))
        Dim row As DataRow
        Dim usrHostFeature As fUserHostFeature
        Dim NewActionType As ActionType
        Dim Time As DateTime
        Dim Licenses As Integer
        For Each row In DActions.Rows
            usrHostFeature = CType(row.Item(0), fAction).mUser
            Time = TimeStamp(row)
            Licenses = row.Item("Licenses")
            ' Denied holds DBNull unless set, so every check-out and check-in row takes the
            ' non-denial branch.
            If TypeName(row("Denied")) = "Date" Then
                NewActionType = ActionType.fDenied
            Else
                NewActionType = ActionType.fCheckOut
            End If
            If NewActionType = ActionType.fDenied Then
                ' Denials for the same user, host and feature that are no more than 60 seconds
                ' apart are merged into one summary row; a later denial starts a new row.
                If usrHostFeature.currentRow IsNot Nothing AndAlso SubtractDates(CDate(usrHostFeature.currentRow.Item("LastDenial")), Time) > 60 Then
                    usrHostFeature.currentRow = Nothing
                End If
                If usrHostFeature.currentRow Is Nothing Then
                    usrHostFeature.currentRow = DSummaryActions.NewRow
                    usrHostFeature.currentRow(0) = usrHostFeature
                    usrHostFeature.currentRow.Item("FirstDenial") = Time
                    usrHostFeature.currentRow.Item("LastDenial") = Time
                    usrHostFeature.currentRow.Item("Denials") = 1
                    usrHostFeature.currentRow.Item("Licenses") = Licenses
                    DSummaryActions.Rows.Add(usrHostFeature.currentRow)
                Else
                    usrHostFeature.currentRow.Item("LastDenial") = Time
                    ' Denials is a string column, so the count is stored as text and converted
                    ' each time it is incremented.
                    usrHostFeature.currentRow.Item("Denials") = 1 + usrHostFeature.currentRow.Item("Denials")
                    usrHostFeature.currentRow.Item("Licenses") = Licenses
                End If
            Else
                'Is end of last group?
                If usrHostFeature.currentRow IsNot Nothing Then
                    ' A check-out or check-in within 600 seconds of the group's last denial
                    ' becomes its OUT time; either way the group is closed. Example: denials at 0
                    ' s and 40 s merge, and a check-out at 500 s gives a gap of 460, so OUT is
                    ' set.
                    If SubtractDates(CDate(usrHostFeature.currentRow.Item("LastDenial")), Time) <= 600 Then
                        usrHostFeature.currentRow.Item("Out") = Time
                        usrHostFeature.currentRow = Nothing
                    Else
                        usrHostFeature.currentRow = Nothing
                        'no checkout event emitted 
                    End If
                End If
            End If
        Next
        Return DSummaryActions
    End Function
    Private Function SubtractDates(FromDate As Date, ToDate As Date) As Integer
        ' FileTime counts 100-nanosecond ticks, so dividing by 10,000,000 gives seconds. Example:
        ' dates 90 seconds apart differ by 900,000,000 ticks and return 90.
        Return (ToDate.ToFileTime - FromDate.ToFileTime) / 10000000
    End Function
End Class
