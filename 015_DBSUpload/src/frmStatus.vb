Imports SRUpload
Imports System.Threading

''' <summary>
''' Modal progress dialog. Its DialogResult tells the caller how the upload ended: OK when
''' completed, Cancel when cancelled, Abort when aborted.
''' </summary>
Public Class frmStatus

    Delegate Sub SetTextCallback(ByVal [text] As String)
    Delegate Sub EndUploadCallback(ByVal result As DialogResult)

    Private m_Controller As UploadController
    Private m_File As String
    Private m_UploadCount As Integer

    Private m_UploadSuccess As Integer
    Private m_UploadFailures As Integer

    Public Property Controller() As UploadController
        Get
            Return m_Controller
        End Get
        Set(ByVal value As UploadController)
            m_Controller = value
        End Set
    End Property

    Public Property ServiceReportFile() As String
        Get
            Return m_File
        End Get
        Set(ByVal value As String)
            m_File = value
        End Set
    End Property

    Public Property UploadCount() As Integer
        Get
            Return m_UploadCount
        End Get
        Set(ByVal value As Integer)
            m_UploadCount = value
        End Set
    End Property

    Public Property UploadSuccess() As Integer
        Get
            Return m_UploadSuccess
        End Get
        Set(ByVal value As Integer)
            m_UploadSuccess = value
        End Set
    End Property

    Public Property UploadFailures() As Integer
        Get
            Return m_UploadFailures
        End Get
        Set(ByVal value As Integer)
            m_UploadFailures = value
        End Set
    End Property

    Sub New()
        MyBase.New()

        ' This is a shared setting, so it applies to every control in the application, not just
        ' this form.
        Control.CheckForIllegalCrossThreadCalls = False

        InitializeComponent()

    End Sub

    Private Sub frmStatus_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Controller must be assigned before the form loads. The handlers are attached here,
        ' before the upload starts in Shown.
        AddHandler m_Controller.UploadEvent, New UploadController.UploadEventEventHandler(AddressOf HandleUploadEvent)
        AddHandler m_Controller.UploadCancelled, New UploadController.UploadCancelledEventHandler(AddressOf HandleUploadCancelled)
        AddHandler m_Controller.UploadCompleted, New UploadController.UploadCompletedEventHandler(AddressOf HandleUploadCompleted)
        AddHandler m_Controller.UploadAborted, New UploadController.UploadAbortedEventHandler(AddressOf HandleUploadAborted)

        ' Eight base steps plus one per enabled optional upload. For example, mileage and labor
        ' enabled and notes set to anything but dbsNoNotes gives 8 + 3 = 11.
        Dim stepCount As Integer = 8
        With m_Controller.Options
            If .MileageUpload = UploadOptions.DBSMileageUpload.DBSUploadMileage Then stepCount += 1
            If .MiscellaneousUpload = UploadOptions.DBSMiscUpload.DBSUploadMisc Then stepCount += 1
            If .LaborSetting = UploadOptions.DBSLaborUpload.DBSUploadlabor Then stepCount += 1

            'SIMS and SMU Upload added - July 5, 2007
            If .SIMSSetting = UploadOptions.DBSSIMSUpload.DBSUploadSIMS Then stepCount += 1
            If .SMUSetting = UploadOptions.DBSSMUUpload.DBSUploadSMU Then stepCount += 1

            If .NotesSetting <> UploadOptions.DBSNotesUpload.dbsNoNotes Then stepCount += 1
        End With

        ProgressBar1.Maximum = stepCount
        ProgressBar1.Minimum = 0
        ProgressBar1.Step = 1

        ' These counts come from properties the caller sets before showing the form.
        LabelFailed.Text = UploadFailures.ToString & " " & My.Resources.Resources.frmResults_RES_FAILED
        LabelRemaining.Text = UploadCount.ToString & " Remaining"
        LabelSuccess.Text = UploadSuccess.ToString & " " & My.Resources.Resources.frmResults_RES_SUCCESSFUL
    End Sub

    Private Sub frmStatus_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' The upload starts once the window is complete (Load runs while it is still being made,
        ' when Invoke cannot yet reach its thread), with the events above already attached.
        UploadFile(m_File)
    End Sub

    ' Runs the upload on a worker thread through the controller's Object overload; the controller's
    ' events then report progress and close this dialog.
    Private Sub UploadFile(ByVal sFile As String)
        Dim worker As New Thread(AddressOf m_Controller.Upload)
        worker.IsBackground = True
        worker.Start(sFile)
    End Sub


    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' Setting DialogResult on a modal form also closes it.
        m_Controller.CancelUpload()
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Public Sub HandleUploadEvent(ByVal sender As Object, ByVal e As UploadEventArgs)
        ' Each event advances the bar by exactly one step. PercentComplete only has to be numeric;
        ' its size is not used.
        Me.IncrementBar(e.PercentComplete.ToString)
        Me.WriteLine(e.Message)
    End Sub

    Private Sub HandleUploadCancelled(ByVal sender As Object, ByVal e As UploadEventArgs)
        EndUpload(Windows.Forms.DialogResult.Cancel)
    End Sub

    Private Sub HandleUploadCompleted(ByVal sender As Object, ByVal e As UploadEventArgs)
        EndUpload(Windows.Forms.DialogResult.OK)
    End Sub

    Private Sub HandleUploadAborted(ByVal sender As Object, ByVal e As UploadEventArgs)
        EndUpload(Windows.Forms.DialogResult.Abort)
    End Sub

    ' The controller raises its events on the upload's thread; the dialog is closed on its own
    ' thread, as the text and the bar are written.
    Private Sub EndUpload(ByVal result As DialogResult)
        If Me.InvokeRequired Then
            Me.Invoke(New EndUploadCallback(AddressOf EndUpload), New Object() {result})
        Else
            Me.DialogResult = result
            Me.Close()
        End If
    End Sub

    Private Sub frmStatus_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' One controller serves the whole batch and each report gets a new status dialog, so the
        ' handlers attached in Load are detached here; a closed dialog takes no later report's events.
        RemoveHandler m_Controller.UploadEvent, AddressOf HandleUploadEvent
        RemoveHandler m_Controller.UploadCancelled, AddressOf HandleUploadCancelled
        RemoveHandler m_Controller.UploadCompleted, AddressOf HandleUploadCompleted
        RemoveHandler m_Controller.UploadAborted, AddressOf HandleUploadAborted
    End Sub

    Private Sub WriteLine(ByVal line As String)

        ' Null and empty both become "Blank Line", so every event adds a visible line.
        If String.IsNullOrEmpty(line) Then line = String.Empty
        If line.Length = 0 Then line = "Blank Line"

        line += Environment.NewLine

        SetText(line)

    End Sub

    Private Sub SetText(ByVal [text] As String)

        ' InvokeRequired required compares the thread ID of the
        ' calling thread to the thread ID of the creating thread.
        ' If these threads are different, it returns true.
        If Me.TextBox1.InvokeRequired Then
            Dim d As New SetTextCallback(AddressOf SetText)
            ' Invoke blocks the calling thread until the UI thread has appended the text.
            Me.Invoke(d, New Object() {[text]})
        Else
            Me.TextBox1.Text &= [text]
        End If
    End Sub

    Private Sub IncrementBar(ByVal value As String)
        If Me.ProgressBar1.InvokeRequired Then
            ' SetTextCallback is reused because its single String parameter matches this method.
            Dim d As New SetTextCallback(AddressOf IncrementBar)
            Me.Invoke(d, New Object() {value})
        Else
            If IsNumeric(value) Then
                ' PerformStep stops at Maximum, so extra events leave the bar full.
                ProgressBar1.PerformStep()
            End If
        End If

    End Sub

End Class
