<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The controller's side of a socat pair: com(N) in the working directory is the program's port,
''' and the test plays the device through socat's standard input and output.
''' </summary>
Public Class Device
    Implements IDisposable
    Private ReadOnly Socat As Process
    Private Shared ReadOnly Latin1 As Text.Encoding = Text.Encoding.GetEncoding(28591)

    Public Sub New(ByVal ComPort As Integer)
        Dim Link As String = IO.Path.GetFullPath("com" & ComPort)
        IO.File.Delete(Link)
        Dim Info As New ProcessStartInfo("socat", "pty,raw,echo=0,link=" & Link & " stdio")
        Info.UseShellExecute = False
        Info.RedirectStandardInput = True
        Info.RedirectStandardOutput = True
        Socat = Process.Start(Info)
        Assert.True(Wait(Function() IO.File.Exists(Link)))
    End Sub

    Public Sub Write(ByVal Frame As String)
        Socat.StandardInput.BaseStream.Write(Latin1.GetBytes(Frame), 0, Frame.Length)
        Socat.StandardInput.BaseStream.Flush()
    End Sub

    ''' <summary>Reads Count bytes the program wrote, failing the test after 5 s.</summary>
    Public Function Read(ByVal Count As Integer) As String
        Dim Reading = Task.Run(Function()
                                   Dim Buffer(Count - 1) As Byte, Got As Integer, Last As Integer = -1
                                   Do While Got < Count And Last <> 0
                                       Last = Socat.StandardOutput.BaseStream.Read(Buffer, Got, Count - Got)
                                       Got += Last
                                   Loop
                                   Return Latin1.GetString(Buffer, 0, Got)
                               End Function)
        Assert.True(Reading.Wait(5000), "the device received too few bytes")
        Return Reading.Result
    End Function

    ''' <summary>Pumps the window's messages until Condition holds; False after 5 s.</summary>
    Public Shared Function Wait(ByVal Condition As Func(Of Boolean)) As Boolean
        Dim Limit As Date = Now.AddSeconds(5)
        Do Until Condition()
            If Now > Limit Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return True
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Socat.Kill()
        Socat.WaitForExit()
    End Sub
End Class
