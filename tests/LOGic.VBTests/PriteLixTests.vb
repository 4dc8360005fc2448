Imports System.Diagnostics
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports ComPortControls
Imports LANNONOR.ComPort
Imports LANNONOR.LOGic.PriteLix
Imports vbAccelerator.Components.Controls

Public Class PriteLixTests
    ''' <summary>
    ''' The host's order: the control on a shown form, the queue, then init. COM65 (a pty, through
    ''' the WSC stand-in) is added to the port list as PortInfo lists a port that opens.
    ''' </summary>
    Private Shared Function Host(ini As String, q As LANNONOR.LOGic.Sound.PlayQueue) As PriteLix
        ' The form size is fixed so the layout of the PriteLix control is the same on every run.
        Dim f As New Form With {.Width = 340, .Height = 360}
        Dim c As New PriteLix With {.configFileName = ini, .ConfigSection = "PTT"}
        f.Controls.Add(c)
        Dim row As New IconComboItem With {.Text = "COM65"}
        row.SubItems.Add(New IconComboSubItem With {.Text = ""})
        ' The COM65 row is added last. Later, selecting Items.Count − 1 picks it, and index 0
        ' stays the entry that clears the port.
        Port(c).Items.Add(row)
        f.Show()
        ' The queue is attached before init. This lets init hand the saved port and line to the
        ' queue, which the second Host call's assertions depend on.
        c.SetLANNONORSoundPTTObj(q)
        c.init()
        Return c
    End Function

    Private Shared Function Port(c As PriteLix) As PromptPort
        ' Port finds the child by its name "PromptPort1". Renaming that control makes the cast
        ' fail with a null reference.
        Return CType(c.Controls("PromptPort1"), PromptPort)
    End Function

    <Fact>
    Public Sub EachPortOrLineChangeSetsUpTheQueueAndTheChoiceIsReadBack()
        ' A unique directory per run keeps the pty link and the ini file from colliding with other
        ' runs.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "pritelix" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        ' Standard input and output are redirected so the far end of the pty stays with this
        ' process and not the test console.
        Dim socat = Process.Start(New ProcessStartInfo("socat", "pty,raw,echo=0,link=" & dir & "/dev STDIO") With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
        ' This waits up to 100 × 50 ms = 5 s for the link to appear, then goes on either way.
        For n = 1 To 100
            If File.Exists(dir & "/dev") Then Exit For
            Thread.Sleep(50)
        Next
        Environment.SetEnvironmentVariable("WSC_COM65", dir & "/dev")
        Dim ini As String = Path.Combine(dir, "ptt.ini")
        Try
            Using q As New LANNONOR.LOGic.Sound.PlayQueue()
                Dim c = Host(ini, q)
                Dim line = CType(c.Controls("PromptLine1"), PromptLine)
                ' Choosing a line while no port is selected leaves pttPort empty, so the line
                ' alone does not set up the queue.
                line.Value = SerialLines.DTR
                Assert.Equal("", q.pttPort)
                ' Selecting the port applies the line chosen earlier, so DTR reaches the queue
                ' together with COM65.
                Port(c).SelectedIndex = Port(c).Items.Count - 1
                Assert.Equal({"COM65", "DTR"}, {q.pttPort, q.pttLine.ToString()})
                line.Value = SerialLines.RTS
                Assert.Equal({"COM65", "RTS"}, {q.pttPort, q.pttLine.ToString()})
                Port(c).SelectedIndex = 0
                Assert.Equal("", q.pttPort)

                ' Both the port choice and the sound settings (one section) are saved and read back.
                Port(c).SelectedIndex = Port(c).Items.Count - 1
                CType(c.Controls("SoundControls1").Controls("TrackBarVolume"), TrackBar).Value = 35
                c.ParentForm.Close()
                ' The queue is reset to no port and no line. Any values seen after the second Host
                ' call can then only come from the ini file.
                q.Setup("", SerialLines.none)
                c = Host(ini, q)
                Assert.Equal({"COM65", "RTS", "35"}, {q.pttPort, q.pttLine.ToString(), q.Volume.ToString()})
                c.ParentForm.Close()
            End Using
        Finally
            ' The Finally block kills socat and removes the directory even when an assertion
            ' fails.
            socat.Kill()
            socat.WaitForExit()
            Directory.Delete(dir, True)
        End Try
    End Sub
End Class
