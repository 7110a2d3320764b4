Option Explicit On 
Imports System.ComponentModel
Imports System.IO
Imports System.Threading

Public Class frmMain

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

		DirTree.BuildTree()
		DirTree.SelectDirectory("C:")

		' register the event handlers to handle the conversion progress...
		AddHandler libtiffconv.pv2ometiff.SequenceStarted, AddressOf pv2ome_SequenceStarted
		AddHandler libtiffconv.pv2ometiff.ConversionComplete, AddressOf pv2ome_ConversionComplete

	End Sub

	Private Sub btnConvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConvert.Click
		Call Convert()
	End Sub

	Private Sub Convert()
		' start a new thread to do the converstion on the selected directory
		Dim strWorkingDirectory As String

		strWorkingDirectory = txtDirectory.Text
		lblDirStatus.Text = strWorkingDirectory

		' check if the loaded directory is not a system directory
		Dim systemDir As String
		' The first two characters of the system directory are its drive, e.g.
		' "C:\Windows\system32" gives "C:". That drive in any case, with or without a trailing
		' backslash, is refused, so folders on that drive still pass.
		systemDir = Strings.Left(System.Environment.SystemDirectory, 2)
		If StrComp(strWorkingDirectory.TrimEnd("\"c), systemDir, CompareMethod.Text) = 0 Then
			lblDirStatus.Text = strWorkingDirectory + vbCrLf + vbCrLf + "ERROR: You cannot process the entire system drive." + vbCrLf + vbCrLf + _
			"Please select a different directory."
			' This returns before the controls are disabled, so the user can pick another
			' folder and retry.
			Exit Sub
		End If
		lblDirStatus.Refresh()

		If (libtiffconv.pv2ometiff.SetStartingDirectory(strWorkingDirectory)) Then

			' Both the button and the menu item start a conversion, so both stay disabled
			' until ConversionComplete re-enables them.
			btnConvert.Enabled = False
			btnConvert.Refresh()
			mnuConvert.Enabled = False

			ProgressBar.Visible = True
			ProgressBar.Value = 0
			ProgressBar.Refresh()
			lblFileStatus.Text = ""
			lblFileStatus.Refresh()

			' convert the files to OME_TIFF
			' run the convertDirectory in a new thread....
			Dim convertThread As New Thread(AddressOf libtiffconv.pv2ometiff.ConvertDirectory)
			convertThread.Name = "convertDirectory to OME-TIFF"
			convertThread.Start()
		Else
			lblDirStatus.Text = strWorkingDirectory + vbCrLf + vbCrLf + "ERROR: The directory listed does not exist." + vbCrLf + vbCrLf + _
			 "Please select a different directory."
			lblDirStatus.Refresh()
		End If
	End Sub
	Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
		Me.Close()
	End Sub

	Private Sub DirTree_DirectorySelected(ByVal sender As Object, ByVal e As OME_TIFF_Converter.DirectorySelectedEventArgs) Handles DirTree.DirectorySelected
		txtDirectory.Text = e.DirectoryName
	End Sub
	Private Sub mnuOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpen.Click
		Dim folderDialog As New FolderBrowserDialog()

		folderDialog.ShowDialog()

		' Cancelling leaves SelectedPath empty, so the current directory is kept.
		If folderDialog.SelectedPath <> "" Then
			txtDirectory.Text = folderDialog.SelectedPath
			DirTree.SelectDirectory(txtDirectory.Text)
		End If
		folderDialog.Dispose()
	End Sub

	Private Sub txtDirectory_OnChange(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles txtDirectory.TextChanged
		Dim intSelectionStart As Integer

		intSelectionStart = txtDirectory.SelectionStart
		DirTree.SelectDirectory(txtDirectory.Text)
		' The caret position is put back after SelectDirectory, so typing continues at the
		' same point.
		txtDirectory.SelectionStart = intSelectionStart

	End Sub

	Private Sub mnuConvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuConvert.Click
		Call Convert()
	End Sub

	Private Sub pv2ome_SequenceStarted(ByVal sender As Object, ByVal e As System.EventArgs)
		' The converter raises this on its worker thread; while the window is open, the controls are
		' set on the window's own thread.
		If Me.InvokeRequired AndAlso Me.IsHandleCreated Then
			Me.Invoke(New EventHandler(AddressOf pv2ome_SequenceStarted), sender, e)
			Exit Sub
		End If
		' initialize the progress bar
		ProgressBar.Maximum = libtiffconv.pv2ometiff.SequenceNumImages()
		ProgressBar.Value = 0
		ProgressBar.Refresh()

		Dim strTitle As String
		Dim xmlSequences As Integer
		Dim currentSequence As Integer

		strTitle = libtiffconv.pv2ometiff.CurrentXMLFile()

		xmlSequences = libtiffconv.pv2ometiff.CurrentXMLNumSequences()
		currentSequence = libtiffconv.pv2ometiff.CurrentSequence()
		lblDirStatus.Text = strTitle + vbCrLf + vbCrLf + "Sequence " + CStr(currentSequence) + " of " + CStr(xmlSequences)
		lblDirStatus.Refresh()

		' This replaces the image-count maximum set above, so the bar shows sequence progress,
		' e.g. sequence 2 of 5 fills 40%.
		ProgressBar.Maximum = xmlSequences
		ProgressBar.Value = currentSequence
		ProgressBar.Refresh()
	End Sub
	Private Sub pv2ome_ConversionComplete(ByVal sender As Object, ByVal e As System.EventArgs)
		' The converter raises this on its worker thread; while the window is open, the controls are
		' set on the window's own thread.
		If Me.InvokeRequired AndAlso Me.IsHandleCreated Then
			Me.Invoke(New EventHandler(AddressOf pv2ome_ConversionComplete), sender, e)
			Exit Sub
		End If

		Dim xmlTotal As Integer
		Dim imgTotal As Integer
		Dim msg As String

		lblFileStatus.Text = "Finished"
		lblFileStatus.Refresh()

		xmlTotal = libtiffconv.pv2ometiff.XMLFilesProcessed
		imgTotal = libtiffconv.pv2ometiff.ImagesConvertedTotal
		' A count of exactly 1 reads "1 XML file"; 0 or more than 1 takes the plural, e.g. "0
		' XML files with 0 images".
		msg = "Found and processed " & xmlTotal & " XML file" & _
		IIf(xmlTotal <> 1, "s", "") & " with " & _
		imgTotal & " image" & IIf(imgTotal <> 1, "s", "")
		lblDirStatus.Text = msg
		lblDirStatus.Refresh()

		' make sure to clean-up the progress bar
		ProgressBar.Visible = False
		ProgressBar.Refresh()
		btnConvert.Enabled = True
		btnConvert.Refresh()
		mnuConvert.Enabled = True

	End Sub
	Protected Overrides Sub OnClosing(ByVal e As CancelEventArgs)

	End Sub

	''' <summary>
	''' Windows Forms and the folder dialog need a single-threaded apartment.
	''' </summary>
	<STAThread()> _
	Public Shared Sub Main()
		Application.Run(New frmMain)
	End Sub
End Class
