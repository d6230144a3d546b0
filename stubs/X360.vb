' Stand-in for the X360 library's STFS package access. A real STFS reader and signer would outgrow
' its callers, so packages here use a plain layout of their own:
' - bytes 0 to &HA000 are the header and are left as they are (the signature goes at &H4);
' - a listing starts at &HA000, one &H40 record an entry, up to a record whose first byte is 0:
'   name (&H28 bytes ASCII, NUL padded), byte &H28 = 1 for a folder, Int16 big-endian at &H2A =
'   index of the parent record (-1 for the root), UInt32 big-endian at &H2C = data offset, UInt32
'   big-endian at &H30 = data size;
' - a package's length is a multiple of 4096.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace X360.Other
    Public Class LogRecord
    End Class
End Namespace

Namespace X360.IO
    Public Class DJsIO
        Friend ReadOnly Stream As Stream

        Public Sub New(ByVal stream As Stream, ByVal flag As Boolean)
            Me.Stream = stream
        End Sub

        Public Sub Close()
            Stream.Close()
        End Sub
    End Class
End Namespace

Namespace X360.STFS
    Public Class STFSPackage
        Friend Const ListingStart As Integer = &HA000
        Friend ReadOnly IO As X360.IO.DJsIO
        Private ReadOnly _entries As New List(Of FileEntry)
        Public ReadOnly ParseSuccess As Boolean
        Public ReadOnly RootDirectory As New FolderEntry(Me, -1)

        Public Sub New(ByVal io As X360.IO.DJsIO, ByVal log As X360.Other.LogRecord)
            Me.IO = io
            Try
                Dim record(&H3F) As Byte
                io.Stream.Position = ListingStart
                While io.Stream.Read(record, 0, &H40) = &H40 AndAlso record(0) <> 0
                    _entries.Add(New FileEntry(Me, _entries.Count, record))
                End While
                ParseSuccess = True
            Catch ex As Exception
            End Try
        End Sub

        Public Sub New(ByVal path As String, ByVal log As X360.Other.LogRecord)
            Me.New(New X360.IO.DJsIO(New FileStream(path, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite), False), log)
        End Sub

        Friend Function Children(ByVal parent As Integer, ByVal folders As Boolean) As List(Of FileEntry)
            Return _entries.FindAll(Function(e) e.Parent = parent AndAlso e.IsFolder = folders)
        End Function

        ''' <summary>The file entries whose parent is one of the given folders.</summary>
        Public Function GetFileListing(ByVal folders As FolderEntry()) As FileEntry()
            Dim files As New List(Of FileEntry)
            For Each folder In folders
                files.AddRange(Children(folder.Index, False))
            Next
            Return files.ToArray()
        End Function

        ''' <summary>Writes an HMAC-SHA1 of the bytes from &H22C to the end, keyed with the key
        ''' vault, at &H4.</summary>
        Public Function Resign(ByVal key As RSAParams) As Boolean
            Dim data(CInt(IO.Stream.Length) - &H22C - 1) As Byte
            IO.Stream.Position = &H22C
            IO.Stream.Read(data, 0, data.Length)
            Dim signature = New HMACSHA1(key.Key).ComputeHash(data)
            IO.Stream.Position = &H4
            IO.Stream.Write(signature, 0, signature.Length)
            IO.Stream.Flush()
            Return True
        End Function

        Public Function CloseIO() As Boolean
            IO.Close()
            Return True
        End Function
    End Class

    Public Class FolderEntry
        Private ReadOnly _package As STFSPackage
        Friend ReadOnly Index As Integer

        Friend Sub New(ByVal package As STFSPackage, ByVal index As Integer)
            _package = package
            Me.Index = index
        End Sub

        Public Function GetSubFolders() As FolderEntry()
            Return _package.Children(Index, True).ConvertAll(Function(e) New FolderEntry(_package, e.Index)).ToArray()
        End Function
    End Class

    Public Class FileEntry
        Private ReadOnly _package As STFSPackage
        Friend ReadOnly Index As Integer
        Friend ReadOnly IsFolder As Boolean
        Friend ReadOnly Parent As Integer
        Friend Offset As Long
        Friend Size As Integer
        Public ReadOnly Name As String

        Friend Sub New(ByVal package As STFSPackage, ByVal index As Integer, ByVal record As Byte())
            _package = package
            Me.Index = index
            Name = Encoding.ASCII.GetString(record, 0, &H28).TrimEnd(ChrW(0))
            IsFolder = record(&H28) = 1
            Parent = (CInt(record(&H2A)) << 8 Or record(&H2B)) - If(record(&H2A) >= &H80, &H10000, 0)
            Offset = CLng(record(&H2C)) << 24 Or CLng(record(&H2D)) << 16 Or CLng(record(&H2E)) << 8 Or record(&H2F)
            Size = CInt(record(&H30)) << 24 Or CInt(record(&H31)) << 16 Or CInt(record(&H32)) << 8 Or record(&H33)
        End Sub

        Public Sub Extract(ByVal path As String)
            Dim data(Size - 1) As Byte
            _package.IO.Stream.Position = Offset
            _package.IO.Stream.Read(data, 0, Size)
            File.WriteAllBytes(path, data)
        End Sub

        ''' <summary>Writes the stream's bytes over the entry when they fit its 4096-rounded span,
        ''' else at the end of the package, and updates the entry's record.</summary>
        Public Function Replace(ByVal source As X360.IO.DJsIO) As Boolean
            Dim data(CInt(source.Stream.Length) - 1) As Byte
            source.Stream.Position = 0
            source.Stream.Read(data, 0, data.Length)
            Dim target = _package.IO.Stream
            If data.Length > ((Size + &HFFF) \ &H1000) * &H1000 Then Offset = target.Length
            target.Position = Offset
            target.Write(data, 0, data.Length)
            target.SetLength(((Math.Max(target.Length, Offset + data.Length) + &HFFF) \ &H1000) * &H1000)
            Size = data.Length
            Dim field = BitConverter.GetBytes(CUInt(Offset)).Concat(BitConverter.GetBytes(CUInt(Size))).ToArray()
            Array.Reverse(field, 0, 4)
            Array.Reverse(field, 4, 4)
            target.Position = STFSPackage.ListingStart + Index * &H40 + &H2C
            target.Write(field, 0, 8)
            target.Flush()
            Return True
        End Function
    End Class

    Public Class RSAParams
        Friend ReadOnly Key As Byte()
        Public ReadOnly Valid As Boolean

        Public Sub New(ByVal keyVaultPath As String)
            Valid = File.Exists(keyVaultPath) AndAlso New FileInfo(keyVaultPath).Length > 0
            If Valid Then Key = File.ReadAllBytes(keyVaultPath)
        End Sub
    End Class
End Namespace
