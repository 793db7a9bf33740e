''' <summary>
''' Source contract for StreamCache: sequential reads, length, settable position and rewind.
''' </summary>
Public Interface IStreamCacheStream
    Function ReadBytes(ByVal count As Long) As Byte()
    Function GetLength() As Long
    Property position() As Long
    Sub Reset()
End Interface
