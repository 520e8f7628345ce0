' Settings dialog for the upload. It loads the shared g_UploadOptions object into three tabs of
' controls and lets the user edit them. It writes them back, then calls SaveSettings, only after
' every check in cmdOK_Click passes. The database tab lists ODBC data sources read straight from
' ODBC32.DLL by GetDSNsAndDrivers, which runs at load and again when the ODBC administrator
' started from ButtonODBC exits. The file tab pairs each checkbox with a path box and browse
' button that it enables, and the display tab splits the option columns between two lists by their
' Visible flag, which CopyDisplayColumns maps back when OK is pressed.
Option Explicit On
Imports System
Imports System.IO
Imports Microsoft.Win32
Imports System.Security.Principal
Imports System.Runtime.InteropServices
Imports System.Diagnostics
Imports SRUpload


Friend Class frmODBCLogon
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' ODBC API codes: SQL_SUCCESS is the return value of a successful call, and SQL_FETCH_NEXT
    ''' asks SQLDataSources for the entry after the last one it returned, starting from the first on
    ''' a fresh environment.
    ''' </summary>
    Const SQL_SUCCESS As Integer = 0
    Const SQL_FETCH_NEXT As Integer = 1
    ''' <summary>
    ''' Set to True by either move button when a column changes lists; nothing in this form resets
    ''' it, so it stays True even if the column is moved back.
    ''' </summary>
    Private m_ModifiedDisplay As Boolean
    Private m_IsCultureChanged As Boolean
    Private m_Process As System.Diagnostics.Process

    ''' <summary>
    ''' The Declare names no Ansi or Unicode keyword, so VB marshals the String buffers as ANSI; the
    ''' caller passes strings already padded to at least the stated maximum lengths, and the lengths
    ''' actually written come back through pcbDSN and pcbDescription.
    ''' </summary>
    Private Declare Function SQLDataSources Lib "ODBC32.DLL" (ByVal henv As IntPtr, ByVal fDirection As Short, ByVal szDSN As String, ByVal cbDSNMax As Short, _
                                                                                    ByRef pcbDSN As Short, ByVal szDescription As String, ByVal cbDescriptionMax As Short, _
                                                                                    ByRef pcbDescription As Short) As Short

    ''' <summary>
    ''' Fills env with an ODBC environment handle; GetDSNsAndDrivers treats a return of -1 as
    ''' failure and then lists nothing beyond the (None) entry.
    ''' </summary>
    Private Declare Function SQLAllocEnv Lib "ODBC32.DLL" (ByRef env As IntPtr) As Short

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Runs after InitializeComponent because it writes resource text into controls that method
        ' creates.
        AssignCurrentCulture()
    End Sub

    ''' <summary>
    ''' To display or not to display the tab of columns for report selection.
    ''' </summary>
    Public ReadOnly Property ModifiedDisplay() As Boolean
        Get
            Return m_ModifiedDisplay
        End Get
    End Property

    Public ReadOnly Property IsCultureChanged() As Boolean
        Get
            Return m_IsCultureChanged
        End Get
    End Property

    ''' <summary>
    ''' These match the order of tab pages in SSTab1. The code selects tabs by these names.
    ''' </summary>
    Const INDEX_DBS_SETTING As Short = 0
    Const INDEX_FILE_MANAGEMENT As Short = 1
    Const INDEX_DISPLAY_SETTING As Short = 2

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        ' On Error Resume Next lets loading go on past any failing step, for example a saved index
        ' out of range for cboNotes, leaving that control as it was.
        On Error Resume Next
        Dim iLoop As Integer

        SSTab1.SelectedIndex = INDEX_DBS_SETTING
        txtUID.Text = g_UploadOptions.UserName
        txtPWD.Text = g_UploadOptions.Password

        If g_UploadOptions.SIMSSetting = UploadOptions.DBSSIMSUpload.DBSUploadSIMS Then chkSIMS.Checked = True
        If g_UploadOptions.SMUSetting = UploadOptions.DBSSMUUpload.DBSUploadSMU Then chkSMU.Checked = True


        cboNotes.Items.Add(My.Resources.frmODBCLogon_cboNotes_Both)
        cboNotes.Items.Add(My.Resources.frmODBCLogon_cboNotes_External)
        cboNotes.Items.Add(My.Resources.frmODBCLogon_cboNotes_Internal)

        cboApply.Items.Add(My.Resources.frmODBCLogon_cboApply_WorkOrder)
        cboApply.Items.Add(My.Resources.frmODBCLogon_cboApply_Segment)

        ' Any nonzero NotesSetting counts as True here; zero means notes upload is off.
        If g_UploadOptions.NotesSetting Then
            chkBackground.Checked = True
            cboNotes.Enabled = True
            cboApply.Enabled = True
            ' Both settings are 1-based in the order the items were added just above, while
            ' SelectedIndex is 0-based, so a stored 2 selects the second item at index 1.
            cboNotes.SelectedIndex = g_UploadOptions.NotesSetting - 1
            cboApply.SelectedIndex = g_UploadOptions.NotesLocation - 1
        Else
            chkBackground.Checked = False
            cboNotes.Enabled = False
            cboApply.Enabled = False
        End If

        If g_UploadOptions.LaborSetting Then chkLabor.Checked = True
        chkMiscellaneous.Checked = g_UploadOptions.MiscellaneousUpload
        chkMileage.Checked = g_UploadOptions.MileageUpload

        ' The list must be filled before the saved DSN is looked up; GetDSNsAndDrivers also
        ' selects (None), which stays selected when the saved name is no longer registered.
        Call GetDSNsAndDrivers()

        If g_UploadOptions.DSN <> String.Empty Then
            ' FindStringExact matches the whole text without regard to case and returns -1 when no
            ' entry matches.
            iLoop = cboDSNList.FindStringExact(g_UploadOptions.DSN)
            If iLoop <> -1 Then cboDSNList.SelectedIndex = iLoop
        End If

        ' Only one field gets focus: the DSN list if nothing is chosen, otherwise the first empty
        ' credential box.
        If cboDSNList.Text = "(none)" Then
            cboDSNList.Focus()
        ElseIf txtUID.Text = String.Empty Then
            txtUID.Focus()
        ElseIf txtPWD.Text = String.Empty Then
            txtPWD.Focus()
        End If

        ' Each enabled state is set here as well as in the CheckedChanged handler, because
        ' assigning Checked raises CheckedChanged only when the value actually changes.
        If g_UploadOptions.MoveServiceReport = True Then
            chkMoveFile.Checked = True
            cmdSearch.Enabled = True
            txtLocation.Enabled = True
        Else
            chkMoveFile.Checked = False
            cmdSearch.Enabled = False
            txtLocation.Enabled = False
        End If
        txtLocation.Text = g_UploadOptions.MoveServiceReportLocation

        If g_UploadOptions.EnableDefaultReportLocation Then
            chkDefaultLocation.Checked = True
            cmdBrowse.Enabled = True
            txtDefaultLocation.Enabled = True
        Else
            chkDefaultLocation.Checked = False
            cmdBrowse.Enabled = False
            txtDefaultLocation.Enabled = False
        End If
        txtDefaultLocation.Text = g_UploadOptions.DefaultReportLocation

        If g_UploadOptions.EnableDefaultDownloadLocation Then
            chkDefaultDownloadLocation.Checked = True
            cmdDownloadLocationBrowse.Enabled = True
            txtDefaultDownloadLocation.Enabled = True
        Else
            chkDefaultDownloadLocation.Checked = False
            cmdDownloadLocationBrowse.Enabled = False
            txtDefaultDownloadLocation.Enabled = False
        End If
        txtDefaultDownloadLocation.Text = g_UploadOptions.DefaultDownloadLocation

        chkUploadStat.Checked = g_UploadOptions.UploadStatistics

        lstDisplay.Items.Clear()
        lstColumn.Items.Clear()
        With g_UploadOptions
            ' Columns is read from 1 to Count, so it is 1-based; each column lands in exactly one
            ' list, visible ones in lstDisplay and the rest in lstColumn, in collection order.
            For iLoop = 1 To .Columns.Count
                If .Columns.Item(iLoop).Visible Then
                    lstDisplay.Items.Add(.Columns.Item(iLoop).Name)
                Else
                    lstColumn.Items.Add(.Columns.Item(iLoop).Name)
                End If
            Next iLoop
        End With

        ' Tooltips carry the full path, which may be wider than its box.
        ToolTip1.SetToolTip(txtLocation, txtLocation.Text)
        ToolTip1.SetToolTip(txtDefaultLocation, txtDefaultLocation.Text)
        ToolTip1.SetToolTip(txtDefaultDownloadLocation, txtDefaultDownloadLocation.Text)

    End Sub


    ''' <summary>
    ''' The notes type and target lists are editable only while notes upload is checked; cmdOK_Click
    ''' ignores both when it is not.
    ''' </summary>
    Private Sub chkBackground_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkBackground.CheckedChanged
        If chkBackground.Checked = True Then
            cboNotes.Enabled = True
            cboApply.Enabled = True
        Else
            cboNotes.Enabled = False
            cboApply.Enabled = False
        End If
    End Sub
    Private Sub chkMoveFile_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMoveFile.CheckedChanged
        If chkMoveFile.Checked = True Then
            txtLocation.Enabled = True
            cmdSearch.Enabled = True
        Else
            txtLocation.Enabled = False
            cmdSearch.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Validates in a fixed order and stops at the first problem, switching to the tab that holds
    ''' it, focusing the control and showing a message; nothing is written to g_UploadOptions until
    ''' every check passes. Example: DSN (None) with a user name typed fails the first check, and a
    ''' chosen DSN with a user name but no password fails the third.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        Dim iNotes As UploadOptions.DBSNotesUpload
        Dim iLocation As UploadOptions.DBSNotesLocation
        Try
            ' UCase makes the comparison match the (None) entry whatever its case.
            If UCase(cboDSNList.Text) = "(NONE)" And (txtUID.Text <> String.Empty Or txtPWD.Text <> String.Empty) Then
                SSTab1.SelectedIndex = INDEX_DBS_SETTING
                cboDSNList.Focus()
                MessageBox.Show(My.Resources.frmODBCLogon_RES_SELECT_DSN, My.Resources.frmODBCLogon_RES_DBS_UPLOAD_SETTINGS, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            ElseIf UCase(cboDSNList.Text) <> "(NONE)" And txtUID.Text = String.Empty Then
                SSTab1.SelectedIndex = INDEX_DBS_SETTING
                txtUID.Focus()
                MessageBox.Show(My.Resources.frmODBCLogon_RES_ENTER_USERID, My.Resources.frmODBCLogon_RES_DBS_UPLOAD_SETTINGS, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            ElseIf UCase(cboDSNList.Text) <> "(NONE)" And txtPWD.Text = String.Empty Then
                SSTab1.SelectedIndex = INDEX_DBS_SETTING
                txtPWD.Focus()
                MessageBox.Show(My.Resources.frmODBCLogon_RES_ENTER_PASSWORD, My.Resources.frmODBCLogon_RES_DBS_UPLOAD_SETTINGS, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' After the checks above this is true exactly when the DSN is (None), since a (None)
            ' DSN with either credential, or a real DSN missing either one, has already returned.
            If UCase(cboDSNList.Text) = "(NONE)" And txtUID.Text = String.Empty And txtPWD.Text = String.Empty Then
                g_UploadOptions.DBSUpload = False
            Else
                g_UploadOptions.DBSUpload = True
            End If

            If g_UploadOptions.DBSUpload = True Then
                ' With the database upload on, at least one upload section must be chosen.
                If Not chkBackground.Checked And Not chkSIMS.Checked And Not chkSMU.Checked And Not chkLabor.Checked And Not chkMileage.Checked And Not chkMiscellaneous.Checked Then
                    SSTab1.SelectedIndex = INDEX_DBS_SETTING
                    chkLabor.Focus()
                    MessageBox.Show(My.Resources.frmODBCLogon_RES_NO_SECTION_SELECTED, My.Resources.frmODBCLogon_RES_DBS_UPLOAD_SETTINGS, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If

                If chkBackground.Checked Then
                    If cboNotes.SelectedIndex = -1 Then
                        SSTab1.SelectedIndex = INDEX_DBS_SETTING
                        cboNotes.Focus()
                        MessageBox.Show(My.Resources.frmODBCLogon_RES_NOTETYPE_NOT_SELECTED, My.Resources.frmODBCLogon_RES_DBS_UPLOAD_SETTINGS, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                    ' Stored as the 1-based position, so the second item (index 1) is saved as 2;
                    ' 0 is kept for notes off.
                    iNotes = cboNotes.SelectedIndex + 1

                    If cboApply.SelectedIndex = -1 Then
                        SSTab1.SelectedIndex = INDEX_DBS_SETTING
                        cboApply.Focus()
                        MessageBox.Show(My.Resources.frmODBCLogon_RES_NOTETYPE_NOT_SELECTED, My.Resources.frmODBCLogon_RES_DBS_UPLOAD_SETTINGS, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                    iLocation = cboApply.SelectedIndex + 1


                Else
                    ' Notes off stores 0, and iLocation keeps its default of 0; when DBSUpload is
                    ' False neither branch runs and both stay 0.
                    iNotes = 0
                End If

            End If

            ' Each enabled path must be filled in and name an existing folder; a disabled one is
            ' saved as typed without checks.
            If chkMoveFile.Checked Then
                If txtLocation.Text = "" Then
                    SSTab1.SelectedIndex = INDEX_FILE_MANAGEMENT
                    txtLocation.Focus()
                    MessageBox.Show(My.Resources.frmODBCLogon_RES_NO_LOCATION_SELECTED, My.Resources.frmODBCLogon_RES_DBS_UPLOAD_SETTINGS, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If

                If Not Directory.Exists(txtLocation.Text) Then
                    SSTab1.SelectedIndex = INDEX_FILE_MANAGEMENT
                    txtLocation.Focus()
                    MessageBox.Show(My.Resources.frmODBCLogon_RES_COMPLETED_FOLDER_NOT_VALID, My.Resources.frmODBCLogon_RES_DBS_UPLOAD_SETTINGS, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            End If

            If chkDefaultLocation.Checked Then
                If txtDefaultLocation.Text.Trim = "" Then
                    SSTab1.SelectedIndex = INDEX_FILE_MANAGEMENT
                    txtDefaultLocation.Focus()
                    MessageBox.Show(My.Resources.frmODBCLogon_RES_DEFAULT_LOCATION_NOT_PROVIDED, My.Resources.frmODBCLogon_RES_DBS_UPLOAD_SETTINGS, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If

                If Not Directory.Exists(txtDefaultLocation.Text) Then
                    SSTab1.SelectedIndex = INDEX_FILE_MANAGEMENT
                    txtDefaultLocation.Focus()
                    MessageBox.Show(My.Resources.frmODBCLogon_RES_DEFAULT_LOCATION_NOT_VALID, My.Resources.frmODBCLogon_RES_DBS_UPLOAD_SETTINGS, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            End If

            If chkDefaultDownloadLocation.Checked Then
                If txtDefaultDownloadLocation.Text.Trim = "" Then
                    SSTab1.SelectedIndex = INDEX_FILE_MANAGEMENT
                    txtDefaultDownloadLocation.Focus()
                    MessageBox.Show(My.Resources.frmODBCLogon_RES_DEFAULT_DOWNLOAD_LOCATION_NOT_PROVIDED, My.Resources.frmODBCLogon_RES_DBS_UPLOAD_SETTINGS, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If

                If Not Directory.Exists(txtDefaultDownloadLocation.Text) Then
                    SSTab1.SelectedIndex = INDEX_FILE_MANAGEMENT
                    txtDefaultDownloadLocation.Focus()
                    MessageBox.Show(My.Resources.frmODBCLogon_RES_DEFAULT_DOWNLOAD_LOCATION_NOT_VALID, My.Resources.frmODBCLogon_RES_DBS_UPLOAD_SETTINGS, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            End If


            ' At least one column must stay visible; this is the last check before anything is
            ' written.
            If lstDisplay.Items.Count = 0 Then
                SSTab1.SelectedIndex = INDEX_DISPLAY_SETTING
                MessageBox.Show(My.Resources.frmODBCLogon_RES_NO_COLUMN_SELECTED, My.Resources.frmODBCLogon_RES_DBS_UPLOAD_SETTINGS, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' Every write to g_UploadOptions, including these Visible flags, happens before
            ' SaveSettings so it persists them together.
            Call CopyDisplayColumns()

            With g_UploadOptions
                .DSN = cboDSNList.Text
                .Password = txtPWD.Text
                .UserName = txtUID.Text
                ' CheckState is assigned as its number (Unchecked 0, Checked 1) and converted to
                ' each setting's type, so a Boolean setting such as MoveServiceReport becomes True
                ' when checked.
                .SIMSSetting = chkSIMS.CheckState
                .SMUSetting = chkSMU.CheckState
                .NotesSetting = iNotes
                .NotesLocation = iLocation
                .MoveServiceReport = chkMoveFile.CheckState
                .MoveServiceReportLocation = txtLocation.Text.Trim
                .LaborSetting = chkLabor.CheckState
                .MiscellaneousUpload = chkMiscellaneous.CheckState
                .MileageUpload = chkMileage.CheckState
                .EnableDefaultReportLocation = chkDefaultLocation.Checked
                .DefaultReportLocation = txtDefaultLocation.Text.Trim
                .UploadStatistics = chkUploadStat.Checked
                .EnableDefaultDownloadLocation = chkDefaultDownloadLocation.Checked
                .DefaultDownloadLocation = txtDefaultDownloadLocation.Text.Trim
            End With
            ' DialogResult OK is set only after SaveSettings returns; if it throws, the Catch
            ' reports the error and sets Cancel instead.
            g_UploadOptions.SaveSettings()
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ' The message box title is the product name read from the running assembly's file
            ' version information.
            MessageBox.Show(My.Resources.frmODBCLogon_RES_ERROR_ON_SAVING & ": " & ex.Message, FileVersionInfo.GetVersionInfo(Reflection.Assembly.GetExecutingAssembly.Location).ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End Try
    End Sub

    ''' <summary>
    ''' Marks each column visible when its name is found in lstDisplay and hidden otherwise,
    ''' matching exactly but without regard to case. Only the Visible flag changes, so the order of
    ''' names in lstDisplay does not reorder Columns. Example: Columns holding A, B, C and
    ''' lstDisplay holding C and A leaves A and C visible and B hidden, still in A, B, C order.
    ''' </summary>
    Private Sub CopyDisplayColumns()
        Dim iLoop As Integer
        With g_UploadOptions
            For iLoop = 1 To .Columns.Count
                If lstDisplay.FindStringExact(.Columns.Item(iLoop).Name) <> -1 Then
                    .Columns.Item(iLoop).Visible = True
                Else
                    .Columns.Item(iLoop).Visible = False
                End If
            Next iLoop
        End With
    End Sub

    ''' <summary>
    ''' Leaves g_UploadOptions untouched; only cmdOK_Click writes to it.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' FolderBrowserDialog1 is shared by three browse buttons, so SelectedPath is set each time, to
    ''' the box's folder if it exists and otherwise to empty, so a folder picked for another box
    ''' does not carry over.
    ''' </summary>
    Private Sub cmdSearch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSearch.Click
        Dim iRetVal As DialogResult

        If Directory.Exists(txtLocation.Text) Then
            FolderBrowserDialog1.SelectedPath = txtLocation.Text
        Else
            FolderBrowserDialog1.SelectedPath = String.Empty
        End If

        iRetVal = FolderBrowserDialog1.ShowDialog()

        ' The box and its tooltip change only on OK; Cancel keeps the old text.
        If iRetVal = Windows.Forms.DialogResult.OK Then
            txtLocation.Text = FolderBrowserDialog1.SelectedPath
            ToolTip1.SetToolTip(txtLocation, txtLocation.Text)
        End If


    End Sub
    ''' <summary>
    ''' The server box and driver list are editable only while (None) is selected; this comparison
    ''' is case-sensitive against the (None) entry that GetDSNsAndDrivers adds.
    ''' </summary>
    Private Sub cboDSNList_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboDSNList.SelectedIndexChanged
        On Error Resume Next
        If cboDSNList.Text = "(None)" Then
            txtServer.Enabled = True
            cboDrivers.Enabled = True

        Else
            txtServer.Enabled = False
            cboDrivers.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Moves every selected entry from lstColumn to the end of lstDisplay. Each pass reads
    ''' SelectedItems(0), adds it to the target, then removes it from the source, which shrinks
    ''' SelectedItems until the loop ends; the add comes first because the removal takes the item
    ''' out of the selection. Example: with B and D selected, B moves, then D, so lstDisplay ends
    ''' with B, D.
    ''' </summary>
    Private Sub cmdMoveRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMoveRight.Click
        Do While lstColumn.SelectedItems.Count > 0
            lstDisplay.Items.Add(lstColumn.SelectedItems(0))
            lstColumn.Items.Remove(lstColumn.SelectedItems(0))
            m_ModifiedDisplay = True
        Loop
    End Sub

    ''' <summary>
    ''' Same loop as cmdMoveRight_Click in the other direction, returning selected columns to the
    ''' hidden list.
    ''' </summary>
    Private Sub cmdMoveLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMoveLeft.Click
        Do While lstDisplay.SelectedItems.Count > 0
            lstColumn.Items.Add(lstDisplay.SelectedItems(0))
            lstDisplay.Items.Remove(lstDisplay.SelectedItems(0))
            m_ModifiedDisplay = True
        Loop
    End Sub

    ''' <summary>
    ''' Same pattern as cmdSearch_Click, applied to the default report folder box.
    ''' </summary>
    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        Dim iRetVal As DialogResult

        If Directory.Exists(txtDefaultLocation.Text) Then
            FolderBrowserDialog1.SelectedPath = txtDefaultLocation.Text
        Else
            FolderBrowserDialog1.SelectedPath = String.Empty
        End If

        iRetVal = FolderBrowserDialog1.ShowDialog()

        If iRetVal = Windows.Forms.DialogResult.OK Then
            txtDefaultLocation.Text = FolderBrowserDialog1.SelectedPath
            ToolTip1.SetToolTip(txtDefaultLocation, txtDefaultLocation.Text)
        End If
    End Sub

    Private Sub chkDefaultLocation_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDefaultLocation.CheckedChanged
        If chkDefaultLocation.Checked = True Then
            txtDefaultLocation.Enabled = True
            cmdBrowse.Enabled = True
        Else
            txtDefaultLocation.Enabled = False
            cmdBrowse.Enabled = False
        End If
    End Sub

    Private Sub chkDefaultDownloadLocation_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDefaultDownloadLocation.CheckedChanged
        If chkDefaultDownloadLocation.Checked = True Then
            txtDefaultDownloadLocation.Enabled = True
            cmdDownloadLocationBrowse.Enabled = True
        Else
            txtDefaultDownloadLocation.Enabled = False
            cmdDownloadLocationBrowse.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as cmdSearch_Click, applied to the default download folder box.
    ''' </summary>
    Private Sub cmdDownloadLocationBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDownloadLocationBrowse.Click
        Dim iRetVal As DialogResult

        If Directory.Exists(txtDefaultDownloadLocation.Text) Then
            FolderBrowserDialog1.SelectedPath = txtDefaultDownloadLocation.Text
        Else
            FolderBrowserDialog1.SelectedPath = String.Empty
        End If

        iRetVal = FolderBrowserDialog1.ShowDialog()

        If iRetVal = Windows.Forms.DialogResult.OK Then
            txtDefaultDownloadLocation.Text = FolderBrowserDialog1.SelectedPath
            ToolTip1.SetToolTip(txtDefaultDownloadLocation, txtDefaultDownloadLocation.Text)
        End If
    End Sub

    ''' <summary>
    ''' Copies the current path into the tooltip, as the browse handlers do after OK.
    ''' </summary>
    Private Sub txtDefaultLocation_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ToolTip1.SetToolTip(txtDefaultLocation, txtDefaultLocation.Text)
    End Sub

    Private Sub txtLocation_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ToolTip1.SetToolTip(txtLocation, txtLocation.Text)
    End Sub


    Private Sub txtDefaultDownloadLocation_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ToolTip1.SetToolTip(txtDefaultDownloadLocation, txtDefaultDownloadLocation.Text)
    End Sub

    ''' <summary>
    ''' Rebuilds cboDSNList from the registered ODBC data sources and selects (None) at index 0,
    ''' dropping any earlier selection. iResult starts at 0, equal to SQL_SUCCESS, so the loop runs
    ''' at least once and stops at the first call that returns anything else, such as when no
    ''' entries remain. Any exception is shown in a message box and entries already added stay
    ''' listed.
    ''' </summary>
    Private Sub GetDSNsAndDrivers()
        Dim iResult As Short
        Dim iDriverLength As Short
        Dim iDSNLength As Short
        Dim env As IntPtr
        Dim sDriver, sDesc, sDSN, sDSNName As String
        ' Find the ODBC sources.
        sDSN = String.Empty
        sDriver = String.Empty
        Try
            cboDSNList.Items.Clear()
            cboDSNList.Items.Add("(None)")

            ' Allocate the environment.
            If SQLAllocEnv(env) <> -1 Then
                ' Set list of DSNs.
                Do While iResult = SQL_SUCCESS
                    ' Fresh 1024-character buffers for each call; Left then cuts each to the
                    ' length ODBC reports, so a reported length of 7 keeps only the first 7
                    ' characters.
                    sDSN = Space(1024)
                    sDriver = Space(1024)
                    ' Get the next DSN.
                    iResult = SQLDataSources(env, SQL_FETCH_NEXT, sDSN, 1024, iDSNLength, sDriver, 1024, iDriverLength)
                    sDSNName = Microsoft.VisualBasic.Left(sDSN, iDSNLength)
                    sDesc = Microsoft.VisualBasic.Left(sDriver, iDriverLength)
                    ' A name that is all blanks is skipped. The final call that ends the loop may
                    ' write nothing and leave iDSNLength at its previous value, so this check keeps a
                    ' blank entry out of the list.
                    If sDSNName <> Space(iDSNLength) Then
                        cboDSNList.Items.Add(sDSNName)
                    End If
                Loop
            End If

            ' Default to (none).
            cboDSNList.SelectedIndex = 0
        Catch Ex As Exception
            MessageBox.Show(("Error loading DSN: " & Ex.Message), My.Resources.frmMain_RES_ERROR, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
    ''' <summary>
    ''' Replaces the designer captions with localized resource text; label captions get ': '
    ''' appended here, and both folder browse buttons share one resource string.
    ''' </summary>
    Private Sub AssignCurrentCulture()

        Me.Text = My.Resources.frmODBCLogon_Caption

        cmdOK.Text = My.Resources.frmODBCLogon_cmdOK_Text
        cmdCancel.Text = My.Resources.frmODBCLogon_cmdCancel_Text

        tabDBS.Text = My.Resources.frmODBCLogon_tabDBS_Text
        lblNotesType.Text = My.Resources.frmODBCLogon_lblNotesType_Text & ": "
        lblApplyTo.Text = My.Resources.frmODBCLogon_lblApplyTo_Text & ": "
        lblUploadSettings.Text = My.Resources.frmODBCLogon_lblUploadSettings_Text
        lblPassword.Text = My.Resources.frmODBCLogon_lblPassword_Text & ": "
        lblUserName.Text = My.Resources.frmODBCLogon_lblUserName_Text & ": "
        lblDsn.Text = My.Resources.frmODBCLogon_lblDsn_Text & ": "
        lblDatabaseSettings.Text = My.Resources.frmODBCLogon_lblDatabaseSettings_Text
        chkLabor.Text = My.Resources.frmODBCLogon_chkLabor_Text
        chkSIMS.Text = My.Resources.frmODBCLogon_chkSIMS_Text
        chkBackground.Text = My.Resources.frmODBCLogon_chkBackground_Text
        chkSMU.Text = My.Resources.frmODBCLogon_chkSMU_Text
        chkMiscellaneous.Text = My.Resources.frmODBCLogon_chkMiscellaneous_Text
        chkMileage.Text = My.Resources.frmODBCLogon_chkMileage_Text

        tabFileManagement.Text = My.Resources.frmODBCLogon_tabFileManagement_Text
        lblFileSettings.Text = My.Resources.frmODBCLogon_lblFileSettings_Text
        lblDefaultLocation.Text = My.Resources.frmODBCLogon_lblDefaultLocation_Text
        chkMoveFile.Text = My.Resources.frmODBCLogon_chkMoveFile_Text
        chkDefaultLocation.Text = My.Resources.frmODBCLogon_chkDefaultLocation_Text
        chkUploadStat.Text = My.Resources.frmODBCLogon_chkUploadStat_Text
        cmdBrowse.Text = My.Resources.frmODBCLogon_cmdBrowse_Text
        cmdSearch.Text = My.Resources.frmODBCLogon_cmdSearch_Text

        lblDefaultDownloadLocation.Text = My.Resources.frmODBCLogon_lblDefaultDownloadLocation_Text
        chkDefaultDownloadLocation.Text = My.Resources.frmODBCLogon_chkDefaultDownloadLocation_Text
        cmdDownloadLocationBrowse.Text = My.Resources.frmODBCLogon_cmdBrowse_Text

        tabDisplaySettings.Text = My.Resources.frmODBCLogon_tabDisplaySettings_Text
        lblDisplayDescription.Text = My.Resources.frmODBCLogon_lblDisplayDescription_Text
        lblDisplayNote.Text = My.Resources.frmODBCLogon_lblDisplayNote_Text
    End Sub

    ''' <summary>
    ''' Starts the Windows ODBC Data Source Administrator so the user can add or change DSNs. On
    ''' Windows major version 6 and later the runas verb asks for elevation. The Exited handler and
    ''' EnableRaisingEvents are set before Start, and SynchronizingObject makes the handler run on
    ''' the thread that owns cboDSNList, so it can update the list. A start failure, such as a
    ''' declined elevation prompt, is caught and the form stays as it was.
    ''' </summary>
    Private Sub ButtonODBC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonODBC.Click
        Try
            Dim processInfo As New ProcessStartInfo("odbcad32.exe")        'process start info for new process

            If Environment.OSVersion.Version.Major >= 6 Then
                processInfo.Verb = "runas"
            End If

            Dim odbcProcess As Process
            odbcProcess = New Process()                                             'Creates process
            AddHandler odbcProcess.Exited, AddressOf ProcessExited                  'process function for handling when process exits
            odbcProcess.EnableRaisingEvents = True                                  'enable raising events when process exits
            odbcProcess.StartInfo = processInfo                                     'assign file to start in new process
            odbcProcess.SynchronizingObject = cboDSNList                            'when exits, run the handler on the form thread
            odbcProcess.Start()                                                     'starts new process
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Reloads the DSN list once the administrator closes, which resets the selection to (None), so
    ''' a DSN chosen before has to be picked again.
    ''' </summary>
    Private Sub ProcessExited(sender As Object, e As EventArgs)

        GetDSNsAndDrivers()

    End Sub

End Class
