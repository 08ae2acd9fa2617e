' Connects to a device over a serial port, turning its byte stream into key, battery-voltage and
' temperature events, and sending it tuner-frequency and amplifier commands. Incoming bytes build
' up in a string buffer that survives between DataReceived calls. Each packet begins with "Com",
' then a one-letter type, then data bytes. Parsed packets are cut from the front of the buffer.
' Outgoing commands use the same "Com" prefix. The constructor must succeed, opening the port,
' before any other member can be used.
Imports System.IO.Ports

Public Class RudderKeyRadioCntrol
    ''' <summary>
    ''' Created and opened in the constructor, then shared by the receive handler and all three send
    ''' methods.
    ''' </summary>
    Public WithEvents serialPort As SerialPort


#Region "Делегаты"
    ''' <summary>
    ''' Event payload values; Setcom maps the device's own key codes onto these, and the two
    ''' numberings differ.
    ''' </summary>
    Public Enum KeyType
        Mode = 1
        ModePlus = 2
        VolUp = 3
        VolDown = 4
        Prev = 5
        PrevPlus = 6
        Nxt = 7
        NxtPlus = 8
        EnCoderUp = 9
        EnCoderDown = 10
        Mute = 11
    End Enum


    Public Event KeyDown(ByVal KeyKode As KeyType)
    Public Event Temperature1(ByVal Temperature As String)
    Public Event Temperature2(ByVal Temperature As String)
    Public Event AccU(ByVal U As Integer)
    ''' <summary>
    ''' Last whole-degree value per temperature channel, starting at 0, used to suppress readings
    ''' that jump by more than one degree.
    ''' </summary>
    Private OldWholeDegres1 As Integer
    Private OldWholeDegres2 As Integer
    Public Event Log(ByVal Value As Integer)
