''' <summary>
''' Drives Form1 against a fake controller on com16. Each test gets a fresh form, shown after the
''' log file is filled with stale text. It then feeds frames through the Device or clicks buttons,
''' and checks the text boxes, the list, the log file and the bytes the device receives. Dispose
''' closes the program's port before it disposes the form and stops socat.
''' </summary>
Public Class FormTests
    Implements IDisposable
    ''' <summary>
    ''' Field initialisers run before the constructor body, so the socat link com16 exists before
    ''' the form is shown.
    ''' </summary>
    Private ReadOnly Dev As New Device(16)
    Private ReadOnly LogFile As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(Test.Form1).Assembly.Location), "Log.txt")
    Private ReadOnly Form As Test.Form1

    Public Sub New()
        ' This stale text must be replaced: the log check expects only the 24 logged bytes, so
        ' appending would fail it.
        IO.File.WriteAllText(LogFile, "an earlier run")
        Form = New Test.Form1
        Form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The stub's watcher loop runs only while IsOpen, so closing first stops the port's events
        ' before the form goes.
        Form.KeyCon.serialPort.Close()
        Form.Dispose()
        Dev.Dispose()
    End Sub

    Private Function Text(ByVal Name As String) As String
        Return Form.Controls(Name).Text
    End Function

    Private Sub Press(ByVal Name As String)
        CType(Form.Controls(Name), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub ShowsWhatTheControllerSendsAndLogsEachByte()
        ' Four frames of 5 + 7 + 7 + 5 = 24 bytes. The voltage frame comes last, so once TextBox3
        ' shows 123 the earlier frames have been handled.
        Dev.Write("ComK" & ChrW(1) & "ComTA" & ChrW(2) & ChrW(1) & "ComYB" & ChrW(2) & ChrW(1) & "ComU" & ChrW(123))
        Assert.True(Device.Wait(Function() Text("TextBox3") = "123"))
        Assert.Equal("Prev", Text("TextBox1"))
        Assert.Equal(New Object() {"Prev"}, CType(Form.Controls("ListBox1"), ListBox).Items.Cast(Of Object)().ToArray())
        Assert.Equal("A1", Text("TextBox2"))
        Assert.Equal("B1", Text("TextBox4"))
        Form.Dispose()
        Dim Lines As String() = IO.File.ReadAllLines(LogFile)
        Assert.Equal(24, Lines.Length)
        Assert.Equal("67_C", Lines(0))
    End Sub

    <Fact>
    Public Sub ButtonsSendFramesAndEmptyTheList()
        Press("Button1")
        Press("Button2")
        ' Two 7-byte tuning frames, one per button.
        Assert.Equal("ComT" & ChrW(&H26) & ChrW(&H20) & ChrW(&H21) & "ComT" & ChrW(&H26) & ChrW(&H20) & ChrW(&H21), Dev.Read(14))
        Press("Button3")
        Press("Button4")
        Assert.Equal("ComA1ComA0", Dev.Read(10))
        Dim List As ListBox = Form.Controls("ListBox1")
        Dev.Write("ComK" & ChrW(2))
        Assert.True(Device.Wait(Function() List.Items.Count = 1))
        Press("Button5")
        Assert.Empty(List.Items)
    End Sub
End Class
