<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives Form1 as Main starts it, with sample.rar (a.txt, docs/b.txt) and nested.rar (RAR 5
''' with a comment: sample.rar, note.txt), both made by shared/mkrar.py.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' Reaches Form1's private instance fields and methods, the protected OnFormClosing, and the
    ''' private fields of Mono's dialog forms.
    ''' </summary>
    Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own random folder, which
    ''' Dispose deletes.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly form As New Form1

    Public Sub New()
        Directory.CreateDirectory(dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
        ' Unpacking is Shared: drop the handlers the forms added, so that its cancel flag can't
        ' reach the next test's extraction.
        GetType(RARNET.UnRar.Decompressor).GetField("UnpackingEvent", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Nothing)
        Directory.Delete(dir, True)
    End Sub

    ' Shows the form as Main does, with the archive as its first argument (Nothing for none);
    ' returns the text of the message box it showed, if any.
    Private Function Start(ByVal archive As String) As String
        ' The field is set before Show, so the form already holds the archive when showing it
        ' loads the form.
        GetType(Form1).GetField("fileToOpen", Hidden).SetValue(form, archive)
        ' Show runs inside MessageOf, so an error box raised while opening is read and closed
        ' instead of blocking the test.
        Return MessageOf(AddressOf form.Show)
    End Function

    Private Function D() As RARNET.UnRar.Decompressor
        ' Reads the form's private decompressor, which stays Nothing after an open that failed.
        Return GetType(Form1).GetField("d", Hidden).GetValue(form)
    End Function

    Private Function Names() As String()
        Return form.lv.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray()
    End Function

    ' Runs open; while it waits on a modal form, answer is offered each open form until it
    ' returns True.
    Private Shared Sub Answer(ByVal open As Action, ByVal answer As Func(Of Form, Boolean))
        ' A Windows Forms timer ticks on the UI thread, so its handler still runs inside the modal
        ' loop that open enters, polling every 50 ms.
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick, Sub()
                                       ' The open forms are copied first because answer may close
                                       ' one, which would change Application.OpenForms during the
                                       ' loop.
                                       For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                           ' A form that answer declines is offered again on the
                                           ' next tick, and the first one it accepts stops the
                                           ' timer.
                                           If answer(f) Then timer.Stop() : Exit For
                                       Next
                                   End Sub
            timer.Start()
            ' If open shows nothing modal it simply returns, and the Using disposes the timer.
            open()
        End Using
    End Sub

    ' Answers Mono's folder dialog (a DialogForm whose owner is the dialog) with path and OK.
    Private Shared Function Choose(ByVal f As Form, ByVal path As String) As Boolean
        ' A form with no private field named owner is not the folder dialog, so it is declined and
        ' retried later.
        Dim owner As FieldInfo = f.GetType().GetField("owner", Hidden)
        If owner Is Nothing Then Return False
        ' The path is set on the owning FolderBrowserDialog before OK is pressed, so it becomes
        ' the dialog's result.
        CType(owner.GetValue(f), FolderBrowserDialog).SelectedPath = path
        ' Pressing OK closes the dialog and ends the modal loop that open is waiting in.
        f.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
        Return True
    End Function

    ' The text of the message box that open shows, closed at once; Nothing when none is shown.
    Private Shared Function MessageOf(ByVal open As Action) As String
        Dim text As String = Nothing
        Answer(open, Function(f)
                         ' Only Mono's message box form has msgbox_text, so any other form is
                         ' passed over.
                         Dim field As FieldInfo = f.GetType().GetField("msgbox_text", Hidden)
                         If field Is Nothing Then Return False
                         text = field.GetValue(f)
                         ' Closing the box lets the call that showed it return, so the code under
                         ' test carries on.
                         f.Close()
                         Return True
                     End Function)
        ' Stays Nothing when no box appeared, which the tests use to assert that no error was
        ' shown.
        Return text
    End Function

    <Fact>
    Public Sub StartWithoutArchiveLeavesExtractionDisabled()
        Start(Nothing)
        Assert.EndsWith(" " & GetType(Form1).Assembly.GetName().Version.ToString(), form.Text)
        ' Or joins the three states, so a single False means every button is disabled.
        Assert.False(form.btnUnpack.Enabled Or form.btnUnpackAll.Enabled Or form.btnCancel.Enabled)
        Assert.Empty(form.lv.Items)
    End Sub

    <Fact>
    Public Sub StartWithArchiveListsEachEntry()
        Start("sample.rar")
        ' Entries are listed by their archive key, with the folder and the forward slash kept.
        Assert.Equal({"a.txt", "docs/b.txt"}, Names())
        ' The second count is even, so it survives the MS-DOS encoding, which stores Second \ 2 =
        ' 14 and gives back 28.
        Dim stamp As New DateTime(2024, 5, 17, 13, 18, 28)
        Dim row As ListViewItem = form.lv.Items(1)
        ' docs/b.txt holds "hello", which is 5 bytes.
        Assert.Equal("5 B", row.SubItems(1).Text)
        ' The expected text is built from the current culture's short formats, so the check holds
        ' in any locale.
        Assert.Equal(stamp.ToShortDateString() & " " & stamp.ToShortTimeString(), row.SubItems(2).Text)
        Assert.Equal("sample.rar", form.mainPanel.Text)
        ' The panel named datepanel is expected to show the archive's length in bytes.
        Assert.Equal(New FileInfo("sample.rar").Length & " B", form.datepanel.Text)
        Assert.True(form.btnUnpack.Enabled And form.btnUnpackAll.Enabled And form.btnCancel.Enabled)
    End Sub

    <Fact>
    Public Sub OpenShowsTheErrorOfAFileThatIsNotRar()
        Dim notRar As String = Path.Combine(dir, "text.rar")
        File.WriteAllText(notRar, "plain text")
        ' Only the presence of error text is checked, not its wording.
        Assert.NotEmpty(Start(notRar))
        Assert.Empty(form.lv.Items)
        Assert.Null(D())
    End Sub

    <Fact>
    Public Sub ExtractWritesOneEntryToTheChosenFile()
        Start("sample.rar")
        Dim target As String = Path.Combine(dir, "chosen.txt")
        ' Given a file path, UnPack writes the entry whose key matches to exactly that path and
        ' ignores the entry's folder.
        D().UnPack(form.lv.Items(1).Text, target)
        Assert.Equal("hello", File.ReadAllText(target))
    End Sub

    <Fact>
    Public Sub ExtractWritesSeveralEntriesUnderTheFolder()
        Start("sample.rar")
        ' Given a folder, each key is combined with it, so docs/b.txt lands in a docs subfolder
        ' that Extract creates first.
        D().UnPack(Names(), dir)
        Assert.Equal("alpha", File.ReadAllText(Path.Combine(dir, "a.txt")))
        Assert.Equal("hello", File.ReadAllText(Path.Combine(dir, "docs", "b.txt")))
    End Sub

    <Fact>
    Public Sub ExtractAllWritesEveryEntryWithItsFoldersWhileTheFormIsLocked()
        Start("sample.rar")
        ' EventInProgress lets other clicks run during the extraction: Open, Extract All, the list
        ' and the menu must be disabled, and closing the window refused.
        Dim usable As Boolean = False
        Dim closing As New FormClosingEventArgs(CloseReason.UserClosing, False)
        ' Unpacking fires after each chunk is written, so these checks run during the extraction;
        ' any enabled control sets usable for good.
        AddHandler RARNET.UnRar.Decompressor.Unpacking, Sub()
                                                             usable = usable Or form.btnOpen.Enabled Or form.btnUnpackAll.Enabled Or form.lv.Enabled Or form.MainMenu.Enabled
                                                             ' OnFormClosing is protected, so it is invoked by
                                                             ' reflection to act as a user closing the window
                                                             ' mid-extraction.
                                                             GetType(Form).GetMethod("OnFormClosing", Hidden).Invoke(form, {closing})
                                                         End Sub
        ' The button's folder dialog is answered with the test folder, and PerformClick returns
        ' only when the extraction is over.
        Answer(AddressOf form.btnUnpackAll.PerformClick, Function(f) Choose(f, dir))
        Assert.False(usable)
        Assert.True(closing.Cancel)
        Assert.True(form.btnOpen.Enabled And form.btnUnpackAll.Enabled And form.lv.Enabled And form.MainMenu.Enabled)
        Assert.Equal("hello", File.ReadAllText(Path.Combine(dir, "docs", "b.txt")))
        Assert.True(File.Exists(Path.Combine(dir, "a.txt")))
    End Sub

    <Fact>
    Public Sub CancelledDialogWritesNothing()
        Start("sample.rar")
        ' Files written to an empty destination would appear under relative paths in the current
        ' directory, so its listing is compared.
        Dim before As String() = Directory.GetFileSystemEntries(".")
        ' An empty destination, as a cancelled dialog yields, makes each UnPack form return before
        ' the archive is opened.
        D().UnPack("a.txt", String.Empty)
        D().UnPack(Names(), String.Empty)
        D().UnPackAll(String.Empty)
        Assert.Equal(before, Directory.GetFileSystemEntries("."))
    End Sub

    <Fact>
    Public Sub CancelStopsTheExtraction()
        Start("sample.rar")
        ' The cancel is set before extraction starts, so Write stops after a.txt's first chunk and
        ' Extract exits before docs/b.txt.
        form.btnCancel.PerformClick()
        D().UnPackAll(dir)
        Assert.False(File.Exists(Path.Combine(dir, "docs", "b.txt")))
    End Sub

    <Fact>
    Public Sub ProgressPanelShowsThePercentWritten()
        Start("sample.rar")
        ' "alpha" is 5 bytes and fits in one 64 KB chunk, so the only Unpacking call reports 5 of
        ' 5, which is 100.00%.
        D().UnPack("a.txt", Path.Combine(dir, "a.txt"))
        Assert.Equal("100.00%", form.progressPanel.Text)
    End Sub

    <Fact>
    Public Sub CommentShowsTheArchiveCommentOnlyWhenOneIsOpen()
        Start(Nothing)
        ' With no archive open, the button shows no box at all.
        Assert.Null(MessageOf(AddressOf form.btnComment.PerformClick))
        ' The private OpenFile is invoked directly to open an archive after the form has started.
        GetType(Form1).GetMethod("OpenFile", Hidden).Invoke(form, {"nested.rar"})
        Assert.Equal("Comment: Made for testing", MessageOf(AddressOf form.btnComment.PerformClick))
    End Sub

    <Fact>
    Public Sub DraggedArchiveIsExtractedAndDroppedBackOpensIt()
        Start("nested.rar")
        Dim tmps As String() = {Path.Combine(dir, "sample.rar")}
        ' Built as lv_ItemDrag builds it; the drop target reads the files when it is dropped.
        Dim dragObject As New ShellDataObject(D(), {"sample.rar"}, tmps)
        dragObject.SetData(DataFormats.FileDrop, tmps)
        ' Nothing reaches the disk until a drop target reads FileDrop.
        Assert.False(File.Exists(tmps(0)))
        Dim drop As New DragEventArgs(dragObject, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)
        ' The drop reads FileDrop, which extracts sample.rar from nested.rar before the form opens
        ' it; Null means no error box was shown.
        Assert.Null(MessageOf(Sub() GetType(Form1).GetMethod("lv_DragDrop", Hidden).Invoke(form, {form.lv, drop})))
        Assert.Equal({"a.txt", "docs/b.txt"}, Names())
        ' The panel then shows the full temp path of the archive just opened.
        Assert.Equal(tmps(0), form.mainPanel.Text)
    End Sub

    <Fact>
    Public Sub AboutShowsProductAndVersionAndOKClosesIt()
        Start(Nothing)
        Dim shown As String = Nothing
        ' The About box is modal, so PerformClick returns only once the answer presses OK.
        Answer(Sub() form.AboutToolStripMenuItem.PerformClick(),
               Function(f)
                   Dim about As AboutBox1 = TryCast(f, AboutBox1)
                   ' The box can be found before it is shown; waiting for Visible ensures Load has
                   ' filled the labels.
                   If about Is Nothing OrElse Not about.Visible Then Return False
                   shown = about.LabelProductName.Text & " " & about.LabelVersion.Text
                   about.OKButton.PerformClick()
                   Return True
               End Function)
        Assert.Equal("TestRAR Version " & GetType(Form1).Assembly.GetName().Version.ToString(), shown)
    End Sub

    <Fact>
    Public Sub HelpFindsTheFileBesideTheProgramFromAnotherFolder()
        Start(Nothing)
        Dim home As String = Environment.CurrentDirectory
        ' Moving away from the program's folder makes a help path resolved against the current
        ' directory fail.
        Environment.CurrentDirectory = dir
        Try
            ' Mono hands no document to a viewer ("Access denied"), but a missing file is error 2.
            Dim ex As Exception = Record.Exception(AddressOf form.HelpToolStripMenuItem1.PerformClick)
            ' Only Win32 error 2, file not found, fails the test; any other outcome, including no
            ' exception, passes.
            Assert.False(TypeOf ex Is ComponentModel.Win32Exception AndAlso CType(ex, ComponentModel.Win32Exception).NativeErrorCode = 2, ex?.Message)
        Finally
            ' This is restored in Finally because the other tests open sample.rar by a relative
            ' path.
            Environment.CurrentDirectory = home
        End Try
    End Sub

    <Fact>
    Public Sub ExitClosesTheForm()
        Start(Nothing)
        form.ExitToolStripMenuItem.PerformClick()
        ' Exit must close the shown form, which disposes it, rather than just hide it.
        Assert.True(form.IsDisposed)
    End Sub

End Class
