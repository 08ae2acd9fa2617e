' Test form that drives a RudderKeyRadioCntrol and shows its events. Each event handler passes its
' value to a helper that re-invokes itself on the form's thread when needed, then writes to a text
' box, the list box or the log file. Load opens Log.txt next to the executable before it creates
' the control, so Log events always find an open file. Disposed closes that file. The buttons call
' the control's radio and amplifier methods directly.
Imports RudderKeyRadioCntrol.RudderKeyRadioCntrol


Public Class Form1
    ''' <summary>
    ''' Holds the number from FreeFile as an Object, so every use converts it back with CInt.
    ''' </summary>
    Public fFile As Object
    Dim Filename As String
    Private Delegate Sub Temperature1Delegate(ByVal Info As Form, ByVal value As String)
    ''' <summary>
    ''' If the caller is not on the form's thread, Invoke runs this same method again on that thread
    ''' with the same arguments, and only that second pass touches TextBox2. The other helpers below
    ''' follow the same pattern.
    ''' </summary>
    Private Sub Temperature1(ByVal Info As Form, ByVal value As String)
        If Info.InvokeRequired Then
            Info.Invoke(New Temperature1Delegate(AddressOf Temperature1), Info, value)
        Else
            TextBox2.Text = value
        End If
    End Sub
    Private Delegate Sub Temperature2Delegate(ByVal Info As Form, ByVal value As String)
    Private Sub Temperature2(ByVal Info As Form, ByVal value As String)
        If Info.InvokeRequired Then
            Info.Invoke(New Temperature2Delegate(AddressOf Temperature2), Info, value)
        Else
            TextBox4.Text = value
        End If
    End Sub
    Private Delegate Sub KeyDelegate(ByVal Info As Form, ByVal value As KeyType)
    ''' <summary>
    ''' Turns the key code into a label for TextBox1 and then adds that label to the list box as
    ''' history.
    ''' </summary>
    Private Sub Keycom(ByVal Info As Form, ByVal value As KeyType)
        If Info.InvokeRequired Then
            Info.Invoke(New KeyDelegate(AddressOf Keycom), Info, value)
        Else
            If value = KeyType.Prev Then
                TextBox1.Text = "Prev"
            ElseIf value = KeyType.PrevPlus Then
                TextBox1.Text = "Prev+"
            ElseIf value = KeyType.Nxt Then
                TextBox1.Text = "Next"

            ElseIf value = KeyType.NxtPlus Then
                TextBox1.Text = "Next+"
            ElseIf value = KeyType.Mode Then
                TextBox1.Text = "Mode"
            ElseIf value = KeyType.ModePlus Then
                TextBox1.Text = "Mode+"
            ElseIf value = KeyType.EnCoderDown Then
                TextBox1.Text = "EnCoderDown "
            ElseIf value = KeyType.EnCoderUp Then
                TextBox1.Text = "EnCoderUp"
            ElseIf value = KeyType.VolDown Then
                TextBox1.Text = "VolDown"
            ElseIf value = KeyType.VolUp Then
                TextBox1.Text = "VolUp"
            ElseIf value = KeyType.Mute Then
                TextBox1.Text = "Mute"

            End If
            ' A KeyType not listed above leaves TextBox1 unchanged, so its previous text is added
            ' again.
            ListBox1.Items.Add(TextBox1.Text)

        End If
    End Sub
    Private Delegate Sub AccDelegate(ByVal Info As Form, ByVal U As System.Int32)
    Private Sub AccUValue(ByVal Info As Form, ByVal U As System.Int32)
        If Info.InvokeRequired Then
            Info.Invoke(New AccDelegate(AddressOf AccUValue), Info, U)
        Else
            ' Assigning the Integer to Text relies on implicit conversion to String.
            TextBox3.Text = U
        End If
    End Sub
    Private Delegate Sub LogDelegate(ByVal Info As Form, ByVal value As System.Int32)
    ''' <summary>
    ''' Writes each logged value as its number and its Chr character joined by an underscore. For
    ''' example, 65 becomes "65_A".
    ''' </summary>
    Private Sub LogValue(ByVal Info As Form, ByVal value As System.Int32)
        If Info.InvokeRequired Then
            Info.Invoke(New LogDelegate(AddressOf LogValue), Info, value)
        Else
            Dim s As String
            Dim t As String
            s = value
            t = Chr(value)
            s = s & "_" & t
            PrintLine(CInt(fFile), s)

        End If
    End Sub
    ''' <summary>
    ''' Declared WithEvents, so the Handles clauses below take effect only once Load assigns an
    ''' instance.
    ''' </summary>
    Public WithEvents KeyCon As RudderKeyRadioCntrol.RudderKeyRadioCntrol
    Private Sub KeyCon_AccU(ByVal U As Integer) Handles KeyCon.AccU
        AccUValue(Me, U)
    End Sub
    Private Sub KeyCon_KeyDown(ByVal KeyKode As RudderKeyRadioCntrol.RudderKeyRadioCntrol.KeyType) Handles KeyCon.KeyDown

        Keycom(Me, KeyKode)
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Button1 and Button2 send the same 101.7 value and differ only in the Boolean flag.
        KeyCon.RadioRFSend(101.7F, True)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        KeyCon.RadioRFSend(101.7F, False)
    End Sub

    Private Sub KeyCon_Log(ByVal Value As Integer) Handles KeyCon.Log
        LogValue(Me, Value)

    End Sub

    Private Sub KeyCon_Temperature1(ByVal Temperature As String) Handles KeyCon.Temperature1
        Temperature1(Me, Temperature)
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        KeyCon.AmpilerOn()
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        KeyCon.AmpilerOff()
    End Sub
    Private Sub KeyCon_Temperature2(ByVal Temperature As String) Handles KeyCon.Temperature2
        Temperature2(Me, Temperature)
    End Sub
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        ListBox1.Items.Clear()
    End Sub

    Private Sub Form1_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Closes the file number that Load opened, using the same CInt conversion.
        FileClose(CInt(fFile))
    End Sub

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim MModul As System.Reflection.Module
        MModul = System.Reflection.Assembly.GetExecutingAssembly().GetModules()(0)
        Filename = MModul.FullyQualifiedName
        ' Cuts the module path at its last directory separator and appends Log.txt, so
        ' dir\Test.exe becomes dir\Log.txt.
        Filename = Filename.Substring(0, Filename.LastIndexOf(IO.Path.DirectorySeparatorChar)) & IO.Path.DirectorySeparatorChar & "Log.txt"


        fFile = FreeFile()
        ' Output mode starts the log file empty on every run.
        FileOpen(CInt(fFile), Filename, OpenMode.Output)
        ' Created after the file is open, so the Log handler can write at once.
        KeyCon = New RudderKeyRadioCntrol.RudderKeyRadioCntrol(16)
    End Sub
End Class