#End Region


    ''' <summary>
    ''' A port number of 3 gives the name "com3"; Open runs here, so a missing or busy port makes
    ''' construction throw.
    ''' </summary>
    Public Sub New(ByVal ComPort As Integer)
        serialPort = New SerialPort

        serialPort.PortName = "com" & ComPort
        serialPort.BaudRate = 19200
        serialPort.Parity = Parity.None
        serialPort.StopBits = StopBits.One
        ' The 100 ms timeout is what ends the read loop below once the device stops sending.
        serialPort.ReadTimeout = 100
        serialPort.Open()

    End Sub

    ''' <summary>
    ''' Holds received characters across handler calls, so a packet split between two DataReceived
    ''' events is still parsed.
    ''' </summary>
    Private UsartString As String
    Public Sub serialPort_DataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles serialPort.DataReceived
        Dim num As Integer
        ' Runs until a read throws, normally the timeout when no byte arrives within 100 ms.
        Do 'Каждая итерация - чтение во временные переменные
            Dim bytes(10) As Byte
            Dim ch As Boolean
            Dim StrIn As String
            Try
                ' Reads a single byte per pass and logs its raw value before any parsing.
                StrIn = serialPort.Read(bytes, 0, 1)
                RaiseEvent Log(bytes(0))
            Catch err As Exception
                Exit Do
            End Try
            ' StrIN - может быть пустой или 1 байт 

            UsartString = UsartString & Chr(bytes(0))
            ' Below five characters a "Com" header plus type letter plus one data byte cannot be
            ' present.
            If Len(UsartString) >= 5 Then
                Dim ComSign As Integer
                ComSign = InStr(1, UsartString, "Com", CompareMethod.Text)
                If ComSign > 0 And (ComSign + 4) <= Len(UsartString) Then
                    Dim FlagUsart As String
                    FlagUsart = Mid(UsartString, ComSign + 3, 1)
                    If Mid(UsartString, ComSign + 5, 1) = "C" Then
                        MsgBox("Жопа")
                    End If
                    ' For example, buffer "Com" + "K" + byte 1 gives num = 1, which Setcom raises
                    ' as Prev, and the buffer is cut to what follows the data byte.
                    If FlagUsart = "K" Then 'Нажали клавишу
                        num = Asc(Mid(UsartString, ComSign + 4, 1)) 'Поиск номера буквы в таблице ASCII
                        UsartString = Mid(UsartString, ComSign + 5, Len(UsartString) - ComSign + 4) 'Удаление всей строки до последней С
                        ch = False
                        Setcom(num)
                    ElseIf FlagUsart = "U" Then 'Напряжение аккумулятора 
                        ' The single data byte is raised as the voltage value unchanged.
                        num = Asc(Mid(UsartString, ComSign + 4, 1)) 'Поиск номера буквы в таблице ASCII
                        UsartString = Mid(UsartString, ComSign + 5, Len(UsartString) - ComSign + 4) 'Удаление всей строки до последней С
                        ch = False
                        RaiseEvent AccU(num)
                    ElseIf FlagUsart = "T" Then
                        ' Temperature packets need three data bytes (channel character, whole
                        ' degrees, fraction), so seven characters from "Com" onward.
                        If (ComSign + 6) <= Len(UsartString) Then
                            Dim CH1 As String
                            Dim DegresW, DegresD As Integer
                            CH1 = Mid(UsartString, ComSign + 4, 1)

                            ' Each value byte is sent offset by one, so a byte of 26 means 25
                            ' degrees.
                            DegresW = Asc(Mid(UsartString, ComSign + 5, 1)) - 1
                            DegresD = Asc(Mid(UsartString, ComSign + 6, 1)) - 1
                            UsartString = Mid(UsartString, ComSign + 6, Len(UsartString) - ComSign + 5) 'Удаление всей строки до последней С
                            ch = False
                            ' The event fires only when the new value is within one degree of the
                            ' previous one, so an isolated spike is dropped; the stored value
                            ' still updates, and a second consistent reading gets through.
                            If (OldWholeDegres1 = DegresW Or OldWholeDegres1 = (DegresW - 1) Or OldWholeDegres1 = (DegresW + 1)) Then
                                RaiseEvent Temperature1(CH1 & CStr(DegresW))
                            End If
                            OldWholeDegres1 = DegresW
                        End If
                    ElseIf FlagUsart = "Y" Then
                        If (ComSign + 6) <= Len(UsartString) Then
                            Dim CH1 As String
                            Dim DegresW, DegresD As Integer
                            CH1 = Mid(UsartString, ComSign + 4, 1)

                            DegresW = Asc(Mid(UsartString, ComSign + 5, 1)) - 1
                            DegresD = Asc(Mid(UsartString, ComSign + 6, 1)) - 1
                            UsartString = Mid(UsartString, ComSign + 6, Len(UsartString) - ComSign + 6) 'Удаление всей строки до последней С
                            ch = False
                            If (OldWholeDegres2 = DegresW Or OldWholeDegres2 = (DegresW - 1) Or OldWholeDegres2 = (DegresW + 1)) Then
                                RaiseEvent Temperature2(CH1 & CStr(DegresW))
                            End If
                            OldWholeDegres2 = DegresW
                        End If
                    Else
                        ' An unknown type letter drops the buffer up to the "C" of "Com", so the
                        ' next search starts past this header.
                        UsartString = Mid(UsartString, ComSign + 1, Len(UsartString) - ComSign) 'Мусор удаляется до появления слова Сom
                    End If


                ElseIf ComSign > 0 Then 'Неправильная посылка
                End If
            End If

        Loop
    End Sub

    ''' <summary>
    ''' Device codes not listed here produce no event.
    ''' </summary>
    Private Sub Setcom(ByVal value As Integer)
        If value = 1 Then
            RaiseEvent KeyDown(KeyType.Prev)
        ElseIf value = 2 Then
            RaiseEvent KeyDown(KeyType.Nxt)
        ElseIf value = 3 Then
            RaiseEvent KeyDown(KeyType.Mode)
        ElseIf value = 4 Then
            RaiseEvent KeyDown(KeyType.ModePlus)
        ElseIf value = 20 Then
            RaiseEvent KeyDown(KeyType.VolDown)
        ElseIf value = 21 Then
            RaiseEvent KeyDown(KeyType.VolUp)
        ElseIf value = 22 Then
            RaiseEvent KeyDown(KeyType.EnCoderUp)
        ElseIf value = 23 Then
            RaiseEvent KeyDown(KeyType.EnCoderDown)
        ElseIf value = 24 Then
            RaiseEvent KeyDown(KeyType.Mute)
        ElseIf value = 135 Then
            RaiseEvent KeyDown(KeyType.PrevPlus)
        ElseIf value = 136 Then
            RaiseEvent KeyDown(KeyType.NxtPlus)
        End If
    End Sub

    Public Sub RadioRFSend(ByVal RF As Single, ByVal OnOff As Boolean)
        Dim [IF] As Integer = 10700
        Dim byte0(2) As Byte
        Dim Bit(39 - 16) As Byte
        Dim Temp(14) As Byte
        Dim NeedSend As Integer
        Dim LowBand, MidBand, HighBand As Int16
        Dim Koef As Integer
        ' RF arrives in MHz and becomes kHz; values outside 66000 to 108000 send nothing.
        RF = RF * 1000
        If RF >= 66000 And RF < 87500 Then
            Koef = 10
            LowBand = 1
            MidBand = 0
            HighBand = 0
        ElseIf RF >= 87500 And RF <= 108000 Then
            Koef = 100
            LowBand = 0
            MidBand = 0
            HighBand = 0
        Else
            Exit Sub
        End If
        Dim Tmp As Integer
        ' The intermediate frequency is added before dividing by the step; for 100 MHz, (10700 +
        ' 100000) / 100 = 1107, and the largest result, 9819 in the low band, fits in 14 bits.
        NeedSend = ([IF] + RF) / Koef
        ' Temp(1) to Temp(14) end up holding bits 0 to 13 of the divider, least significant first.
        Temp(1) = NeedSend Mod 2
        Tmp = NeedSend
        For i As Int16 = 13 To 1 Step -1
            NeedSend = NeedSend \ 2
            Temp(15 - i) = Math.Abs(CInt(NeedSend Mod 2 > 0))
        Next


        For i As Int16 = 1 To 14 Step +1
            Bit(i - 1) = Temp(i)
        Next

        Bit(14) = 0
        Bit(15) = 0
        Bit(16) = 0
        Bit(17) = 0
        ' Bits 14 to 23 are fixed control bits, apart from the three band flags.
        Bit(18) = 1
        Bit(19) = 0


        Bit(20) = LowBand
        Bit(21) = MidBand
        Bit(22) = HighBand
        Bit(23) = 1

        ' Each group of eight Bit entries is packed with its first entry as the byte's most
        ' significant bit; for 1107 the first byte is 202.
        For i As Int16 = 0 To 7 Step +1
            byte0(0) = byte0(0) + (Bit(7 - i)) * (2 ^ i)
        Next

        For i As Int16 = 8 To 15 Step +1
            byte0(1) = byte0(1) + (Bit(23 - i)) * (2 ^ (i - 8))
        Next

        For i As Int16 = 16 To 23 Step +1
            byte0(2) = byte0(2) + (Bit(39 - i)) * (2 ^ (i - 16))
        Next

        ' Frequency packet: the "ComT" header followed by the three packed bytes.
        serialPort.Write("C")
        serialPort.Write("o")
        serialPort.Write("m")
        serialPort.Write("T")
        serialPort.Write(byte0, 0, 3)
    End Sub

    ''' <summary>
    ''' Sends "ComA1"; AmpilerOff sends the same header with "0".
    ''' </summary>
    Public Sub AmpilerOn()
        serialPort.Write("C")
        serialPort.Write("o")
        serialPort.Write("m")
        serialPort.Write("A")
        serialPort.Write("1")
    End Sub
    Public Sub AmpilerOff()
        serialPort.Write("C")
        serialPort.Write("o")
        serialPort.Write("m")
        serialPort.Write("A")
        serialPort.Write("0")
    End Sub
End Class
