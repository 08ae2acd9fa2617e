Imports RudderKeyRadioCntrol.RudderKeyRadioCntrol

Public Class LibraryTests
    Implements IDisposable
    Private ReadOnly Dev As New Device(17)
    ''' <summary>
    ''' Declared after Dev, so the socat link com17 exists before the controller is constructed on
    ''' port 17.
    ''' </summary>
    Private ReadOnly Cntrl As New RudderKeyRadioCntrol.RudderKeyRadioCntrol(17)
    ''' <summary>
    ''' The queues are concurrent because the handlers may run on the port's event thread while the
    ''' test thread polls their counts in Device.Wait.
    ''' </summary>
    Private ReadOnly Keys As New Concurrent.ConcurrentQueue(Of KeyType)
    Private ReadOnly Voltages As New Concurrent.ConcurrentQueue(Of Integer)
    Private ReadOnly Sensor1 As New Concurrent.ConcurrentQueue(Of String)
    Private ReadOnly Sensor2 As New Concurrent.ConcurrentQueue(Of String)
    Private ReadOnly Logged As New Concurrent.ConcurrentQueue(Of Integer)

    Public Sub New()
        ' Each event goes straight into its queue, so the tests check both how many events were
        ' raised and in what order.
        AddHandler Cntrl.KeyDown, AddressOf Keys.Enqueue
        AddHandler Cntrl.AccU, AddressOf Voltages.Enqueue
        AddHandler Cntrl.Temperature1, AddressOf Sensor1.Enqueue
        AddHandler Cntrl.Temperature2, AddressOf Sensor2.Enqueue
        AddHandler Cntrl.Log, AddressOf Logged.Enqueue
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closing before socat is killed ends the stub's watcher loop, which runs only while
        ' IsOpen.
        Cntrl.serialPort.Close()
        Dev.Dispose()
    End Sub

    <Fact>
    Public Sub KeyFrameRaisesKeyDown()
        Dev.Write("ComK" & ChrW(1))
        Assert.True(Device.Wait(Function() Keys.Count = 1))
        Assert.Equal(KeyType.Prev, Keys.Single())
    End Sub

    <Fact>
    Public Sub VoltageFrameRaisesAccU()
        Dev.Write("ComU" & ChrW(123))
        Assert.True(Device.Wait(Function() Voltages.Count = 1))
        Assert.Equal(123, Voltages.Single())
    End Sub

    <Fact>
    Public Sub SensorFramesRaiseTemperatures()
        Dev.Write("ComTA" & ChrW(2) & ChrW(1) & "ComYB" & ChrW(2) & ChrW(1))
        Assert.True(Device.Wait(Function() Sensor1.Count = 1 And Sensor2.Count = 1))
        Assert.Equal("A1", Sensor1.Single())
        Assert.Equal("B1", Sensor2.Single())
    End Sub

    <Fact>
    Public Sub EveryByteRaisesLog()
        ' Every byte is logged, even bytes outside any frame. Device.Write encodes with Latin-1,
        ' so ChrW(200) goes out as the single byte 200.
        Dev.Write("xyz" & ChrW(200))
        Assert.True(Device.Wait(Function() Logged.Count = 4))
        Assert.Equal(New Integer() {120, 121, 122, 200}, Logged.ToArray())
    End Sub

    <Fact>
    Public Sub RadioRFSendWritesTheTuningFrame()
        Cntrl.RadioRFSend(101.7F, True)
        Assert.Equal("ComT" & ChrW(&H26) & ChrW(&H20) & ChrW(&H21), Dev.Read(7))
    End Sub

    <Fact>
    Public Sub AmplifierFrames()
        Cntrl.AmpilerOn()
        Cntrl.AmpilerOff()
        Assert.Equal("ComA1ComA0", Dev.Read(10))
    End Sub

    <Fact>
    Public Sub DeviceCodesMapToKeysAndUnknownCodesRaiseNothing()
        ' Codes 50 and 24 map to Mute and NxtPlus, and 136 raises nothing, so exactly two keys
        ' arrive.
        Dev.Write("ComK" & ChrW(50) & "ComK" & ChrW(24) & "ComK" & ChrW(136))
        Assert.True(Device.Wait(Function() Keys.Count = 2))
        Assert.Equal(New KeyType() {KeyType.Mute, KeyType.NxtPlus}, Keys.ToArray())
    End Sub

    <Fact>
    Public Sub TemperatureFilterDropsAJumpOnceAndKeepsEachSensorApart()
        ' Sensor 1: 40 and 25 are jumps (dropped but stored), the second 25 is reported. Sensor 2
        ' still holds 0, so its 0 is reported.
        Dev.Write("ComTA" & ChrW(41) & ChrW(1) & "ComTA" & ChrW(26) & ChrW(1))
        ' The sensor B frame comes between sensor A's two 25s, yet A's second 25 still matches A's
        ' own stored value.
        Dev.Write("ComYB" & ChrW(1) & ChrW(1) & "ComTA" & ChrW(26) & ChrW(1))
        Assert.True(Device.Wait(Function() Sensor1.Count = 1 And Sensor2.Count = 1))
        Assert.Equal("A25", Sensor1.Single())
        Assert.Equal("B0", Sensor2.Single())
    End Sub

    <Fact>
    Public Sub ReceiverResynchronises()
        ' Leading bytes and a lower-case header.
        Dev.Write("xycomK" & ChrW(2))
        Assert.True(Device.Wait(Function() Keys.Count = 1))
        ' A frame split across two writes.
        Dev.Write("ComK")
        ' Waiting for 11 logged bytes (seven from the first write plus the four of ComK) makes
        ' sure the header is received before its data byte is written, so the frame really is
        ' split.
        Assert.True(Device.Wait(Function() Logged.Count = 11))
        Dev.Write(ChrW(3))
        ' An unknown header followed at once by a key frame.
        Dev.Write("ComZComK" & ChrW(1))
        Assert.True(Device.Wait(Function() Keys.Count = 3))
        Assert.Equal(New KeyType() {KeyType.Nxt, KeyType.Mode, KeyType.Prev}, Keys.ToArray())
    End Sub

    <Fact>
    Public Sub RadioRFSendLowBandAndOutOfRange()
        Cntrl.RadioRFSend(70.0F, True)
        Cntrl.RadioRFSend(65.9F, True)
        Cntrl.RadioRFSend(108.1F, True)
        ' This is a marker: reading exactly 12 bytes, one tuning frame plus ComA0, shows the two
        ' out-of-range calls sent nothing in between.
        Cntrl.AmpilerOff()
        ' 70.0 MHz: divider 8070 with the low-band bit; the other two write nothing.
        Assert.Equal("ComT" & ChrW(&H61) & ChrW(&HF8) & ChrW(&H29) & "ComA0", Dev.Read(12))
    End Sub
End Class
