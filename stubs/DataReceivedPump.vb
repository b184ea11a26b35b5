' Stand-in for SerialPort.DataReceived, which Mono's SerialPort declares but never raises.
' A background thread raises it, through Mono's internal SerialPort.OnDataReceived, for each open
' SerialPort of the open forms whenever the port has bytes to read.
Public Module DataReceivedPump
    Private ReadOnly OnDataReceived As MethodInfo =
        GetType(SerialPort).GetMethod("OnDataReceived", BindingFlags.NonPublic Or BindingFlags.Instance, Nothing,
                                      {GetType(SerialDataReceivedEventArgs)}, Nothing)
    Private ReadOnly CharsReceived As Object =
        Activator.CreateInstance(GetType(SerialDataReceivedEventArgs), BindingFlags.NonPublic Or BindingFlags.Instance,
                                 Nothing, New Object() {SerialData.Chars}, Nothing)

    Public Sub Start()
        Dim pump As New Threading.Thread(AddressOf Run) With {.IsBackground = True}
        pump.Start()
    End Sub

    Private Sub Run()
        Do
            Try
                For Each form In Application.OpenForms.Cast(Of Form).ToArray()
                    For Each field In form.GetType().GetFields(BindingFlags.NonPublic Or BindingFlags.Instance)
                        Dim port = TryCast(field.GetValue(form), SerialPort)
                        If port IsNot Nothing AndAlso port.IsOpen AndAlso port.BytesToRead > 0 Then
                            OnDataReceived.Invoke(port, New Object() {CharsReceived})
                        End If
                    Next
                Next
            Catch ex As InvalidOperationException
                ' The forms or a port changed while they were being read: look again on the next pass.
            End Try
            Threading.Thread.Sleep(10)
        Loop
    End Sub
End Module
