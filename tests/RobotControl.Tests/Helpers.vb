Imports System.Reflection

' Forms tests share the one UI and the stand-in ports: run them one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the forms as a user would: pumps the UI while waiting, and answers message boxes.
''' </summary>
Friend Module UI

    ''' <summary>
    ''' Pumps the UI until the condition holds or the time runs out; returns the condition.
    ''' </summary>
    Function WaitUntil(condition As Func(Of Boolean), Optional seconds As Double = 10) As Boolean
        Dim limit = Date.Now.AddSeconds(seconds)
        Do Until condition()
            If Date.Now > limit Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return True
    End Function

    Sub Pump(seconds As Double)
        WaitUntil(Function() False, seconds)
    End Sub

    ''' <summary>
    ''' Runs the action, then keeps pumping for the given time; every message box shown meanwhile
    ''' (on any thread) is closed, and its text is returned.
    ''' </summary>
    Function MessageBoxesDuring(action As Action, Optional seconds As Double = 0.5) As List(Of String)
        Dim texts As New List(Of String)
        Dim closer As New Timer With {.Interval = 50}
        AddHandler closer.Tick, Sub() texts.AddRange(CloseMessageBoxes())
        closer.Start()
        collecting += 1
        Try
            action()
            Pump(seconds)
        Finally
            collecting -= 1
            closer.Stop()
            closer.Dispose()
        End Try
        Return texts
    End Function

    ''' <summary>
    ''' Mono's message box window keeps its text in this field.
    ''' </summary>
    Private ReadOnly MessageBoxText As FieldInfo = GetType(MessageBox).GetNestedType("MessageBoxForm", BindingFlags.NonPublic).GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)

    ''' <summary>
    ''' Closes every message box open, on any thread; returns their texts.
    ''' </summary>
    Private Function CloseMessageBoxes() As List(Of String)
        Dim texts As New List(Of String)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If MessageBoxText.DeclaringType.IsInstanceOfType(f) AndAlso f.Visible Then
                texts.Add(CStr(MessageBoxText.GetValue(f)))
                f.DialogResult = DialogResult.OK
                f.Close()
            End If
        Next
        Return texts
    End Function

    Private collecting As Integer = 0

    ''' <summary>
    ''' A message box that no test waits for would stop the run for good: while the watchdog runs,
    ''' it closes such boxes, and Unexpected keeps their texts.
    ''' </summary>
    Function Watchdog() As Timer
        Dim timer As New Timer With {.Interval = 1000}
        AddHandler timer.Tick, Sub()
                                   If collecting = 0 Then Unexpected.AddRange(CloseMessageBoxes())
                               End Sub
        timer.Start()
        Return timer
    End Function

    Friend ReadOnly Unexpected As New List(Of String)

    ''' <summary>
    ''' Runs an action that shows a modal dialog; meanwhile the script runs at every tick of the
    ''' dialog's message loop until it returns True. Dialogs still open after two minutes are closed.
    ''' </summary>
    Sub WhileModal(script As Func(Of Boolean), action As Action)
        Dim done = False
        Dim limit = Date.Now.AddMinutes(2)
        Dim ticker As New Timer With {.Interval = 100}
        AddHandler ticker.Tick, Sub()
                                    If Not done Then done = script()
                                    If Date.Now < limit Then Return
                                    For Each f In Application.OpenForms.Cast(Of Form).Where(Function(w) w.Modal).ToList()
                                        f.Close()
                                    Next
                                End Sub
        ticker.Start()
        Try
            action()
        Finally
            ticker.Stop()
            ticker.Dispose()
        End Try
        Assert.True(done, "the dialog's script did not finish")
    End Sub

    ''' <summary>
    ''' The station stand-ins' program (built by stubs/run.sh, which runs the tests).
    ''' </summary>
    ReadOnly Property StationStub As String
        Get
            Return Environment.GetEnvironmentVariable("STATION_STUB")
        End Get
    End Property

End Module

''' <summary>
''' One station stand-in on a new pseudo-terminal pair: the program's end is the given port name
''' (/dev/ttyUSBn, in the private /dev that stubs/run.sh gives the tests), the station's end a
''' temporary name or the one given (then the pair links two ports, as a cable does).
''' </summary>
Friend Class StationStandIn
    Implements IDisposable

    Private ReadOnly m_Socat As Process
    Private m_Station As Process
    Private ReadOnly m_End As String
    Private ReadOnly m_Printed As New Text.StringBuilder
    Public ReadOnly Port As String

    Public Sub New(port As String, Optional stationArgs As String = Nothing, Optional stationEnd As String = Nothing)
        Me.Port = port
        m_End = If(stationEnd, IO.Path.Combine(IO.Path.GetTempPath(), "station-" & Guid.NewGuid().ToString("N")))
        m_Socat = Process.Start(New ProcessStartInfo("socat", "pty,link=" & port & ",raw,echo=0 pty,link=" & m_End & ",raw,echo=0") With {.UseShellExecute = False})
        If Not WaitUntil(Function() IO.File.Exists(port) AndAlso IO.File.Exists(m_End), 5) Then Throw New InvalidOperationException("socat made no " & port)
        If stationArgs IsNot Nothing Then StartStation(stationArgs)
    End Sub

    Public Sub StartStation(stationArgs As String)
        m_Station = Process.Start(New ProcessStartInfo("mono", """" & StationStub & """ " & m_End & " " & stationArgs) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' The stand-in prints its first line once the port is open.
        Dim output = m_Station.StandardOutput
        If Not output.ReadLineAsync().Wait(30000) Then Throw New InvalidOperationException("the station stand-in did not start on " & Port)
        Threading.Tasks.Task.Run(Sub()
                                     Dim line = output.ReadLine()
                                     Do Until line Is Nothing
                                         SyncLock m_Printed
                                             m_Printed.AppendLine(line)
                                         End SyncLock
                                         line = output.ReadLine()
                                     Loop
                                 End Sub)
    End Sub

    ''' <summary>
    ''' What the station has printed so far: each request and reply.
    ''' </summary>
    Public Function Printed() As String
        SyncLock m_Printed
            Return m_Printed.ToString()
        End SyncLock
    End Function

    ''' <summary>
    ''' Writes raw bytes from the station's end, as a station would, each chunk on its own.
    ''' </summary>
    Public Sub WriteFromStation(ParamArray chunks As Byte()())
        Using output As New IO.FileStream(m_End, IO.FileMode.Open, IO.FileAccess.Write, IO.FileShare.ReadWrite)
            For Each chunk In chunks
                output.Write(chunk, 0, chunk.Length)
                output.Flush()
                Threading.Thread.Sleep(150)
            Next
        End Using
    End Sub

    Public Sub StopStation()
        If m_Station IsNot Nothing AndAlso Not m_Station.HasExited Then m_Station.Kill()
        m_Station?.WaitForExit()
        m_Station = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        StopStation()
        If Not m_Socat.HasExited Then m_Socat.Kill()
        m_Socat.WaitForExit()
        ' Killed, socat leaves its links behind, and a new pair may reuse their ptys.
        IO.File.Delete(Port)
        IO.File.Delete(m_End)
    End Sub

End Class

''' <summary>
''' A test with the main window open, as the program starts it; closed after the test.
''' </summary>
Public MustInherit Class MainWindowTest
    Implements IDisposable

    Protected ReadOnly form As New FormTestLibrary

    Private ReadOnly watchdog As Timer = UI.Watchdog()

    Protected Sub New()
        form.Show()
        Application.DoEvents()
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        form.Close()
        form.Dispose()
        watchdog.Dispose()
        Dim texts = Unexpected.ToList()
        Unexpected.Clear()
        Assert.Empty(texts)
    End Sub

    Protected ReadOnly Property Panel As ControlPortConfig
        Get
            Return CType(form.panelPortConfig.Controls(0), ControlPortConfig)
        End Get
    End Property

    ''' <summary>
    ''' Picks the port from the list, as the user does, and presses Connect.
    ''' </summary>
    Protected Sub ConnectTo(port As String)
        form.myLoadSerialPorts()
        form.cbSerialPorts.SelectedItem = port
        form.ButConnect.PerformClick()
    End Sub

End Class
