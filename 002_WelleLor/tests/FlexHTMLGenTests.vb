''' <summary>
''' Runs the page generator through its own Main and drives its open window from a timer, then
''' checks the .htm page it writes: image sizes, captions, escaped text, the style sheet, and the
''' path handed to xdg-open. Each test gets a fresh temp folder with a page subfolder, and SavedPage
''' builds the page that the save and reopen tests check. All window actions go inside RunProgram's
''' drive callback, because ExecuteAssembly blocks until the program exits through Exit. Dialogs and
''' message boxes are answered through ModalAnswers, whose Seen list holds the texts shown.
''' </summary>
Public Class FlexHTMLGenTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test has its own folder, and a file named
    ''' shown there can only come from that test.
    ''' </summary>
    Private ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "flexhtml-" & Guid.NewGuid().ToString("N"))).FullName
    Private ReadOnly PageFolder As String = Directory.CreateDirectory(Path.Combine(Folder, "page")).FullName

    ' Save shows the page through xdg-open: here a script on the PATH that notes what it was given.
    Public Sub New()
        ' The script writes its first argument to Folder/shown; echo adds a newline, which the
        ' check trims.
        File.WriteAllText(Path.Combine(Folder, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" > """ & Folder & "/shown""" & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(Folder, "xdg-open") & """").WaitForExit()
        ' Folder goes first on PATH so this script is found before any other xdg-open.
        Environment.SetEnvironmentVariable("PATH", Folder & ":" & Environment.GetEnvironmentVariable("PATH"))
    End Sub

    ' Starts the program from its own Main (so StyleSheet.css is looked for beside it), drives its
    ' window once it is open, then leaves through Exit.
    Private Sub RunProgram(drive As Action(Of WelleLor.FlexHTMLGen))
        ' drive runs inside the program's message loop, so its exception is kept here and rethrown
        ' after the program exits, with its original stack trace.
        Dim failure As Exception = Nothing
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   Dim f As WelleLor.FlexHTMLGen = Application.OpenForms.OfType(Of WelleLor.FlexHTMLGen).FirstOrDefault()
                                   ' The timer ticks every 100 ms until the window is visible,
                                   ' then stops, so drive runs only once.
                                   If f Is Nothing OrElse Not f.Visible Then Return
                                   t.Stop()
                                   Try
                                       drive(f)
                                   Catch ex As Exception
                                       failure = ex
                                   End Try
                                   ' Exit is clicked even after a failure, so the program ends and
                                   ' ExecuteAssembly returns.
                                   f.cmdCancel.Focus()
                                   f.cmdCancel.PerformClick()
                               End Sub
            t.Start()
            ' ExecuteAssembly runs Main on this thread and blocks until it returns; the timer
            ' ticks inside that program's message loop.
            AppDomain.CurrentDomain.ExecuteAssembly(GetType(WelleLor.FlexHTMLGen).Assembly.Location)
        End Using
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    Private Function DrawPng(name As String, width As Integer, height As Integer, color As Color) As String
        Dim file As String = Path.Combine(Folder, name)
        Using b As New Bitmap(width, height), g As Graphics = Graphics.FromImage(b)
            g.Clear(color)
            b.Save(file, Imaging.ImageFormat.Png)
        End Using
        Return file
    End Function

    ' A page made from the program's start: two images added through the dialog (one in the page's
    ' folder, one in the folder above), one caption edited, Save.
    Private Function SavedPage() As String
        ' a sits in the page folder and b one level above, giving src ./a.png and ../b.png; at 350
        ' wide, 200x100 becomes 350x175 and 100x100 becomes 350x350.
        Dim a As String = DrawPng("page/a.png", 200, 100, Color.Red), b As String = DrawPng("b.png", 100, 100, Color.Blue)
        RunProgram(Sub(f)
                       f.txPath.Text = PageFolder
                       f.txFile.Text = "usage"
                       f.txHeader.Text = "Week 1"
                       f.txDescription.Text = "Seats & <peaks>"
                       ' One dialog answer picks both files, adding row a, then row b; a caption
                       ' starts as the file name without its extension, so row 1 is renamed.
                       Using New ModalAnswers(ModalAnswers.ChooseFiles(a, b))
                           f.cmdAdd.PerformClick()
                       End Using
                       f.dgImages.Rows(1).Cells(1).Value = "Blue one"
                       f.cmdOK.PerformClick()
                   End Sub)
        Return File.ReadAllText(Path.Combine(PageFolder, "usage.htm"))
    End Function

    <Fact>
    Public Sub SaveWritesPageWithImagesAndStyleSheet()
        Dim page As String = SavedPage()
        Assert.Contains("src=""./a.png"" width=""350"" height=""175""", page)
        Assert.Contains("src=""../b.png"" width=""350"" height=""350""", page)
        Assert.Contains("<span class=""caption""><p>a</p></span>", page)
        Assert.Contains("<span class=""caption""><p>Blue one</p></span>", page)
        ' The description is HTML-escaped: & becomes &amp; and the angle brackets become &lt; and
        ' &gt;.
        Assert.Contains("<p class=""description"">Seats &amp; &lt;peaks&gt;</p>", page)
        Assert.True(File.Exists(Path.Combine(PageFolder, "StyleSheet.css")))
        ' xdg-open runs as its own process, so the test waits up to 5 s (50 × 100 ms) for it to
        ' write.
        For i As Integer = 1 To 50
            If Not File.Exists(Path.Combine(Folder, "shown")) OrElse File.ReadAllText(Path.Combine(Folder, "shown")) = "" Then Threading.Thread.Sleep(100)
        Next
        Assert.Equal(Path.Combine(PageFolder, "usage.htm"), File.ReadAllText(Path.Combine(Folder, "shown")).Trim())
    End Sub

    <Fact>
    Public Sub SaveThatCannotWriteThePageShowsNoPage()
        ' A folder named usage.htm makes writing the page fail.
        Directory.CreateDirectory(Path.Combine(PageFolder, "usage.htm"))
        RunProgram(Sub(f)
                       f.txPath.Text = PageFolder
                       f.txFile.Text = "usage"
                       Using answers As New ModalAnswers(ModalAnswers.Press(DialogResult.OK))
                           f.cmdOK.PerformClick()
                           Assert.StartsWith("Error occurs when writing to file:", answers.Seen.Single())
                       End Using
                   End Sub)
        For i As Integer = 1 To 30
            If Not File.Exists(Path.Combine(Folder, "shown")) Then Threading.Thread.Sleep(100)
        Next
        Assert.False(File.Exists(Path.Combine(Folder, "shown")))
    End Sub

    <Fact>
    Public Sub OpenReadsPageBackAndSavesItUnchanged()
        Dim page As String = SavedPage()
        RunProgram(Sub(f)
                       Using New ModalAnswers(ModalAnswers.ChooseFiles(Path.Combine(PageFolder, "usage.htm")))
                           f.cmdOpen.PerformClick()
                       End Using
                       ' Title, columns and time were never typed in SavedPage, yet the page gives
                       ' them back.
                       Assert.Equal({"usage", PageFolder, "FENROTOR FlexReport", "Week 1", "Seats & <peaks>", "2", "15"},
                                    {f.txFile.Text, f.txPath.Text, f.txTitle.Text, f.txHeader.Text, f.txDescription.Text, f.txColumns.Text, f.txTime.Text})
                       Assert.Equal({"a.png", "a", "b.png", "Blue one"}, f.dgImages.Rows.Cast(Of DataGridViewRow).SelectMany(Function(r) {CStr(r.Cells(0).Value), CStr(r.Cells(1).Value)}).ToArray())
                       f.cmdOK.PerformClick()
                   End Sub)
        ' Saving the reopened page without edits must reproduce the file exactly.
        Assert.Equal(page, File.ReadAllText(Path.Combine(PageFolder, "usage.htm")))
    End Sub

    <Fact>
    Public Sub OpenSavesUnsavedChangesIntoTheFolderShown()
        RunProgram(Sub(f)
                       f.txPath.Text = PageFolder
                       f.txFile.Text = "draft"
                       ' Yes saves the unsaved draft; the callback cancels the open dialog, and
                       ' the draft still lands in the folder typed in txPath.
                       Using New ModalAnswers(ModalAnswers.Press(DialogResult.Yes), Sub(d) d.DialogResult = DialogResult.Cancel)
                           f.cmdOpen.PerformClick()
                       End Using
                   End Sub)
        Assert.True(File.Exists(Path.Combine(PageFolder, "draft.htm")))
        Assert.True(File.Exists(Path.Combine(PageFolder, "StyleSheet.css")))
    End Sub

    <Fact>
    Public Sub ZeroImagesPerRowIsRefused()
        RunProgram(Sub(f)
                       ' txColumns gets focus first, so moving focus to OK leaves it and runs its
                       ' check; the refused value keeps focus there.
                       f.txColumns.Focus()
                       f.txColumns.Text = "0"
                       Using answers As New ModalAnswers(ModalAnswers.Press(DialogResult.OK))
                           f.cmdOK.Focus()
                           Assert.Equal({"Invalid number of images per rows."}, answers.Seen)
                       End Using
                       Assert.Same(f.txColumns, f.ActiveControl)
                   End Sub)
    End Sub
End Class
