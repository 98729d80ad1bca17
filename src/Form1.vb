' A Windows Forms front end that lists the entries of a RAR archive and extracts them with the
' RARNET Decompressor. OpenFile loads an archive into the field d and fills the list view. The
' unpack buttons, the context menu and dragging rows out of the list all extract through that same
' d. Progress arrives through the Shared Decompressor.Unpacking event in EventInProgress, which
' updates the status bar, pumps messages and turns the cancel flag set by btnCancel into a Cancel
' disposition. SetBusy locks the rest of the UI while an extraction runs, and FormClosing refuses
' to close the window until it ends.
Imports System.IO
Imports RARNET
Imports RARNET.UnRar
Imports System.Globalization
Imports System.ComponentModel

Public Class Form1

    ''' <summary>
    ''' Stays Nothing until an archive opens successfully, and is reset to Nothing when an open
    ''' fails. btnComment checks for that; the unpack paths instead rely on their buttons being
    ''' disabled.
    ''' </summary>
    Dim d As Decompressor
    ''' <summary>
    ''' Set by btnCancel, read by EventInProgress, and cleared at the start of every extraction so a
    ''' stale Cancel does not abort the next one.
    ''' </summary>
    Dim cancel As Boolean = False

    ''' <summary>
    ''' Filled by Main before the form loads, and opened from Form1_Load.
    ''' </summary>
    Dim fileToOpen As String = Nothing

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public Shared Sub Main()
        Dim app As New Form1
        ' Element 0 is the program path, so cmd(1) is the first user argument; any further
        ' arguments are ignored.
        Dim cmd() As String = Environment.GetCommandLineArgs
        If cmd.Length > 1 Then app.fileToOpen = cmd(1)
        Application.Run(app)
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = Application.ProductName & " " & My.Application.Info.Version.ToString()

        OnInProgress = New DelegateInProgress(AddressOf EventInProgress)
        OnUnpacked = New DelegateUnpacked(AddressOf EventUnpacked)

        ' Disable buttons until we open a RAR archive
        btnUnpack.Enabled = False
        btnUnpackAll.Enabled = False
        btnCancel.Enabled = False

        ' Initialize listview
        lv.View = View.Details
        lv.GridLines = True
        lv.Columns.Add("File name", 400, HorizontalAlignment.Left)
        lv.Columns.Add("Size", 100, HorizontalAlignment.Right)
        lv.Columns.Add("Date", 150, HorizontalAlignment.Center)

        ' Initialize status bar
        mainPanel.Text = ""
        ' OpenFile replaces this date with the archive size.
        datepanel.Text = Now.ToShortDateString

        ' Opening here rather than in Main means the list view columns already exist when OpenFile
        ' adds rows.
        If Not fileToOpen Is Nothing Then OpenFile(fileToOpen)
    End Sub

    Private Sub OpenFile(ByVal szFile As String)
        Me.Cursor = Cursors.WaitCursor
        ' Cleared before the Try, so a failed open leaves an empty list rather than the previous
        ' archive's entries.
        lv.Items.Clear()
        Try
            ' Open RAR file
            d = New Decompressor(szFile)

            ' Setup event handlers
            AddHandler d.OnUnpack, New Decompressor.OnUnpackEventHandler(AddressOf EventUnpacked)
            ' Unpacking is Shared, so this subscription isn't tied to d: the one from an earlier
            ' OpenFile is removed first.
            RemoveHandler Decompressor.Unpacking, New Decompressor.UnpackingEventHandler(AddressOf EventInProgress)
            AddHandler Decompressor.Unpacking, New Decompressor.UnpackingEventHandler(AddressOf EventInProgress)

            ' Get information about RAR archive
            Dim r As Decompressor.RAREntry
            Dim lvi As ListViewItem
            For Each r In d.RARFiles
                lvi = New ListViewItem(r.FileName)
                lvi.SubItems.Add(FormatFileSize(r.UnpSize))
                ' Each entry's FileTime is a DOS-packed stamp, decoded by FromMSDOSTime.
                Dim dtm As DateTime = FromMSDOSTime(r.FileTime)
                lvi.SubItems.Add(dtm.ToString(CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern) & " " & _
                                 dtm.ToString(CultureInfo.CurrentCulture.DateTimeFormat.ShortTimePattern))
                lv.Items.Add(lvi)
            Next
            ' Reached only after every entry is listed; any exception jumps to the Catch, which
            ' disables these buttons again.
            btnUnpack.Enabled = True
            btnUnpackAll.Enabled = True
            btnCancel.Enabled = True
            mainPanel.Text = szFile
            datepanel.Text = FormatFileSize(d.TotalArchiveSize)
        Catch ex As Exception
            MsgBox(ex.Message)
            ' The previous archive was already replaced by the failed New, so no archive is left
            ' open.
            d = Nothing
            lv.Items.Clear()
            btnUnpack.Enabled = False
            btnUnpackAll.Enabled = False
            btnCancel.Enabled = False
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click, OpenRARToolStripMenuItem.Click
        Dim szFile As String = GetFile()
        ' A cancelled dialog yields String.Empty, so the current archive stays loaded.
        If szFile <> String.Empty Then OpenFile(szFile)
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub btnComment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnComment.Click
        If d Is Nothing Then Exit Sub
        MsgBox("Comment: " & d.RARHeader.CmtBuf)
    End Sub

    Private Sub btnUnpack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUnpack.Click
        ' Reset first so a Cancel pressed during an earlier extraction does not stop this one at
        ' its first progress report.
        cancel = False
        SetBusy(True)
        Me.Cursor = Cursors.WaitCursor
        mainPanel.Text = "Working..."
        Try
            Select Case lv.SelectedItems.Count
                ' With no selection nothing is extracted, but the Finally still reports Done.
                Case 0
                    Me.Cursor = Cursors.Default
                    MsgBox("Please, select at least one file to unpack.")
                Case 1
                    ' Unpack single file from archive
                    d.UnPack(lv.SelectedItems.Item(0).Text, GetPathFile(lv.SelectedItems.Item(0).Text))
                ' For several entries one folder is chosen for all of them, instead of a save
                ' dialog per entry.
                Case Else
                    ' Unpack selected files
                    Dim szFiles(0 To lv.SelectedItems.Count - 1) As String
                    Dim i As Integer
                    For i = 0 To lv.SelectedItems.Count - 1
                        szFiles(i) = lv.SelectedItems.Item(i).Text
                    Next
                    d.UnPack(szFiles, GetPathFolder())
            End Select
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            ' Finally runs on every path, including no selection and errors, so the status always
            ' ends as Done and SetBusy(False) always restores the UI.
            mainPanel.Text = "Done"
            Me.Cursor = Cursors.Default
            SetBusy(False)
        End Try
    End Sub

    Private Sub btnUnpackAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUnpackAll.Click
        cancel = False
        SetBusy(True)
        Me.Cursor = Cursors.WaitCursor
        mainPanel.Text = "Working..."
        Try
            ' Unpack whole archive
            d.UnPackAll(GetPathFolder())
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            mainPanel.Text = "Done"
            Me.Cursor = Cursors.Default
            SetBusy(False)
        End Try
    End Sub

    Private Function GetFile() As String
        Dim openDlg As New OpenFileDialog()
        openDlg.Title = "Unpack RAR Archive"
        openDlg.CheckFileExists = True
        openDlg.DefaultExt = "RAR"
        openDlg.Filter = "RAR files (*.rar)|*.rar|All files (*.*)|*.*"
        openDlg.RestoreDirectory = True
        If openDlg.ShowDialog() = DialogResult.OK Then
            Return openDlg.FileName
        Else
            Return String.Empty
        End If
    End Function

    Private Function GetPathFile(ByVal fileName As String) As String
        Dim saveDlg As New SaveFileDialog()
        saveDlg.Title = "Unpack RAR File"
        saveDlg.FileName = fileName
        If saveDlg.ShowDialog() = DialogResult.OK Then
            Return saveDlg.FileName
        Else
            Return String.Empty
        End If
    End Function

    Private Function GetPathFolder() As String
        Dim browseDlg As New FolderBrowserDialog()
        browseDlg.Description = "Unpack RAR Archive"
        browseDlg.ShowNewFolderButton = True
        If browseDlg.ShowDialog() = DialogResult.OK Then
            Return browseDlg.SelectedPath
        Else
            Return String.Empty
        End If
    End Function

    Public Delegate Sub DelegateUnpacked(ByVal r As Decompressor.RAREntry)
    Public OnUnpacked As DelegateUnpacked
    Public Sub EventUnpacked(ByVal r As Decompressor.RAREntry)

    End Sub

    Public Delegate Sub DelegateInProgress(ByVal TotalFileSize As Long, ByVal CurrentFileSize As Long, ByRef bDisposition As Decompressor.RarDisposition)
    Public OnInProgress As DelegateInProgress
    ''' <summary>
    ''' Runs for each progress report from the Unpacking event subscribed in OpenFile.
    ''' </summary>
    Public Sub EventInProgress(ByVal TotalFileSize As Long, ByVal CurrentFileSize As Long, ByRef bDisposition As Decompressor.RarDisposition)
        ' A zero total returns at once, which avoids a division by zero in ShowProgress but also
        ' skips the cancel check and the message pump.
        If TotalFileSize = 0 Then Exit Sub
        ShowProgress(TotalFileSize, CurrentFileSize)

        ' Cancel unpacking?
        If cancel Then
            ' Setting the disposition to Cancel is how this handler reports a cancel back to the
            ' decompressor.
            bDisposition = Decompressor.RarDisposition.Cancel
        End If

        ' Pumping messages here is what lets a Cancel click be handled between progress reports
        ' while the extraction runs inside a click handler.
        Application.DoEvents()
    End Sub

    Private Sub ShowProgress(ByVal TotalFileSize As Long, ByVal CurrentFileSize As Long)
        ' The ratio is a Double, and the named format multiplies it by 100 with two decimals: 512
        ' of 2048 gives 0.25, shown as 25.00%.
        progressPanel.Text = Format(CurrentFileSize / TotalFileSize, "percent")
    End Sub

    ' EventInProgress pumps messages, so while an extraction runs only Cancel and Comment stay
    ' usable, and the window can't be closed.
    Private Sub SetBusy(ByVal busy As Boolean)
        ' btnCancel and btnComment are left alone, so they stay usable during an extraction.
        btnOpen.Enabled = Not busy
        btnUnpack.Enabled = Not busy
        btnUnpackAll.Enabled = Not busy
        lv.Enabled = Not busy
        MainMenu.Enabled = Not busy
    End Sub

    Private Sub Form1_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' btnOpen is disabled only while an extraction runs.
        e.Cancel = Not btnOpen.Enabled
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Takes effect only at the next progress report that has a nonzero total.
        cancel = True
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Close()
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        AboutBox1.Icon = Me.Icon
        AboutBox1.ShowDialog()
    End Sub

    ''' <summary>
    ''' Unpacks a DOS-style timestamp: date in the high 16 bits, time in the low 16. For example, a
    ''' time word of &amp;H6A4E gives hour 13, minute 18 and seconds field 14, which is 13:18:28. A
    ''' stamp with no valid date (a zero month or day, for one) gives 1980-01-01.
    ''' </summary>
    Private Function FromMSDOSTime(ByVal dosTime As UInt32) As DateTime
        Dim msDay As Integer = 0
        Dim msMonth As Integer = 0
        Dim msYear As Integer = 0
        Dim msHour As Integer = 0
        Dim msMinute As Integer = 0
        Dim msSecond As Integer = 0
        ' The trailing & makes the mask a Long, so the masked value is non-negative and its
        ' shifted result, at most 65535, fits UInt16.
        Dim msDate As UInt16 = CType((dosTime And &HFFFF0000&) >> 16, UInt16)
        Dim msTime As UInt16 = CType(dosTime And &HFFFF&, UInt16)

        ' The 7-bit year field covers 1980 through 2107. The 4-bit month (0 to 15) and 5-bit day
        ' are not range-checked here; DateTime rejects bad ones.
        msYear = 1980 + ((msDate And &HFE00) >> 9)
        msMonth = (msDate And &H1E0) >> 5
        msDay = msDate And &H1F

        msHour = (msTime And &HF800) >> 11
        msMinute = (msTime And &H7E0) >> 5
        ' Seconds are stored halved, so doubling gives 0 to 62. Values of 60 and up, like hours of
        ' 24 to 31, make DateTime throw and fall back to 1980-01-01.
        msSecond = (msTime And &H1F) << 1

        Try
            Return New DateTime(msYear, msMonth, msDay, msHour, msMinute, msSecond)
        Catch ex As ArgumentOutOfRangeException
            Return New DateTime(1980, 1, 1)
        End Try
    End Function

    ''' <summary>
    ''' Each step divides by 1024 and rounds to a whole number, so the 0.## pattern never shows
    ''' decimals. For example, 1,500,000 gives 1465, then 1.43, which rounds to 1, shown as "1 MB".
    ''' Sizes stop at GB, so 5120 GB is not turned into TB.
    ''' </summary>
    Private Function FormatFileSize(ByVal len As Long) As String
        Dim index As Integer = 0
        Dim units As String() = {"B", "KB", "MB", "GB"}

        While (len >= 1024 AndAlso (index + 1) < units.Length)
            index += 1
            len = CType(Math.Round(len / 1024), Long)
        End While

        Return String.Format("{0:0.##} {1}", len, units(index))
    End Function

    Private Sub lv_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lv.DragDrop
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            Dim items() As String = e.Data.GetData(DataFormats.FileDrop)
            ' Only the first dropped path is opened; Exit Sub leaves the loop after it.
            For Each item As String In items
                Dim fi = New FileInfo(item)
                OpenFile(fi.FullName)
                Exit Sub
            Next
        End If
    End Sub

    Private Sub lv_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lv.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop, False) Then
            e.Effect = DragDropEffects.All
        End If
    End Sub

    Private Sub lv_EnabledChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lv.EnabledChanged

    End Sub

    Private Sub lv_ItemDrag(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles lv.ItemDrag
        ' The drop extracts through EventInProgress, so an earlier Cancel must not stop it.
        cancel = False
        ' Both arrays line up by index: an archive entry name and its temp-folder target.
        Dim szFiles(0 To lv.SelectedItems.Count - 1) As String
        Dim szTmps(0 To lv.SelectedItems.Count - 1) As String

        ' Build lists of files and temp names
        For i As Integer = 0 To lv.SelectedItems.Count - 1
            szFiles(i) = lv.SelectedItems.Item(i).SubItems(0).Text
            szTmps(i) = GetTempTarget(lv.SelectedItems.Item(i).SubItems(0).Text)
            ' If any entry would land outside the temp folder, the whole drag is abandoned before
            ' a data object is created.
            If szTmps(i) Is Nothing Then Exit Sub
        Next

        ' Create & setup drag object
        Dim dragObject As ShellDataObject = New ShellDataObject(d, szFiles, szTmps)
        ' The shell sees only the temp paths, not the archive entry names.
        dragObject.SetData(DataFormats.FileDrop, szTmps)
        dragObject.SetData("Preferred DropEffect", DragDropEffects.Copy)
        dragObject.SetData("InShellDragLoop", 1)
        ' Initiate drag & drop
        lv.DoDragDrop(dragObject, DragDropEffects.Copy)
        dragObject = Nothing

    End Sub

    Private Function GetTempTarget(ByVal entryName As String) As String
        Dim baseDir As String = Path.GetFullPath(Path.GetTempPath)
        ' The trailing separator keeps the prefix check below from also accepting a sibling folder
        ' whose name starts the same way.
        If Not baseDir.EndsWith(Path.DirectorySeparatorChar.ToString()) Then baseDir &= Path.DirectorySeparatorChar
        Dim target As String = Path.GetFullPath(Path.Combine(baseDir, entryName))
        ' GetFullPath resolves "..", so "a\b.txt" maps inside the temp folder and is returned,
        ' while "..\x" resolves above it and is rejected. The length test also rejects names that
        ' resolve to the temp folder itself, such as "" or ".".
        If target.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase) AndAlso target.Length > baseDir.Length Then Return target
        Return Nothing
    End Function

    Private Sub menuFiles_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles menuFiles.Opening
        ' Extract To is enabled only when at least one row is selected, matching the case in
        ' btnUnpack_Click that needs a selection.
        mnictxExtractTo.Enabled = (lv.SelectedItems.Count > 0)
    End Sub

    Private Sub mnictxExtractTo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnictxExtractTo.Click
        ' Reuses the button handler, so the same dialogs, busy state and cancel reset apply.
        btnUnpack_Click(sender, e)
    End Sub

    Private Sub HelpToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpToolStripMenuItem1.Click
        Dim p As New System.Diagnostics.Process
        ' The help file stands beside the program, whatever the working directory; the "open" verb
        ' uses the shell's file association.
        Dim st As New ProcessStartInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FreeRARX.chm"))
        st.Verb = "open"
        p.StartInfo = st
        p.Start()

    End Sub
End Class
