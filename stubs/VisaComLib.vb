' Stand-in for the VISA COM library (VisaComLib), which cannot be had here: a session opened at an
' address talks to the simulated counter of SimulatedCounter.vb instead of an instrument on a GPIB bus.
' It holds only the members that the program calls.
Namespace VisaComLib

    Public Enum AccessMode
        NO_LOCK = 0
    End Enum

    '-------------------------------------------------------------
    ' Opens a session to the instrument at an address
    '-------------------------------------------------------------
    Public Class ResourceManager
        Public Function Open(ByVal address As String, ByVal mode As AccessMode, ByVal openTimeout As Integer, ByVal options As String) As IMessage
            Dim instrument As SimulatedCounter = SimulatedCounter.At(address)
            If instrument Is Nothing Then
                Throw New ArgumentException("No instrument answers at address " & address & ".")
            End If
            Return New IMessage(instrument)
        End Function
    End Class

    '-------------------------------------------------------------
    ' A session to one instrument; the replies it sends wait in
    ' the instrument until they are read
    '-------------------------------------------------------------
    Public Class IMessage
        ' Milliseconds that a read waits for a reply
        Public Property Timeout As Integer = 2000
        Private ReadOnly instrument As SimulatedCounter
        Private closed As Boolean = False

        Friend Sub New(ByVal instrument As SimulatedCounter)
            Me.instrument = instrument
        End Sub

        ' Device clear: drops the replies that were not read
        Public Sub Clear()
            CheckOpen()
            instrument.Replies.Clear()
        End Sub

        Public Sub Close()
            closed = True
        End Sub

        Friend Sub Write(ByVal command As String)
            CheckOpen()
            instrument.Execute(command)
        End Sub

        Friend Function Read() As String
            CheckOpen()
            If instrument.Replies.Count = 0 Then
                System.Threading.Thread.Sleep(Timeout)
                Throw New TimeoutException("Timeout expired before a reply came (" & Timeout & " ms).")
            End If
            Return instrument.Replies.Dequeue()
        End Function

        Private Sub CheckOpen()
            If closed Then Throw New InvalidOperationException("The session is closed.")
        End Sub
    End Class

    '-------------------------------------------------------------
    ' Writes commands and reads replies as strings over a session
    '-------------------------------------------------------------
    Public Class FormattedIO488
        Public Property IO As IMessage

        Public Sub WriteString(ByVal data As String)
            IO.Write(data)
        End Sub

        Public Function ReadString() As String
            Return IO.Read()
        End Function
    End Class

    Public Class FormattedIO488Class
        Inherits FormattedIO488
    End Class

End Namespace
