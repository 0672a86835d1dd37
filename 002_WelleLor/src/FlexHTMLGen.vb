' Builds an HTML gallery page from a list of image files with captions, and reloads such a page so
' it can be edited. InitVariables reads a saved page line by line, matching the markup that Save
' writes, and refills the text boxes and the image grid. Save fills the named placeholders in the
' template held in txHTML, lays the thumbnails out in rows, writes the page into mFolder and
' copies the stylesheet beside it. Grid rows and mImages are both keyed on the full image path and
' change together. mChanged lets opening another page offer to save first.
Imports System.Drawing.Image
Imports System.Reflection.Assembly

Public Class FlexHTMLGen
    ''' <summary>
    ''' Full image paths, each keyed by itself; cmdAdd checks it to skip files already listed, and
    ''' Delete removes keys alongside grid rows.
    ''' </summary>
    Dim mImages As New Collection
    ''' <summary>
    ''' Container width in pixels, read back from a loaded page and reset to 800 below 200; the
    ''' thumbnail width is derived from it as rWidth / columns - 30.
    ''' </summary>
    Private rWidth As Integer = 800
    ''' <summary>
    ''' File name with extension of the page last loaded, empty for a new report; Save compares it
    ''' to skip the overwrite prompt when saving back to the same page.
    ''' </summary>
    Dim minitFile As String = ""
    ''' <summary>
    ''' Folder the page is written to; relative "./" and "../" image links are resolved against it
    ''' and its parent.
    ''' </summary>
    Dim mFolder As String = Application.StartupPath
    Dim mChanged As Boolean

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        me.Close()
    End Sub

    ''' <summary>
    ''' InitVariables's own assignments also fire this handler, which is why it clears mChanged only
    ''' after filling the boxes.
    ''' </summary>
    Private Sub txColumns_TextChanged(sender As Object, e As EventArgs) Handles txTime.TextChanged, txColumns.TextChanged, txHeader.TextChanged, txTitle.TextChanged, txDescription.TextChanged, txFile.TextChanged
        mChanged = True
    End Sub

    Private Sub txColumns_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txTime.Validating, txColumns.Validating
        ' Skipping the check when Cancel is the active control lets the form close while a box
        ' holds a bad value.
        If Me.ActiveControl Is Me.cmdCancel Then Exit Sub
        ' Example with rWidth 800: 16 columns gives CInt(50) = 50 and is rejected, 15 gives 53 and
        ' is accepted.
        Dim tval As Integer = Val(sender.Text)
        ' Val gives 0 for non-numeric text. Columns must leave Save's image width, rWidth / columns
        ' - 50, above 0, and 0 would divide by zero. A zero refresh time is accepted and replaced
        ' with 15 on the next load.
        If (tval <= 0 OrElse CInt(rWidth / tval) <= 50) AndAlso sender Is txColumns Then
            MsgBox("Invalid number of images per rows.")
            txColumns.SelectAll()
            e.Cancel = True
        Else
            ' Rewrites the box with the parsed number, so "3abc" becomes "3".
            sender.Text = tval.ToString
        End If
    End Sub

    Private Sub FlexHTMLGen_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim minitFile As String = ""
        Dim htmFiles = My.Computer.FileSystem.GetFiles(
            mFolder,
            Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, "*.htm")
        If htmFiles.Count > 0 Then minitFile = htmFiles(0)
        ' try the first htm fine find
        minitFile = "" ' always start from the scratch
        ' An empty path makes InitVariables clear the grid and fill default texts.
        Call InitVariables(minitFile)
    End Sub

    Private Sub cmdAdd_Click(sender As Object, e As EventArgs) Handles cmdAdd.Click

        Dim tDlg As New OpenFileDialog

        With tDlg
            .Filter = "Image files|*.png;*.jpg;*.gif;*.bmp;*.jpeg"
            .FilterIndex = 0
            .Title = "Select images"
            .InitialDirectory = mFolder
            .RestoreDirectory = True
            .Multiselect = True
            If tDlg.ShowDialog() = DialogResult.OK Then
                ' Selection is cleared first, so only the rows added in this pick end up selected.
                dgImages.ClearSelection()
                For Each tfile In .FileNames
                    ' Duplicates are detected by full path, so the same file name from two folders
                    ' is allowed.
                    If mImages.Contains(tfile) = False Then
                        Call AddFile(tfile, True)
                        mChanged = True
                    End If
                Next
            End If
        End With
    End Sub

    Private Sub dgImages_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgImages.CellValueChanged
        mChanged = True
    End Sub

    Private Sub dgImages_KeyDown(sender As Object, e As KeyEventArgs) Handles dgImages.KeyDown
        Dim r As DataGridViewRow
        Dim c As DataGridViewCell

        If e.KeyCode = Keys.Delete Then
            If dgImages.SelectedRows.Count <> 0 Then
                ' delete the whole rows
                While dgImages.SelectedRows.Count > 0
                    r = dgImages.SelectedRows.Item(0)
                    mImages.Remove(r.Tag.ToString)
                    dgImages.Rows.Remove(r)
                End While
            Else
                ' empty cell text
                For Each c In dgImages.SelectedCells
                    ' Only caption cells (column 1) are emptied; the file name column 0 is left
                    ' alone.
                    If c.ColumnIndex = 1 Then c.Value = ""
                Next
            End If
        End If

    End Sub


    ''' <summary>
    ''' Resets the grid and collection, then fills defaults or parses the page at htmpath. Branches
    ''' are tested in order and the first match wins. A caption line adds a row using the path from
    ''' the last img line before it, so the pair must appear in that order.
    ''' </summary>
    Private Sub InitVariables(Optional htmpath As String = "")
        Dim minicontent() As String
        Dim tline As String
        Dim rColumns As Integer
        Dim loadImg As Boolean
        Dim itime As Integer
        Dim bWidth As Integer
        Dim tImg As String = ""
        Dim tDesc As String = ""

        dgImages.Rows.Clear()
        mImages.Clear()

        If htmpath = "" Then
            minitFile = ""
            txFile.Text = "FENROTOR FlexReport"
            txTitle.Text = "FENROTOR FlexReport"
            ' A new report defaults to the parent of mFolder.
            txPath.Text = My.Computer.FileSystem.GetParentPath(mFolder)
        Else
            minitFile = My.Computer.FileSystem.GetName(htmpath)
            ' Text before the first dot: "report.v2.htm" gives "report".
            txFile.Text = minitFile.Split(".")(0)
            txPath.Text = My.Computer.FileSystem.GetParentPath(htmpath)
            ' rootTarget is mFolder with a separator and rootlink its parent with one; they turn
            ' "./" and "../" links back into absolute paths, the reverse of Save.
            Dim rootTarget As String = mFolder & IO.Path.DirectorySeparatorChar
            Dim rootlink As String = My.Computer.FileSystem.GetParentPath(rootTarget) & IO.Path.DirectorySeparatorChar

            minicontent = My.Computer.FileSystem.ReadAllText(htmpath).Split({vbCrLf}, StringSplitOptions.None)
            If minicontent.Length > 0 Then
                For Each tline In minicontent

                    If tline Like "*<META HTTP-EQUIV=""REFRESH""*" Then
                        tline = Replace(tline, "<META HTTP-EQUIV=""REFRESH""", "")
                        tline = Replace(tline, "CONTENT=""", "").Trim
                        ' Example: `<META HTTP-EQUIV="REFRESH" CONTENT="15">` is reduced to
                        ' `15">`, and Val stops at the quote, giving 15.
                        itime = Val(tline)
                    ElseIf tline Like "*[#]container*{ width: *px; margin: 0 auto;}*" Then
                        tline = Replace(tline, "#container", "")
                        ' Example: `#container { width: 800px; margin: 0 auto;}` loses its name
                        ' and spaces, then `{width:`, leaving `800px;...`, which Val reads as 800.
                        tline = Replace(tline, " ", "")
                        tline = Replace(tline, "{width:", "")
                        rWidth = Val(tline)
                    ElseIf tline Like "*<p class=""description"">*" Then
                        tline = Replace(tline, "<p class=""description"">", "")
                        tline = Replace(tline, "</p>", "")
                        tline = tline.Trim.Replace("&amp;", "&").Replace("&lt;", "<").Replace("&gt;", ">")
                        txDescription.Text = tline
                    ElseIf tline Like "*<h2>*</h2>*" Then
                        tline = Replace(tline, "<h2>", "")
                        tline = Replace(tline, "</h2>", "")
                        tline = tline.Trim.Replace("&amp;", "&").Replace("&lt;", "<").Replace("&gt;", ">")
                        txHeader.Text = tline
                    ElseIf tline Like "*<h1>*</h1>*" Then
                        tline = Replace(tline, "<h1>", "")
                        tline = Replace(tline, "</h1>", "")
                        tline = tline.Trim.Replace("&amp;", "&").Replace("&lt;", "<").Replace("&gt;", ">")
                        txTitle.Text = tline
                    ElseIf tline Like "*.thumbnail {float:left; width:*" Then
                        tline = Replace(tline, ".thumbnail {float:left; width:", "").Trim
                        bWidth = Val(tline)
                        ' Inverts Save's lsize = CInt(rWidth / columns) - 30: with rWidth 800 and
                        ' 3 columns the width is 237 and 800 \ 257 gives 3 again. It uses rWidth
                        ' as read so far, so the container line must come earlier in the page.
                        rColumns = rWidth \ (bWidth + 20)
                    ElseIf tline Like "*<img src=""*" Then
                        tline = Replace(tline, "<img src=""", "")
                        ' `<img src="./pics/a.png" width=...` leaves `./pics/a.png` before the
                        ' first quote.
                        tImg = tline.Split("""")(0)
                        ' "../" is replaced before "./" because every "../" contains "./"; the
                        ' other order would splice rootTarget into the middle of parent links.
                        tImg = Replace(tImg, "../", rootlink)
                        tImg = Replace(tImg, "./", rootTarget)
                        ' The platform's separator: Mono can't load an image from a "\" path.
                        tImg = Replace(tImg, "/", IO.Path.DirectorySeparatorChar).Trim ' try to fin "..\" or ".\"
                    ElseIf tline Like "*<span class=""caption""><p>*</p></span>*" Then
                        tline = Replace(tline, "<span class=""caption""><p>", "")
                        ' The caption is taken as written; Save writes captions without escaping
                        ' them.
                        tDesc = Replace(tline, "</p></span>", "")
                        Call AddFile(tImg, False, tDesc)
                    End If

                Next
            End If
        End If

        ' Defaults apply both to a new report and to a page lacking those lines.
        If rWidth < 200 Then rWidth = 800
        If rColumns <= 0 Then rColumns = 2
        txColumns.Text = rColumns.ToString
        If itime <= 0 Then itime = 15
        txTime.Text = itime.ToString
        ' Cleared last, after the assignments above have fired TextChanged.
        mChanged = False
    End Sub

    ''' <summary>
    ''' fileDesc defaults to vbCrLf as a marker for "no caption given", so a caption read as empty
    ''' from a page stays empty. Without a caption, the name before its first dot is used:
    ''' "photo.1.jpg" gives "photo". If GetName throws, the row is still added with an empty name.
    ''' </summary>
    Private Sub AddFile(filepath As String, Optional Selected As Boolean = False, Optional fileDesc As String = vbCrLf)
        Dim sname As String = ""
        Dim tLine As Integer
        Try
            sname = My.Computer.FileSystem.GetName(filepath)
        Catch ex As Exception
            ' skip
        End Try
        tLine = dgImages.Rows.Add
        dgImages.Rows.Item(tLine).Cells(0).Value = sname
        If fileDesc = vbCrLf Then
            dgImages.Rows.Item(tLine).Cells(1).Value = sname.Split(".")(0)
        Else
            dgImages.Rows.Item(tLine).Cells(1).Value = fileDesc
        End If
        ' The full path lives in the Tag; Save and Delete both read it from there.
        dgImages.Rows.Item(tLine).Tag = filepath
        mImages.Add(filepath, filepath)
        dgImages.Rows.Item(tLine).Selected = Selected
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        ' Save writes into mFolder, so the chosen path must be copied in first.
        mFolder = txPath.Text 'update the path variables before saving
        If Save() Then
            ' The page path is built with "\"; on Unix it is turned into "/" before being passed
            ' to xdg-open.
            Dim tFile As String = mFolder & "\" & txFile.Text & ".htm"
            Dim pi As New ProcessStartInfo() With {
                .FileName = tFile,
                .UseShellExecute = True
            }
            ' Mono's shell execute finds xdg-open but never runs it: there the page goes to xdg-open.
            If Environment.OSVersion.Platform = PlatformID.Unix Then pi = New ProcessStartInfo("xdg-open", """" & tFile.Replace("\", "/") & """")
            Process.Start(pi)
        End If
    End Sub

    ''' <summary>
    ''' Writes the page and the stylesheet into mFolder. Returns False when the user declines to
    ''' overwrite or the page can't be written. A failed copy shows a message and still returns True.
    ''' </summary>
    Private Function Save() As Boolean
        Dim x As Integer = 0
        Dim fullfile As String = ""
        Dim imgname As String
        Dim fImage As String
        Dim imgCaption As String
        Dim tImg As String = ""
        ' Same name and folder that cmdOK opens after saving.
        Dim htmFile As String = mFolder & "\" & txFile.Text & ".htm"
        Dim rootTarget As String = mFolder & IO.Path.DirectorySeparatorChar
        Dim rootlink As String = My.Computer.FileSystem.GetParentPath(rootTarget) & IO.Path.DirectorySeparatorChar

        Dim rColumns As Integer
        Dim lsize As Integer
        Dim hsize As Integer

        ' check if head is different and the htmFile already exists
        If minitFile.ToUpper <> txFile.Text.ToUpper & ".HTM" AndAlso
            My.Computer.FileSystem.FileExists(htmFile) Then
            If MsgBox("Overwrite existing " & txFile.Text & ".htm file?",
                      MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then
                txFile.Focus()
                txFile.SelectAll()
                Return False
            End If
        End If

        ' txColumns_Validating keeps this above 0. Example: 800 / 3 = 266.67, CInt gives 267, so
        ' lsize is 237 and each image is 217 pixels wide.
        rColumns = Val(txColumns.Text)
        lsize = CInt(rWidth / rColumns) - 30
        ' Each placeholder word in the template is replaced with the form's text; "&" is escaped
        ' first so the entities added after it are not escaped again.
        fullfile = Replace(txHTML.Text, "ReportTitle", txTitle.Text.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;"))
        fullfile = Replace(fullfile, "AutoRefreshTime", txTime.Text)
        fullfile = Replace(fullfile, "ContainerWidth", rWidth.ToString & "px")
        fullfile = Replace(fullfile, "thumbnailwidth", lsize.ToString & "px")
        fullfile = Replace(fullfile, "ReportDescription", txDescription.Text.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;"))
        fullfile = Replace(fullfile, "ReportHeader", txHeader.Text.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;"))

        For Each dr As DataGridViewRow In dgImages.Rows
            fImage = dr.Tag.ToString
            imgname = dr.Cells(0).Value
            imgCaption = dr.Cells(1).Value
            x += 1
            Dim ti As Size
            Try
                ti = GetImageSize(fImage)
                ' Height keeps the aspect ratio at the drawn width lsize - 20: a 1000×500 image at
                ' width 217 gets CInt(108.5) = 108.
                hsize = CInt(ti.Height * (lsize - 20) / ti.Width)
            Catch ex As Exception
                ' An image whose size can't be read is written with height "auto".
                hsize = 0
            End Try

            ' rootTarget begins with rootlink, so it is replaced first: a file in mFolder becomes
            ' "./name" and one in its parent "../name". Paths elsewhere stay absolute, with "/"
            ' separators.
            fImage = Replace(fImage, rootTarget, "./")
            fImage = Replace(fImage, rootlink, "../")
            fImage = Replace(fImage, "\", "/")
            tImg &= vbCrLf & "<div class=""thumbnail"">"
            tImg &= vbCrLf & "<a href=""" & fImage & """ title=""" & imgname & """>"
            tImg &= vbCrLf & "<img src=""" & fImage & """ width=""" & (lsize - 20).ToString &
                """ height=""" & IIf(hsize = 0, "auto", hsize.ToString) & """ alt="""" border=""0.5"">"
            tImg &= vbCrLf & "</a>"
            tImg &= vbCrLf & "<span class=""caption""><p>" & imgCaption & "</p></span>"
            tImg &= vbCrLf & "</div>"
            ' A row break follows every rColumns thumbnails: with 5 images and 2 columns, after
            ' the 2nd and 4th, plus the closing break below.
            If x = rColumns Then
                x = 0
                tImg &= vbCrLf & "<br class=""clearboth""/><br/>"
            End If
            tImg &= vbCrLf & vbCrLf
        Next

        tImg &= vbCrLf & "<br class=""clearboth""/><br/>"
        ' The whole list goes in place of this marker comment in the template.
        fullfile = Replace(fullfile, "<!-- ImageList -->", tImg)
        ' Write our page
        Try
            ' Append is False, so an existing page is replaced.
            My.Computer.FileSystem.WriteAllText(htmFile, fullfile, False)
        Catch ex As Exception
            Err.Clear()
            MsgBox("Error occurs when writing to file: " & vbCrLf & htmFile)
            Return False
        End Try
        ' Copy style sheet if does not exist yet?
        Dim tlink As String
        Dim ttarget As String
        Try
            ' The stylesheet is taken from the program's own folder.
            tlink = My.Application.Info.DirectoryPath & "\" & "StyleSheet.css"
            ttarget = mFolder & "\" & "StyleSheet.css"
            ' Skipped when the page folder is the program folder, where the file would be copied
            ' onto itself. AllDialogs lets the shell ask before overwriting. FileIO.FileSystem is
            ' called directly: Mono's My.Computer.FileSystem.CopyFile with a UIOption copies a folder.
            If tlink <> ttarget Then
                Microsoft.VisualBasic.FileIO.FileSystem.CopyFile(tlink, ttarget, Microsoft.VisualBasic.FileIO.UIOption.AllDialogs)
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox("Error occurs when copying: " & vbCrLf & tlink & vbCrLf & "to: " & vbCrLf & ttarget)
        End Try
        ' Reached even when the stylesheet copy failed.
        Return True
    End Function
    Private Sub cmdPath_Click(sender As Object, e As EventArgs) Handles cmdPath.Click
        Dim FolderBrowser1 As New Ookii.Dialogs.VistaFolderBrowserDialog

        ' Set the help text description for the FolderBrowserDialog.
        FolderBrowser1.UseDescriptionForTitle = True
        FolderBrowser1.Description = "Select folder"

        ' Expands variables such as %USERPROFILE% typed into the path box.
        If txPath.Text <> "" Then FolderBrowser1.SelectedPath = Environment.ExpandEnvironmentVariables(txPath.Text)
        Dim tdir As String

        ' The path box changes only when the user confirms a folder.
        If FolderBrowser1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            'this is partly to avoid last (lost?) focus issue
            tdir = FolderBrowser1.SelectedPath
            txPath.Text = tdir
        End If
    End Sub

    Private Sub cmdOpen_Click(sender As Object, e As EventArgs) Handles cmdOpen.Click
        Dim tDlg As New OpenFileDialog

        With tDlg
            .Filter = "Htm files|*.htm"
            .FilterIndex = 0
            .Title = "Select a FENROTOR FlexReport Summary htm file"
            .InitialDirectory = mFolder
            .RestoreDirectory = True
            .Multiselect = False

            ' Choosing Yes saves first and aborts the open if Save fails or the user declines the
            ' overwrite; No discards the edits; Cancel aborts.
            If mChanged Then
                Select Case MsgBox("Do you want to save changes?", MsgBoxStyle.YesNoCancel)
                    Case MsgBoxResult.Yes
                        mFolder = txPath.Text 'update the path variables before saving
                        If Not Save() Then Exit Sub 'there was an error saving
                    Case MsgBoxResult.Cancel
                        Exit Sub
                End Select
            End If
            If tDlg.ShowDialog() = DialogResult.OK Then
                Dim tFile As String = .FileName
                ' mFolder becomes the page's folder before parsing, so its relative image links
                ' resolve against it.
                mFolder = My.Computer.FileSystem.GetParentPath(tFile)
                Call InitVariables(tFile)
            End If
        End With

    End Sub

    Public Function GetImageSize(imagepath As String) As Size
        Dim mPicBox As New PictureBox
        mPicBox.Load(imagepath)
        ' With AutoSize the box takes the image's own size, but Mono leaves a box without a parent
        ' at its default size, so the image's size is returned. Load throws for a missing or
        ' unreadable file, and Save catches that.
        mPicBox.SizeMode = PictureBoxSizeMode.AutoSize
        GetImageSize = mPicBox.Image.Size
        ' Disposing the image and box releases the image file once its size is known.
        mPicBox.Image.Dispose()
        mPicBox.Dispose()
    End Function
End Class
