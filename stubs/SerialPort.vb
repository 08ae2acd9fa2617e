' Stand-in for one member of Mono's SerialPort, built into the library only off Windows: Mono never
' raises DataReceived. The library's New SerialPort finds this class in its root namespace before
' System.IO.Ports.SerialPort; a background thread raises the event while bytes wait to be read.
Public Class SerialPort
    Inherits System.IO.Ports.SerialPort

    Public Shadows Event DataReceived As System.IO.Ports.SerialDataReceivedEventHandler

    Public Shadows Sub Open()
        MyBase.Open()
        Dim Watcher As New System.Threading.Thread(AddressOf Watch)
        Watcher.IsBackground = True
        Watcher.Start()
    End Sub

    Private Sub Watch()
        Try
            Do While IsOpen
                If BytesToRead > 0 Then
                    RaiseEvent DataReceived(Me, Nothing)
                Else
                    System.Threading.Thread.Sleep(10)
                End If
            Loop
        Catch ex As Exception When Not IsOpen
            ' Closed between the check and the count: the thread ends with the port.
        End Try
    End Sub
End Class
