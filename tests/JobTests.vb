Imports Xunit

' The jobs of the window, run as Main runs it: the form shown, its buttons clicked.
Public Class JobTests

    <Fact>
    Public Sub StartListsTheInstructions()
        Using form As New VISAExample
            form.Show()
            ' Items are compared in order, and the empty string stands for the blank line between
            ' the two paragraphs.
            Assert.Equal(New Object() {"This program uses the MEASure?, READ?, and ", "FETCh? commands to make measurements.", "",
                                       "Connect a 1kHz signal to Ch 1 and 2;", "then click on 'Make Measurements' button."},
                         form.List1.Items.Cast(Of Object)().ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub MakeMeasurementsListsTheReadingsOfTheSignal()
        ' The simulated counter reads these settings only when it is created, so they are set
        ' before the form is made.
        Environment.SetEnvironmentVariable("SIGNAL_FREQUENCY", "2500")
        Environment.SetEnvironmentVariable("SIGNAL_DELAY", "0.0001")
        Using form As New VISAExample
            form.Show()
            form.GetReadings.PerformClick()
            Dim items = form.List1.Items.Cast(Of String)().ToList()
            ' The number at the end of the line so many lines below a heading
            Dim reading = Function(heading As String, below As Integer) Double.Parse(items(items.IndexOf(heading) + below).Split(" "c).Last(), Globalization.CultureInfo.InvariantCulture)
            ' With the trigger level at 0, channel 1 rises at 0 and channel 2 first rises at the
            ' delay, 0.0001 s, so the interval equals the delay.
            Assert.Equal(0.0001, reading("Time Interval Measurement (MEASure?):", 1), 9)
            Assert.Equal(2500, reading("Frequency Measurement (READ?):", 1), 6)
            Assert.Equal(2500, reading("Frequency/Period Measurement (FETCh?):", 1), 6)
            ' The period is one cycle of 2500 Hz, 1/2500 = 0.0004 s. Its inverse gives the
            ' frequency checked on the two lines above.
            Assert.Equal(0.0004, reading("Frequency/Period Measurement (FETCh?):", 2), 9)
            Assert.Equal("DONE!", items.Last())
        End Using
    End Sub

End Class
