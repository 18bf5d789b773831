Option Strict Off
Option Explicit On
Imports VisaComLib
Imports AgilentRMLib
Imports Microsoft.VisualBasic.Compatibility
Imports System.Windows.Forms

' This example program initializes, makes a measurement, and closes a GPIB counter.
' Program uses summary modes of the GPIB SCPI measure command.
' This program requires VISA 2.1 or VISA 2.6.
Public Class VISAExample
    Inherits System.Windows.Forms.Form

    Dim io_mgr As VisaComLib.ResourceManager
    Dim Counter As VisaComLib.FormattedIO488
    Dim addr As String
    Dim ReturnedData As String
    Dim connected As Boolean = False

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Windows Forms and COM objects need a single-threaded apartment.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()
        System.Windows.Forms.Application.Run(New VISAExample)
    End Sub

    '-------------------------------------------------------------
    ' Initialize the program
    '-------------------------------------------------------------
    Private Sub VISAExample_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        With List1.Items
            .Add("This program uses the MEASure?, READ?, and ")
            .Add("FETCh? commands to make measurements.")
            .Add("")
            .Add("Connect a 1kHz signal to Ch 1 and 2;")
            .Add("then click on 'Make Measurements' button.")
        End With
    End Sub

    '-------------------------------------------------------------
    ' Open and initialize a VISA session and run the example
    '-------------------------------------------------------------
    Private Sub RunProgram()
        Try
            ' Open a VISA session to the specified device address 
            io_mgr = New AgilentRMLib.SRMClsClass

            ' Counter is the Globally-defined Formatted I/O object
            Counter = New VisaComLib.FormattedIO488Class
            addr = UCase(ioType.Text)

            'counter uses the Globally defined formatted I/O obeject, IO is defined
            ' as an IMessage obeject and is used by io_mgr as a return value.
            'add NULL to make format complete
            connected = False
            Counter.IO = io_mgr.Open(addr, CType(-1, VisaComLib.AccessMode), -1, "")
            ' This is set only after Open succeeds, so the Catch blocks touch Counter.IO only when
            ' a session exists.
            connected = True

            ' Set the I/O timeout to 2sec
            Counter.IO.Timeout = 2000

            ' Initialize the counter, and check ID string
            With Counter
                .WriteString("*IDN?")
                ReturnedData = .ReadString
            End With
            ' Strips the reply from its first line feed to the end. If the reply is 10 characters
            ' with the line feed last, InStr gives 10, so Remove(9, 1) drops that one character. A
            ' reply with no line feed makes InStr return 0, so Remove(-1, ...) throws and the
            ' Catch ends the program.
            ReturnedData = ReturnedData.Remove(InStr(ReturnedData, vbLf) - 1, Len(ReturnedData) - InStr(ReturnedData, vbLf) + 1)

            ' InStr returns a position, or 0 when not found. Or-ing the two positions gives a
            ' nonzero value if either model string is present, and Option Strict Off lets that be
            ' read as True.
            If (InStr(ReturnedData, "53131A") Or InStr(ReturnedData, "53132A")) Then
                List1.Items.Clear()
                List1.Items.Add("Instrument ID is:")
                List1.Items.Add(ReturnedData)
            Else
                MsgBox("Incorrect GPIB address selected; use the correct address!")
                Counter.IO.Close()
                Exit Sub
            End If

            List1.Items.Add("")
            List1.Items.Add("Making measurements; please wait!")
            List1.Refresh()

            ' Reset, clear status, set ESE & SRE to zero
            With Counter
                ' *CLS empties the status registers and error queue, so later SYSTem:ERRor? and
                ' *ESR? replies come only from this run. With SRE and ESE at 0 no service request
                ' is raised, so completion has to be found by polling.
                .WriteString("*RST")
                .WriteString("*CLS")
                .WriteString("*SRE 0")
                .WriteString("*ESE 0")
                .WriteString("STATus:PRESet")
            End With

            'Carry out each of the measurements
            Measure()
            Check_Error("Measure")
            ConfRead()
            Check_Error("ConfRead")
            InitFetch()
            Check_Error("InitFetch")

            ' Done, close down formatted I/O session
            List1.Items.Add("")
            List1.Items.Add("DONE!")
            Counter.IO.Close()

            ' Set focus to end program button
            EndProg.Focus()

        Catch excpt As Exception
            MsgBox(excpt.ToString)
            If connected Then
                ' Clear before Close so that pending I/O is dropped before the session ends.
                Counter.IO.Clear()
                Counter.IO.Close()
            End If
            End
        End Try
    End Sub

    '-------------------------------------------------------------
    ' Time interval measurement using MEASure?
    '-------------------------------------------------------------
    Private Sub Measure()
        Try
            ' Carry out the Measure (INIT & SENSE & INPUT SYSTEMS) summary mode measurement
            List1.Items.Clear()
            List1.Items.Add("Time Interval Measurement (MEASure?):")
            ' Raised from 2 s because the query does not answer until the measurement finishes. It
            ' is set back to 2000 after the read.
            Counter.IO.Timeout = 4000
            With Counter
                .WriteString("MEASure:VOLTage:TINTerval? (@1),(@2)")
                ReturnedData = .ReadString
            End With
            ReturnedData = ReturnedData.Remove(InStr(ReturnedData, vbLf) - 1, Len(ReturnedData) - InStr(ReturnedData, vbLf) + 1)
            Counter.IO.Timeout = 2000
            List1.Items.Add(ReturnedData)

        Catch excpt As Exception
            MsgBox(excpt.ToString)
            If connected Then
                Counter.IO.Clear()
                Counter.IO.Close()
            End If
            End
        End Try
    End Sub
    '-------------------------------------------------------------
    ' Frequency measurement using CONFigure and READ?
    '-------------------------------------------------------------
    Private Sub ConfRead()
        Try

            ' Carry out the Configure & READ summary mode measurement
            List1.Items.Add("")
            List1.Items.Add("Frequency Measurement (READ?):")
            ' Same longer timeout as in Measure, because READ? blocks until a reading is taken.
            Counter.IO.Timeout = 4000
            With Counter
                'Frequency in 53131A & 53132A measurement setup & measurement:
                .WriteString("CONFigure:VOLTage:FREQuency (@1)")
                .WriteString("SENSe:EVENT1:LEVEl:ABSolute .05V")
                .WriteString("READ?")
                ReturnedData = .ReadString
            End With
            ReturnedData = ReturnedData.Remove(InStr(ReturnedData, vbLf) - 1, Len(ReturnedData) - InStr(ReturnedData, vbLf) + 1)
            Counter.IO.Timeout = 2000
            List1.Items.Add(ReturnedData)
        Catch excpt As Exception
            MsgBox(excpt.ToString)
            If connected Then
                Counter.IO.Clear()
                Counter.IO.Close()
            End If
            End
        End Try
    End Sub

    Private Sub InitFetch()
        Try
            ' Carry out the INIT & FETCH measurement in order
            List1.Items.Add("")
            List1.Items.Add("Frequency/Period Measurement (FETCh?):")
            With Counter
                'Frequency in 53131A & 53132A measurement setup & measurement:
                .WriteString("CONFigure:VOLTage:FREQuency (@1)")
                ' The trigger level is negative here, while ConfRead uses +0.05 V.
                .WriteString("SENSe:EVENT1:LEVEl:ABSolute -.05V")
                .WriteString("INITiate")
                .WriteString("*OPC")
            End With

            ' Wait for completion, then fetch both the frequncy and period
            Dim timeout As Integer = 60000
            ' 60000 ms gives the measurement a 60 second deadline before the wait gives up.
            Dim currentTime As Long = Environment.TickCount
            Dim endTime As Long = currentTime + timeout
            ' Seeded with "0" so the loop polls at least once.
            ReturnedData = "0"

            ' Wait until *OPC is complete (complete the measurement)
            While (Val(ReturnedData) = 0)
                With Counter
                    .WriteString("*ESR?")
                    ReturnedData = .ReadString
                End With
                currentTime = Environment.TickCount
                ' On timeout this returns without fetching, and RunProgram still goes on to call
                ' Check_Error.
                If currentTime > endTime Then
                    MsgBox("Measurement Timed Out")
                    Counter.WriteString("*CLS")
                    Exit Sub
                End If
            End While

            ' FETCH frequency here
            With Counter
                ' FETCh? reads results from the completed acquisition without starting a new
                ' measurement, so frequency and period come from the same reading.
                .WriteString("FETCh:FREQuency?")
                ReturnedData = .ReadString
            End With
            ReturnedData = ReturnedData.Remove(InStr(ReturnedData, vbLf) - 1, Len(ReturnedData) - InStr(ReturnedData, vbLf) + 1)
            List1.Items.Add("Frequency: " & ReturnedData)
            ' FETCH period here
            With Counter
                .WriteString("FETCh:PERiod?")
                ReturnedData = .ReadString
            End With

            ReturnedData = ReturnedData.Remove(InStr(ReturnedData, vbLf) - 1, Len(ReturnedData) - InStr(ReturnedData, vbLf) + 1)
            List1.Items.Add("Period: " & ReturnedData)
        Catch excpt As Exception
            MsgBox(excpt.ToString)
            If connected Then
                Counter.IO.Clear()
                Counter.IO.Close()
            End If
            End
        End Try
    End Sub

    '-------------------------------------------------------------
    ' At this point, we do SYST:ERR? to check for instrument
    ' errors.  If errors exist, we display them one by one until
    ' SYST:ERR? returns zero (No error).
    '
    ' Some Error messages can't be checked during normal
    ' measurements because they will cause data handshanking
    ' and communications protocol problems if they are read
    ' with SYST:ERR?  So only use Check_Error for debug help.
    '-------------------------------------------------------------
    Public Sub Check_Error(ByVal msg As String)
        Dim errnum As Integer
        Dim errstr As String

        Try
            With Counter
                .WriteString("SYSTem:ERRor?")
                errstr = .ReadString
            End With
            ' Val reads only the leading number of a reply such as +0,"No error". An error number
            ' of 0 means the error queue is empty.
            errnum = Val(errstr)

            Dim errfound As Boolean = False
            ' Reads the queue until it returns 0, showing one message box for each queued error.
            While errnum
                errfound = True
                Dim errmsg As String = "Error in: " & msg & vbLf
                errmsg = errmsg & "Error Number: " & Str(errnum) & vbLf & "Error Message: " & errstr
                MsgBox(errmsg)
                With Counter
                    .WriteString("SYSTem:ERRor?")
                    errstr = .ReadString
                End With
                errnum = Val(errstr)
            End While

            ' errfound is set only if at least one error was read. In that case any error stops the
            ' whole program.
            If errfound Then
                Counter.WriteString("*CLS")
                Counter.IO.Close()
                End
            End If

        Catch excpt As Exception
            MsgBox(excpt.ToString)
            If connected Then
                Counter.IO.Clear()
                Counter.IO.Close()
            End If
            End
        End Try
    End Sub

    '-------------------------------------------------------------
    ' End the program
    '-------------------------------------------------------------
    Sub End_Prog()
        End
    End Sub
    Private Sub GetReadings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GetReadings.Click
        List1.Items.Clear()
        Call RunProgram()
    End Sub

    Private Sub EndProg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EndProg.Click
        Call End_Prog()
    End Sub

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click

    End Sub

    Private Sub ioType_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ioType.TextChanged

    End Sub
End Class
