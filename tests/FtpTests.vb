Imports System.IO
Imports Dark_Souls_Part_2

''' <summary>Starts python3-pyftpdlib, with write access, at the address set in App.config.</summary>
Public Class FtpServer
    Implements IDisposable
    Public ReadOnly Address As String = Configuration.ConfigurationManager.AppSettings("FtpAddress")
    Public ReadOnly Root As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    Private ReadOnly _server As Process

    Public Sub New()
        Dim uri As New Uri(Address)
        _server = Process.Start(New ProcessStartInfo("/usr/bin/python3", $"-m pyftpdlib -w -i {uri.Host} -p {uri.Port} -d {Root}") With {.UseShellExecute = False, .RedirectStandardError = True})
        _server.BeginErrorReadLine()
        WaitFor(Function()
                    Try
                        Using New Net.Sockets.TcpClient(uri.Host, uri.Port)
                        End Using
                        Return True
                    Catch ex As Net.Sockets.SocketException
                        Return False
                    End Try
                End Function)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _server.Kill()
    End Sub
End Class

Public Class FtpTests
    Implements IClassFixture(Of FtpServer)
    Private ReadOnly _ftp As FtpServer

    Public Sub New(ByVal ftp As FtpServer)
        _ftp = ftp
    End Sub

    <Fact>
    Public Sub UploadTwiceIntoOneFolderThenDownload()
        Dim m = NewMain()
        m.FTPadress = _ftp.Address
        m.FilePath = Path.GetTempFileName()
        For Each content In {"first", "second"}
            File.WriteAllText(m.FilePath, content)
            Assert.Equal(0, Answer(Sub() m.Upload(_ftp.Address, "up/", "SAVE1", "anonymous", "x")))
            Assert.Equal(content, File.ReadAllText(Path.Combine(_ftp.Root, "up", "SAVE1")))
        Next
        File.WriteAllText(m.Temp, "")
        m.Download(_ftp.Address, "up/", "SAVE1", "anonymous", "x")
        Assert.Equal("second", File.ReadAllText(m.Temp))
        Assert.Equal(m.Temp, m.FilePath)
        ' A failed download is shown and leaves FilePath as it was.
        m.FilePath = "kept"
        Assert.Equal(1, Answer(Sub() m.Download(_ftp.Address, "up/", "MISSING", "anonymous", "x")))
        Assert.Equal("kept", m.FilePath)
        m.Close()
    End Sub

    <Fact>
    Public Sub OpenFromFtpDownloadsTheSaveThenStopsAtTheSignatureCheck()
        Directory.CreateDirectory(Path.Combine(_ftp.Root, "Hdd1", "P1"))
        Dim package = File.ReadAllBytes(MakePackage())
        File.WriteAllBytes(Path.Combine(_ftp.Root, "Hdd1", "P1", "Save.dat"), package)
        Dim m = NewMain()
        Answer(Sub() m.OpenFtpToolStripMenuItem.PerformClick(),
               Sub(f)
                   Dim s = DirectCast(f, Form_Search)
                   s.txtAddress.Text = _ftp.Address
                   s.txtUser.Text = "anonymous"
                   s.txtStorage.Text = "Hdd1/"
                   s.txtProfile.Text = "P1"
                   s.btnConnect.PerformClick()
               End Sub)
        Assert.Null(m.FilePath)
        Assert.Null(m.LocalSTFS)
        Assert.Equal(package, File.ReadAllBytes(m.Temp))
        m.Close()
    End Sub

    <Fact>
    Public Sub SaveSendsThePackageBackOverFtp()
        Dim m = OpenSlot()
        m.FTPLoaded = True
        m.FTPadress = _ftp.Address
        m.Storage = "S"
        m.Profile = "P"
        m.SaveName = "SAVE1"
        m.Username = "anonymous"
        Dim package = m.FilePath
        Assert.Equal(1, Save(m))
        m.Close()
        Assert.Equal(File.ReadAllBytes(package), File.ReadAllBytes(Path.Combine(_ftp.Root, "[2136]S[2139]P[2226]SAVE1")))
    End Sub
End Class
