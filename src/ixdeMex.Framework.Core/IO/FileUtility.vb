' Formats byte counts as short size strings and reads or writes whole files asynchronously, as
' lines or raw bytes, through FileStreams opened for asynchronous I/O. The UTF-8 line reader
' forwards to the overload that takes an encoding. Both writers open with FileMode.Create, so an
' existing file is replaced and a missing one is created.
Imports System.IO

Namespace IO
Public NotInheritable Class FileUtility

    Public Shared Function BytesToString(byteCount As Long) As String
        Dim suf() As String = {"B", "KB", "MB", "GB", "TB", "PB", "EB"}
        ' Zero returns early because Math.Log(0) is negative infinity and would give an invalid
        ' suffix index.
        If byteCount = 0 Then Return "0" & suf(0)
        Dim bytes As Long = Math.Abs(byteCount)
        ' The floor of the base-1024 logarithm picks the suffix; for 1536 the log is about 1.06,
        ' so place is 1 and 1536 / 1024 rounds to 1.5, giving "1.5KB".
        Dim place As Integer = Convert.ToInt32(Math.Floor(Math.Log(bytes, 1024)))
        Dim num As Double = Math.Round(bytes / Math.Pow(1024, place), 1)
        ' The sign is applied after scaling, so -2048 becomes "-2KB".
        Return (Math.Sign(byteCount) * num).ToString & suf(place)
    End Function

    Public Shared Function ReadAllLinesAsync(path As String, Optional bufferSize As Integer = 4096) As Task(Of String())
        Return ReadAllLinesAsync(path, Text.Encoding.UTF8, bufferSize)
    End Function

    Public Shared Async Function ReadAllLinesAsync(path As String, encoding As Text.Encoding, Optional bufferSize As Integer = 4096) As Task(Of String())

        Dim lines As New List(Of String)

        Using fs As New FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read, bufferSize, FileOptions.SequentialScan Or FileOptions.Asynchronous)

            Using sr As New StreamReader(fs, encoding)
                Dim readLine As String

                ' Peek returns -1 at the end of the stream, which ends the loop.
                Do While sr.Peek >= 0
                    readLine = Await sr.ReadLineAsync
                    lines.Add(readLine)
                Loop

            End Using

        End Using

        Return lines.ToArray

    End Function

    Public Shared Async Function WriteAllLinesAsync(path As String, lines As IEnumerable(Of String), Optional encoding As Text.Encoding = Nothing, Optional bufferSize As Integer = 4096) As Task

        If encoding Is Nothing Then encoding = Text.Encoding.UTF8

        Using fs As New FileStream(path, FileMode.Create, FileAccess.Write, FileShare.None, bufferSize, True)

            Using sw As New StreamWriter(fs, encoding, bufferSize)

                For Each line In lines
                    Await sw.WriteLineAsync(line)
                Next

            End Using

        End Using

    End Function

    Public Shared Async Function WriteAllBytesAsync(path As String, bytes() As Byte) As Task

        ' The buffer is sized to the data, and Math.Max keeps it positive when the array is empty.
        Using fs As New FileStream(path, FileMode.Create, FileAccess.Write, FileShare.None, Math.Max(bytes.Length, 1), True)
            Await fs.WriteAsync(bytes, 0, bytes.Length)
        End Using

    End Function

    Public Shared Async Function ReadAllBytesAsync(path As String) As Task(Of Byte())

        Using f As FileStream = File.Open(path, FileMode.Open, FileAccess.Read, FileShare.Read)
            Dim c As Integer = CInt(f.Length)
            ' The upper bound is the length minus one, so an empty file produces an empty array.
            Dim bytes(c - 1) As Byte
            Await f.ReadAsync(bytes, 0, c)
            Return bytes
        End Using

    End Function

End Class
End Namespace
