' Stand-in for ISOLib: raw access to the data of a package's entry, read and written in place.
Imports System.IO
Imports X360.STFS

Namespace ISOLib
    Public Class CONPackage
        Public Shared Function SmartOpen(ByVal path As String) As Initialize
            Return New Initialize(path)
        End Function

    Public Class Initialize
        Private ReadOnly _stream As FileStream

        Friend Sub New(ByVal path As String)
            _stream = New FileStream(path, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
        End Sub

        Public Function StreamToBytes(ByVal entry As FileEntry) As Byte()
            Dim data(entry.Size - 1) As Byte
            _stream.Position = entry.Offset
            _stream.Read(data, 0, data.Length)
            Return data
        End Function

        Public Function WriteEntryBackIn(ByVal data As Byte(), ByVal entry As FileEntry) As Boolean
            _stream.Position = entry.Offset
            _stream.Write(data, 0, data.Length)
            Return True
        End Function

        Public Sub Close()
            _stream.Close()
        End Sub
    End Class
    End Class
End Namespace
