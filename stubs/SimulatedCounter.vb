' Stand-in for the 53131A/53132A counter on the GPIB bus, which cannot be had here: it answers the
' SCPI commands that the program sends, with readings taken from a simulated sine signal on
' channels 1 and 2. Its settings are environment variables (see the README): COUNTER_ADDRESS,
' COUNTER_IDN, SIGNAL_FREQUENCY (Hz), SIGNAL_DELAY (channel 2 behind channel 1, s) and
' SIGNAL_AMPLITUDE (V).
Friend Class SimulatedCounter
    ' Replies waiting to be read, each ending in a line feed
    Friend ReadOnly Replies As New Queue(Of String)

    Private ReadOnly Identity As String = Setting("COUNTER_IDN", "SIMULATED,53131A,0,1.0")
    Private ReadOnly Frequency As Double = Val(Setting("SIGNAL_FREQUENCY", "1000"))
    Private ReadOnly Delay As Double = Val(Setting("SIGNAL_DELAY", "0"))
    Private ReadOnly Amplitude As Double = Val(Setting("SIGNAL_AMPLITUDE", "1"))
    Private ReadOnly Errors As New Queue(Of String)
    ' Trigger level in volts, the same on both channels
    Private Level As Double = 0
    ' Event status register; bit 0 is operation complete
    Private EventStatus As Integer = 0
    ' Period of the last reading, Nothing when none was taken
    Private Period As Double?

    '-------------------------------------------------------------
    ' The counter at an address, or Nothing where none answers
    '-------------------------------------------------------------
    Friend Shared Function At(ByVal address As String) As SimulatedCounter
        If String.Equals(address, Setting("COUNTER_ADDRESS", "GPIB0::3"), StringComparison.OrdinalIgnoreCase) Then
            Return New SimulatedCounter
        End If
        Return Nothing
    End Function

    Private Shared Function Setting(ByVal name As String, ByVal fallback As String) As String
        Dim value As String = Environment.GetEnvironmentVariable(name)
        Return If(String.IsNullOrEmpty(value), fallback, value)
    End Function

    '-------------------------------------------------------------
    ' Carries out one command; headers match without regard to case
    '-------------------------------------------------------------
    Friend Sub Execute(ByVal command As String)
        Dim parts() As String = command.Trim().Split(New Char() {" "c}, 2)
        Select Case parts(0).ToUpperInvariant()
            Case "*IDN?"
                Replies.Enqueue(Identity & vbLf)
            Case "*RST"
                Level = 0
                Period = Nothing
            Case "*CLS"
                Errors.Clear()
                EventStatus = 0
            Case "*SRE", "*ESE", "STATUS:PRESET", "CONFIGURE:VOLTAGE:FREQUENCY"
            Case "SENSE:EVENT1:LEVEL:ABSOLUTE"
                Level = Val(parts(1))
            Case "MEASURE:VOLTAGE:TINTERVAL?"
                Dim start As Double? = Edge(0, 0)
                If start.HasValue Then Reply(Edge(Delay, start.Value) - start)
            Case "READ?"
                Initiate()
                Reply(1 / Period)
            Case "INITIATE"
                Initiate()
            Case "*OPC"
                If Period.HasValue Then EventStatus = EventStatus Or 1
            Case "*ESR?"
                Replies.Enqueue("+" & EventStatus & vbLf)
                EventStatus = 0
            Case "FETCH:FREQUENCY?"
                Reply(1 / Period)
            Case "FETCH:PERIOD?"
                Reply(Period)
            Case "SYSTEM:ERROR?"
                Replies.Enqueue(If(Errors.Count > 0, Errors.Dequeue(), "+0,""No error""") & vbLf)
            Case Else
                Errors.Enqueue("-113,""Undefined header""")
        End Select
    End Sub

    ' Takes a reading: the time from a rising edge on channel 1 to the one after it
    Private Sub Initiate()
        Period = Edge(0, 0, 1) - Edge(0, 0)
    End Sub

    ' Sends a reading; with no reading there is no reply
    Private Sub Reply(ByVal value As Double?)
        If value.HasValue Then
            Replies.Enqueue(value.Value.ToString("+0.00000000000000E+000;-0.00000000000000E+000", Globalization.CultureInfo.InvariantCulture) & vbLf)
        End If
    End Sub

    '-------------------------------------------------------------
    ' Time of the first rising crossing of the trigger level at or
    ' after a time (or the one so many cycles later), on a channel
    ' that lags channel 1 by delay; Nothing when the signal never
    ' reaches the level
    '-------------------------------------------------------------
    Private Function Edge(ByVal delay As Double, ByVal after As Double, Optional ByVal later As Integer = 0) As Double?
        If Math.Abs(Level) >= Amplitude Then Return Nothing
        Dim phase As Double = Math.Asin(Level / Amplitude) / (2 * Math.PI)
        Return delay + (Math.Ceiling((after - delay) * Frequency - phase) + later + phase) / Frequency
    End Function
End Class
