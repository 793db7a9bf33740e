''' <summary>
''' Serves single bytes from a block buffer filled by an IStreamCacheStream, with blocks of up to 8
''' MB. The constructor and CacheSize rewind the source and load the first block. ReadByte loads the
''' next block when its pointer reaches the block size, and Position reports the block start plus
''' the pointer. Setting Position outside the loaded block seeks the source to the containing block
''' boundary and reloads from there.
''' </summary>
Public Class StreamCache
    Private m_propCacheSize As Integer = 8388608
    Public Property CacheSize() As Integer
        Get
            Return m_propCacheSize
        End Get
        Set(ByVal Value As Integer)
            ' Sizes above 8 MB are ignored. An accepted size reloads the buffer from offset 0, and
            ' reading starts again there.
            If Value > 8388608 Then Exit Property
            m_propCacheSize = Value
            StartCache()
        End Set
    End Property
    Public ReadOnly Property length() As Long
        Get
            Return m_CacheStream.GetLength
        End Get
    End Property
    Public Property Position() As Long
        Get
            Return m_Pos + m_CachePointer
        End Get
        Set(ByVal Value As Long)
            If Value < m_Pos Or Value >= m_Pos + m_propCacheSize Then
                ' m_Pos is set one block early because UpdateCache adds the block size back. With
                ' block size 4 and position 10, the source seeks to 8, m_Pos ends at 8 and the
                ' pointer at 2.
                m_Pos = (Value \ m_propCacheSize) * m_propCacheSize - m_propCacheSize
                m_CacheStream.position = (Value \ m_propCacheSize) * m_propCacheSize
                UpdateCache()

            End If
            m_CachePointer = CInt(Value Mod m_propCacheSize)
        End Set
    End Property
    Public Function ReadByte() As Byte
        If m_CachePointer = m_propCacheSize Then
            UpdateCache()
            m_CachePointer = 0
        End If
        m_CachePointer += 1
        Return m_Cache(m_CachePointer - 1)
    End Function

    Private m_CachePointer As Integer = 0
    Private m_CacheStream As IStreamCacheStream
    Private m_Cache() As Byte
    Private m_Pos As Long

    Public Sub New(ByVal cache As IStreamCacheStream)
        m_CacheStream = cache
        StartCache()
    End Sub

    Private Sub StartCache()
        m_CacheStream.Reset()
        m_Cache = m_CacheStream.ReadBytes(m_propCacheSize)
        m_Pos = 0
        m_CachePointer = 0
    End Sub

    Private Sub UpdateCache()
        m_Cache = m_CacheStream.ReadBytes(m_propCacheSize)
        m_Pos += m_propCacheSize
    End Sub
End Class
