''' <summary>
''' Implements IStreamCacheStream over an in-memory byte array with its own read offset. ReadBytes
''' trims the request to the bytes that remain, copies them into a new array and advances the
''' offset. position can be set to any value, and Reset returns to the start.
''' </summary>
Public Class StreamCacheByteArray
    Implements IStreamCacheStream

    Private m_bD() As Byte
    Private m_Pos As Long = 0
    Public Function GetLength() As Long Implements IStreamCacheStream.GetLength
        Return m_bD.Length
    End Function
    Public Function ReadBytes(ByVal count As Long) As Byte() Implements IStreamCacheStream.ReadBytes
        If m_bD.Length - count < m_Pos Then
            count = m_bD.Length - m_Pos
        End If
        Dim b(CInt(count - 1)) As Byte
        Array.Copy(m_bD, m_Pos, b, 0L, count)
        m_Pos += count
        Return b
    End Function
    Public Sub Reset() Implements IStreamCacheStream.Reset
        m_Pos = 0
    End Sub
    Public Property position() As Long Implements IStreamCacheStream.position
        Get
            Return m_Pos
        End Get
        Set(ByVal Value As Long)
            m_Pos = Value

        End Set

    End Property
    Public Sub New(ByVal bD() As Byte)
        m_bD = bD
        m_Pos = 0
    End Sub
End Class
