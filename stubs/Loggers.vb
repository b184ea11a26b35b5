' Stand-in for the three XBee data loggers, a device this machine lacks, on the far end of the
' serial line. Logger n (1 to 3) takes its settings line "@n" + 8 six-character settings + 2 hex
' digits of the sample period in seconds, answers at once with a reading and then sends one each
' period. A reading is "@n" + four six-character fields: its count of readings, the seconds and the
' hundredths of a second since its settings came, and n * 100000 + the count. A line "@n" + 2 hex
' digits, a signed byte, moves logger n's next reading that many tens of milliseconds earlier.
' Other lines are ignored. Every line received is echoed to stderr.
Public Module Loggers
    Private Class Logger
        Public Period As Long
        Public SettingsCame As Long
        Public NextReading As Long
        Public Count As Integer
    End Class

    Private ReadOnly Clock As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
    Private ReadOnly Known(3) As Logger

    Public Sub Run(farEnd As String)
        Dim output As New StreamWriter(New FileStream(farEnd, FileMode.Open, FileAccess.Write, FileShare.ReadWrite))
        Dim listener As New Threading.Thread(Sub() Listen(farEnd)) With {.IsBackground = True}
        listener.Start()
        Do
            SyncLock Known
                For n = 1 To 3
                    Dim logger = Known(n)
                    If logger IsNot Nothing AndAlso Clock.ElapsedMilliseconds >= logger.NextReading Then
                        output.Write(Reading(n, logger) & vbCrLf)
                        output.Flush()
                        logger.NextReading += logger.Period
                    End If
                Next
            End SyncLock
            Threading.Thread.Sleep(5)
        Loop
    End Sub

    Private Function Reading(n As Integer, logger As Logger) As String
        logger.Count += 1
        Dim since = Clock.ElapsedMilliseconds - logger.SettingsCame
        Return "@" & n & String.Join("", {logger.Count, since \ 1000, since \ 10, n * 100000 + logger.Count}.
                                       Select(Function(value) (value Mod 1000000).ToString("000000")))
    End Function

    Private Sub Listen(farEnd As String)
        Using input As New StreamReader(New FileStream(farEnd, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Do
                Dim line = input.ReadLine()
                If line Is Nothing Then Return
                Console.Error.WriteLine(line)
                Dim n = If(line.Length >= 2 AndAlso line(0) = "@"c, Val(line(1)), 0)
                If n < 1 OrElse n > 3 Then Continue Do
                Try
                    SyncLock Known
                        If line.Length = 52 Then
                            Dim now = Clock.ElapsedMilliseconds
                            Known(n) = New Logger With {.Period = Convert.ToInt32(line.Substring(50), 16) * 1000L,
                                                        .SettingsCame = now, .NextReading = now}
                        ElseIf line.Length = 4 AndAlso Known(n) IsNot Nothing Then
                            Known(n).NextReading -= Convert.ToSByte(line.Substring(2), 16) * 10L
                        End If
                    End SyncLock
                Catch ex As FormatException
                    ' Not hex digits: a line the loggers do not understand.
                End Try
            Loop
        End Using
    End Sub
End Module
