' Adapts a FileStream to IStreamCacheStream so that StreamCache can buffer a file; position,
' length and Reset act directly on the stream. ReadBytes makes a single read of up to the
' requested count and shrinks the result to the bytes actually read. It returns an empty array
' when no stream was given.
Imports System.IO
Public Class StreamCacheFileStream
    Implements IStreamCacheStream

    Private m_file As FileStream
    Public Function ReadBytes(ByVal count As Long) As Byte() Implements IStreamCacheStream.ReadBytes
        Dim b(CInt(count - 1)) As Byte
        If m_file Is Nothing Then Return New Byte(-1) {}
        Dim read As Integer = m_file.Read(b, 0, CInt(count))
        If read < count Then
            ReDim Preserve b(read - 1)
        End If
        Return b
    End Function
    Public Function GetLength() As Long Implements IStreamCacheStream.GetLength
        Return m_file.Length
    End Function
    Public Sub Reset() Implements IStreamCacheStream.Reset
        m_file.Seek(0, SeekOrigin.Begin)
    End Sub
    Public Property position() As Long Implements IStreamCacheStream.position
        Get
            Return m_file.Position
        End Get
        Set(ByVal Value As Long)
            m_file.Position = Value

        End Set

    End Property
    Public Sub New(ByVal file As FileStream)
        m_file = file

    End Sub
End Class
