' Reads an HTTP response body in 4096-byte chunks under a byte limit and an inactivity timeout,
' and helps callers classify and describe the exceptions that can result. Each received chunk
' restarts the timeout. If the caller's token fires or no data arrives within the idle window, the
' response is disposed on a thread-pool thread, so that a read blocked inside the stream also
' ends. The catch filter then tells caller cancellation apart from the idle timeout, which it
' raises as a TimeoutException.
Imports System.IO
Imports System.Net.Http
Imports System.Threading

Namespace Services
    ''' <summary>
    '''   HTTP レスポンス本文を段階的に読み出し、サイズ上限と受信の進み具合に基づくタイムアウトを適用する。
    '''   読み出しを待っている間にタイムアウトが発火した場合は、レスポンスを捨てて、他の要求がその間に進められるようにする。
    ''' </summary>
    Friend NotInheritable Class HttpBodyReader
        Private Sub New()
        End Sub

        Private Const ReadChunkBytes As Integer = 4096

        ''' <summary>
        '''   本文の読み出しに対して適用する受信の進み具合に基づくタイムアウトを、要求タイムアウト値から求める。
        '''   相応の猶予を持たせるため、要求タイムアウトよりも長くなる。
        ''' </summary>
        Friend Shared Function GetBodyIdleTimeout(requestTimeout As TimeSpan) As TimeSpan
            ' The result is three times the request timeout, but never under 60 seconds: 10 s
            ' gives 60 s, and 30 s gives 90 s.
            Return TimeSpan.FromSeconds(Math.Max(60, requestTimeout.TotalSeconds * 3))
        End Function

        ''' <summary>
        ''' Runs as a thread-pool callback, so any exception from Dispose is swallowed here, where
        ''' nothing could observe it.
        ''' </summary>
        Private Shared Sub DisposeResponseQuietly(state As Object)
            Try
                Dim response = TryCast(state, HttpResponseMessage)
                If response IsNot Nothing Then
                    response.Dispose()
                End If
            Catch
            End Try
        End Sub

        ''' <summary>
        '''   例外を、画面に表示して分かりやすいメッセージに変換する。
        ''' </summary>
        Friend Shared Function DescribeError(ex As Exception, requestTimeout As TimeSpan) As String
            If ex Is Nothing Then Return String.Empty
            If TypeOf ex Is TimeoutException Then
                Return ex.Message
            ElseIf TypeOf ex Is OperationCanceledException Then
                ' Caller cancellation and HttpClient's own timeout both land here and are reported
                ' with the request timeout's seconds. The body-idle TimeoutException keeps its own
                ' message from the previous branch.
                Return $"応答がありませんでした（{CInt(requestTimeout.TotalSeconds)} 秒でタイムアウト）"
            ElseIf TypeOf ex Is HttpRequestException AndAlso ex.InnerException IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(ex.InnerException.Message) Then
                Return ex.InnerException.Message
            Else
                Return ex.Message
            End If
        End Function

        ''' <summary>
        '''   例外がタイムアウトを示すものかどうかを判定する。
        ''' </summary>
        Friend Shared Function IsTimeout(ex As Exception) As Boolean
            ' Any OperationCanceledException counts, so a cancellation made by the caller is also
            ' reported as a timeout.
            Return TypeOf ex Is TimeoutException OrElse TypeOf ex Is OperationCanceledException
        End Function

        ''' <summary>
        '''   応答ヘッダと戻り値の例外は事前に処理済みである呼び出し側が、本文の読み出しを所定の上限とタイムアウトのもと
        '''   で行う。キャンセルと、受信の進み具合に基づくタイムアウトの双方が、本文の読み出しに適用される。
        ''' </summary>
        Friend Shared Async Function ReadAllBytesAsync(response As HttpResponseMessage, maxBytes As Long, idleTimeout As TimeSpan, cancellationToken As CancellationToken, Optional keepHeadWhenTooLarge As Boolean = False) As Task(Of Byte())
            Using linkedCts = CancellationTokenSource.CreateLinkedTokenSource(cancellationToken)
                ' Disposing the response is queued to the thread pool rather than done inside the
                ' callback, so the thread that triggers cancellation does not run the disposal
                ' itself. Disposal also breaks off a pending read that does not observe the token.
                Using registration = linkedCts.Token.Register(Sub() ThreadPool.QueueUserWorkItem(AddressOf DisposeResponseQuietly, response))
                    Try
                        linkedCts.CancelAfter(idleTimeout)
                        Using stream = Await response.Content.ReadAsStreamAsync().ConfigureAwait(False)
                            Using buffer As New MemoryStream()
                                Dim chunk = New Byte(ReadChunkBytes - 1) {}
                                Dim total As Long = 0
                                Do
                                    Dim read = Await stream.ReadAsync(chunk, 0, chunk.Length, linkedCts.Token).ConfigureAwait(False)
                                    If read <= 0 Then Exit Do
                                    ' Reaching exactly maxBytes is allowed, and only going past it
                                    ' stops the read. With maxBytes 10000, after 8192 bytes a
                                    ' 4096-byte chunk overflows, so either Nothing is returned or
                                    ' the first 1808 bytes of that chunk are kept, giving exactly
                                    ' 10000.
                                    If total + read > maxBytes Then
                                        If Not keepHeadWhenTooLarge Then Return Nothing
                                        buffer.Write(chunk, 0, CInt(maxBytes - total))
                                        Return buffer.ToArray()
                                    End If
                                    total += read
                                    buffer.Write(chunk, 0, read)
                                    ' Restarting the timer after every chunk makes the limit a gap
                                    ' between chunks, not a limit on the total download time.
                                    linkedCts.CancelAfter(idleTimeout)
                                Loop
                                Return buffer.ToArray()
                            End Using
                        End Using
                    Catch ex As Exception When linkedCts.IsCancellationRequested
                        ' The filter also catches the disposal errors caused by the idle timeout.
                        ' A cancelled caller token is rethrown as OperationCanceledException, and
                        ' every other cancellation becomes the idle-timeout TimeoutException.
                        cancellationToken.ThrowIfCancellationRequested()
                        Throw New TimeoutException($"本文の受信が {CInt(idleTimeout.TotalSeconds)} 秒以上進まなかったため中断しました")
                    End Try
                End Using
            End Using
        End Function
    End Class
End Namespace
