' Stand-in for class1, the big-endian reader of a file that Statics and Parse read the character
' name with.
Imports System.IO
Imports System.Text

Namespace class1
    Public Enum EndianType
        BigEndian
    End Enum

    Public Class EndianIO
        Private ReadOnly _path As String
        Public [In] As EndianReader

        Public Sub New(ByVal path As String, ByVal type As EndianType)
            _path = path
        End Sub

        Public Sub Open()
            [In] = New EndianReader(New FileStream(_path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
        End Sub

        Public Sub Close()
            [In].Close()
        End Sub
    End Class

    Public Class EndianReader
        Inherits BinaryReader

        Public Sub New(ByVal stream As Stream)
            MyBase.New(stream)
        End Sub

        Public Function ReadAsciiString(ByVal length As Integer) As String
            Return Encoding.ASCII.GetString(ReadBytes(length))
        End Function
    End Class
End Namespace
