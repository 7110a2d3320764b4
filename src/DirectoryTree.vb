' Shows the drives and folders of the local machine as a tree that loads on demand, and reports
' the path the user selects. BuildTree must run first: it asks WMI for logical disks and adds one
' root node per drive, each with a "*" placeholder child so the drive can be expanded. Expanding a
' node that still holds the placeholder replaces it with the real subfolders through Fill, and
' each subfolder again gets a placeholder. SelectDirectory walks the same nodes level by level,
' expanding as it goes, and any selection raises DirectorySelected with the node's full path.
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Imports Microsoft.Win32

Imports System.Management

Public Class DirectoryTree
    Inherits System.Windows.Forms.TreeView
#Region " - Event Declarations - "

    Public Delegate Sub DirectorySelectedEventHandler(ByVal sender As Object, ByVal e As DirectorySelectedEventArgs)
    Public Event DirectorySelected As DirectorySelectedEventHandler

#End Region

#Region " - Public Methods - "

    Public Sub BuildTree()
        Dim imageIndex As Integer

        Nodes.Clear()

        ' In Win32_LogicalDisk, DriveType 2, 3, 4 and 5 are removable, local, network and compact
        ' disc drives; other kinds are left out of the tree.
        Dim wmiClause As String = _
            "select Name, DriveType from Win32_LogicalDisk where DriveType=2 Or DriveType=3 Or DriveType=4 Or DriveType=5"
        Dim wmiSearcher As New ManagementObjectSearcher(wmiClause)
        Dim wmiDrive As ManagementObject

        For Each wmiDrive In wmiSearcher.Get()
            Dim driveName As String = wmiDrive("Name")
            Dim driveNode As New TreeNode(driveName)
            Dim intDrvType As Integer = Convert.ToInt32(wmiDrive("DriveType"))

            Select Case intDrvType
                Case 2
                    imageIndex = 6
                    ' Removable drives A: and B: get the floppy image 3 instead of 6.
                    If driveName = "A:" Or driveName = "B:" Then imageIndex = 3
                Case 3
                    imageIndex = 0
                Case 4
                    imageIndex = 4
                Case 5
                    imageIndex = 5
            End Select

            driveNode.ImageIndex = imageIndex
            driveNode.SelectedImageIndex = imageIndex

            Nodes.Add(driveNode)
            ' The placeholder shows an expand sign without reading the drive yet.
            driveNode.Nodes.Add("*")
        Next wmiDrive
    End Sub

    Public Sub SelectDirectory(ByVal Path As String)
        Dim PathParts As Array
        Dim PathRegex As Regex = New Regex("^[A-Z]:$")
        Dim ValidPath As String

        If Directory.Exists(Path) = False Then Return

        ' Drive node texts are upper-case names such as "C:", and the regex only accepts upper
        ' case, so the path is upper-cased before matching.
        Path = Path.ToUpper()

        If Not Path.IndexOf("\") = -1 Then
            ' For example, "C:\WINDOWS\SYSTEM32" splits into "C:", "WINDOWS" and "SYSTEM32".
            PathParts = Path.Split("\"c)

            If PathRegex.Match(PathParts(0)).Success Then
                ValidPath = PathParts(0)
            Else
                GoTo endmark
            End If
        Else
            If PathRegex.Match(Path).Success Then
                ValidPath = Path
            Else
                GoTo endmark
            End If
        End If

        Dim TmpNode, SelNode As TreeNode
        Dim LevelCnt As Integer
        Dim Found As Boolean = False

        For Each TmpNode In Me.Nodes
            If TmpNode.Text = ValidPath Then
                SelNode = TmpNode

                ' A bare drive such as "C:" selects its root node without expanding it.
                If ValidPath = Path Then
                    Me.SelectedNode = SelNode
                    Exit Sub
                End If

                SelNode.Expand()
                Found = True
            End If
        Next TmpNode

        ' Index 0 was matched by the drive node, so the search continues with the first folder
        ' name.
        LevelCnt = 1

        ' Each pass moves one level deeper and stops once no child text matches the next part.
        While Found
            Found = False

            For Each TmpNode In SelNode.Nodes
                Dim ValidText As String = TmpNode.Text.ToUpper()

                If ValidText = PathParts(LevelCnt) Then
                    Found = True
                    SelNode = TmpNode
                    SelNode.Expand()
                    LevelCnt += 1

                    ' With the three parts above, matching "SYSTEM32" raises LevelCnt to 3, which
                    ' equals the length, so that node is selected.
                    If LevelCnt = PathParts.Length Then
                        Me.SelectedNode = SelNode
                        Exit Sub
                    End If

                    Exit For
                End If
            Next TmpNode
        End While

endmark:
    End Sub

#End Region

#Region " - Private Methods - "

#Region " - Directory Filling - "

    Private Sub Fill(ByVal DirNode As TreeNode)
        Try
            If Directory.Exists(DirNode.FullPath) Then
                ' A drive node's FullPath is only "C:", which Windows reads as the drive's current
                ' folder; the added backslash makes it the root.
                Dim DirInfo As New DirectoryInfo(DirNode.FullPath + "\")
                Dim CurrentDir As DirectoryInfo
                Dim CurrentNode As TreeNode

                For Each CurrentDir In DirInfo.GetDirectories()
                    CurrentNode = New TreeNode(CurrentDir.Name)
                    CurrentNode.ImageIndex = 1
                    CurrentNode.SelectedImageIndex = 2
                    DirNode.Nodes.Add(CurrentNode)
                    CurrentNode.Nodes.Add("*")
                Next CurrentDir
            End If
        Catch ex As Exception
            ' Errors such as access denied are shown to the user, and the node is left without
            ' children because its placeholder was already removed.
            MsgBox(ex.Message)
        End Try
    End Sub

    Protected Overrides Sub OnBeforeExpand(ByVal e As System.Windows.Forms.TreeViewCancelEventArgs)
        MyBase.OnBeforeExpand(e)

        ' Only nodes that still hold the placeholder are filled, so expanding a node again keeps
        ' its existing children.
        If e.Node.Nodes(0).Text = "*" Then
            e.Node.Nodes.Clear()
            Fill(e.Node)
        End If
    End Sub

#End Region

#Region " - TreeView events - "

    Protected Overrides Sub OnAfterSelect(ByVal e As System.Windows.Forms.TreeViewEventArgs)
        MyBase.OnAfterSelect(e)

        ' FullPath joins node texts with the TreeView separator, giving paths such as
        ' "C:\WINDOWS".
        RaiseEvent DirectorySelected(Me, New DirectorySelectedEventArgs(e.Node.FullPath))
    End Sub

#End Region

#End Region

End Class
