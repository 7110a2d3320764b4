' Stands in for WMI, a Windows service that Mono lacks: it answers DirectoryTree's
' Win32_LogicalDisk query from the machine's drives (System.IO.DriveInfo), whose DriveType
' numbers are WMI's.
Imports System.Text.RegularExpressions

Public Class ManagementObjectSearcher
	Private strQuery As String

	Public Sub New(ByVal queryString As String)
		strQuery = queryString
	End Sub

	''' <summary>
	''' The drives whose type is among the query's DriveType=N values.
	''' </summary>
	Public Function [Get]() As List(Of ManagementObject)
		Dim driveTypes As List(Of Integer) = Regex.Matches(strQuery, "DriveType\s*=\s*(\d+)", RegexOptions.IgnoreCase) _
			.Cast(Of Match)().Select(Function(m) CInt(m.Groups(1).Value)).ToList()

		Return DriveInfo.GetDrives().Where(Function(d) driveTypes.Contains(d.DriveType)) _
			.Select(Function(d) New ManagementObject(d.Name.TrimEnd("\"c), d.DriveType)).ToList()
	End Function
End Class

Public Class ManagementObject
	Private properties As New Dictionary(Of String, Object)

	Public Sub New(ByVal name As String, ByVal driveType As Integer)
		properties("Name") = name
		properties("DriveType") = driveType
	End Sub

	Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
		Get
			Return properties(propertyName)
		End Get
	End Property
End Class
