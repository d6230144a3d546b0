' Stand-in for CLKsFATXLib, the Xbox 360 drive library: each folder under Devices beside the program
' stands for one attached drive, its folders and files for the drive's.
Imports System.IO

Namespace CLKsFATXLib
    Public Class Drive
        Private ReadOnly _root As Folder

        Private Sub New(ByVal root As DirectoryInfo)
            _root = New Folder(root)
        End Sub

        Public Shared Function GetDrives() As Drive()
            Dim devices As New DirectoryInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Devices"))
            If Not devices.Exists Then Return New Drive() {}
            Return Array.ConvertAll(devices.GetDirectories(), Function(d) New Drive(d))
        End Function

        Public ReadOnly Property Name As String
            Get
                Return _root.Name
            End Get
        End Property

        Public ReadOnly Property Folders As Folder()
            Get
                Return _root.Folders
            End Get
        End Property

        Public Sub Close()
        End Sub
    End Class

    Public Class Folder
        Private ReadOnly _dir As DirectoryInfo

        Friend Sub New(ByVal dir As DirectoryInfo)
            _dir = dir
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _dir.Name
            End Get
        End Property

        Public ReadOnly Property Folders As Folder()
            Get
                Return Array.ConvertAll(_dir.GetDirectories(), Function(d) New Folder(d))
            End Get
        End Property

        Public ReadOnly Property Files As File()
            Get
                Return Array.ConvertAll(_dir.GetFiles(), Function(f) New File(f))
            End Get
        End Property

        Public Function GetFile(ByVal name As String) As File
            Return Array.Find(Files, Function(f) f.Name.ToLower = name.ToLower)
        End Function

        ''' <summary>Copies a local file into this folder under its own name.</summary>
        Public Sub CreateNewFile(ByVal localPath As String)
            Dim target = Path.Combine(_dir.FullName, Path.GetFileName(localPath))
            IO.File.Copy(localPath, target, True)
        End Sub
    End Class

    Public Class File
        Private ReadOnly _file As FileInfo

        Friend Sub New(ByVal file As FileInfo)
            _file = file
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _file.Name
            End Get
        End Property

        Public Sub Extract(ByVal localPath As String)
            _file.CopyTo(localPath, True)
        End Sub

        Public Sub Delete()
            _file.Delete()
        End Sub

        Public Sub Rename(ByVal newName As String)
            _file.MoveTo(Path.Combine(_file.DirectoryName, newName))
        End Sub
    End Class
End Namespace
