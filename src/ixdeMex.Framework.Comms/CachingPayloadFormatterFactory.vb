''' <summary>
''' Wraps another formatter factory and remembers the formatter it returns for each PayloadFormat,
''' so repeated calls for one format return the same instance.
''' </summary>
Public Class CachingPayloadFormatterFactory
    Implements IPayloadFormatterFactory

    Private ReadOnly _SourceFactory As IPayloadFormatterFactory
    Private ReadOnly _Cache As New Dictionary(Of PayloadFormat, IPayloadFormatter)

    Sub New(sourceFactory As IPayloadFormatterFactory)
        If (sourceFactory Is Nothing) Then
            Throw New ArgumentNullException(NameOf(sourceFactory))
        End If

        _SourceFactory = sourceFactory
    End Sub

    Public Function Create(format As PayloadFormat) As IPayloadFormatter Implements IPayloadFormatterFactory.Create
        Dim result As IPayloadFormatter = Nothing

        '' try to get from cache...
        SyncLock _Cache
        If (_Cache.TryGetValue(format, result) = False) Then
            '' cache miss....create using source and store in cache....
            result = _SourceFactory.Create(format)
            _Cache(format) = result
        End If
        End SyncLock

        Return result
    End Function
End Class
