Imports System.Threading
Imports Xunit

''' <summary>
''' Drives the window that frmMain's Sub Main opens, as a user would.
''' </summary>
Public Class FormTests
	''' <summary>
	''' Held across tests, so the program starts only once per test run.
	''' </summary>
	Private Shared window As Form

	''' <summary>
	''' Starts the program once, as its Sub Main does, and waits for its window. The window
	''' stays open, since frmMain's handlers of the converter's events stay registered.
	''' </summary>
	Private Shared Function MainWindow() As Form
		If window Is Nothing Then
			' Windows Forms needs an STA thread. A background thread does not keep the test
			' process alive after the tests end.
			Dim mainThread As New Thread(AddressOf frmMain.Main)
			mainThread.IsBackground = True
			mainThread.SetApartmentState(ApartmentState.STA)
			mainThread.Start()
			' Waits up to 30 seconds for the first form to be open and shown.
			Assert.True(SpinWait.SpinUntil(Function() Application.OpenForms.Count > 0 AndAlso Application.OpenForms(0).Visible, 30000))
			window = Application.OpenForms(0)
		End If
		Return window
	End Function

	Private Shared Function Find(ByVal strName As String) As Control
		' Nested controls are searched too. A name with no match makes (0) throw.
		Return MainWindow().Controls.Find(strName, True)(0)
	End Function

	Private Shared Sub OnWindow(ByVal action As MethodInvoker)
		' Invoke runs the action on the window's thread and waits for it, since the controls
		' belong to that thread.
		MainWindow().Invoke(action)
	End Sub

	<Fact>
	Public Sub ConvertButton_ConvertsTheTypedFolderAndShowsTheSummary()
		Dim strFolder As String = ConverterTests.NewFolder()
		Dim scan As XElement = ConverterTests.ScanXML("TSeries Timed Element")

		scan.Save(Path.Combine(strFolder, "scan.xml"))
		ConverterTests.WriteImages(scan, strFolder, 16)
		' The window's handlers of the converter's events must set its controls on its own thread.
		Control.CheckForIllegalCrossThreadCalls = True

		OnWindow(Sub()
					 Find("txtDirectory").Text = strFolder
					 CType(Find("btnConvert"), Button).PerformClick()
				 End Sub)

		' The test takes the first command of the second menu and the button being enabled again
		' as the sign that conversion has finished.
		Assert.True(SpinWait.SpinUntil(Function() MainWindow().Menu.MenuItems(1).MenuItems(0).Enabled AndAlso Find("btnConvert").Enabled, 30000))
		' One XML with one sequence of 2 frames by 2 channels gives 4 images.
		Assert.Equal("Found and processed 1 XML file with 4 images", Find("lblDirStatus").Text)
		Assert.Equal("Finished", Find("lblFileStatus").Text)
		Assert.True(File.Exists(Path.Combine(strFolder, "scan_Sequence1.ome.tif")))
	End Sub

	<Fact>
	Public Sub ConvertMenu_RefusesAFolderThatDoesNotExist()
		Dim strFolder As String = Path.Combine(ConverterTests.NewFolder(), "missing")

		OnWindow(Sub()
					 Find("txtDirectory").Text = strFolder
					 MainWindow().Menu.MenuItems(1).MenuItems(0).PerformClick()
				 End Sub)

		' There is no wait here, so the refusal is expected to be shown during the click itself.
		Assert.Equal(strFolder & vbCrLf & vbCrLf & "ERROR: The directory listed does not exist." & vbCrLf & vbCrLf & "Please select a different directory.", Find("lblDirStatus").Text)
		Assert.True(Find("btnConvert").Enabled)
	End Sub

	<Fact>
	Public Sub DirectoryTree_ExpandsAFolderAndSelectsASubfolderIntoTheBox()
		Dim strFolder As String = ConverterTests.NewFolder()
		Dim subfolders As String() = Nothing

		Directory.CreateDirectory(Path.Combine(strFolder, "Data"))
		File.WriteAllText(Path.Combine(strFolder, "notes.txt"), "")

		OnWindow(Sub()
					 Dim tree As DirectoryTree = Find("DirTree")
					 Dim node As TreeNode = tree.Nodes.Add(strFolder)
					 ' The placeholder child gives the node something to expand. After Expand only
					 ' the folder Data is expected, not notes.txt.
					 node.Nodes.Add("*")
					 node.Expand()
					 subfolders = node.Nodes.Cast(Of TreeNode).Select(Function(child) child.Text).ToArray()
					 tree.SelectedNode = node.Nodes(0)
				 End Sub)

		Assert.Equal({"Data"}, subfolders)
		' Selecting a child is expected to put its full path in the box.
		Assert.Equal(strFolder & "\Data", Find("txtDirectory").Text)
	End Sub

End Class
