Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports LANNONOR.Sound
Imports TorbeTo

Public Class SoundControlsTests
    ''' <summary>
    ''' The host's order: the control on a shown form, init (reads the settings), then the queue.
    ''' </summary>
    Private Shared Function Host(ini As String, q As PlayQueue) As SoundControls
        Dim f As New Form
        Dim c As New SoundControls With {.configFileName = ini, .ConfigSection = "Sound"}
        f.Controls.Add(c)
        f.Show()
        ' Here init reads the settings before the queue is attached. SetLANNONORSoundObj must
        ' therefore pass the control values on, which the Volume and Pan assertions check.
        c.init()
        c.SetLANNONORSoundObj(q)
        Return c
    End Function

    <Fact>
    Public Sub SettingsSavedWhenTheWindowGoesAreReadBackAndReachTheQueue()
        ' GetTempFileName creates an empty file, so the first Host starts from defaults.
        Dim ini As String = Path.GetTempFileName()
        Using q As New PlayQueue()
            Dim c = Host(ini, q)
            CType(c.Controls("TrackBarVolume"), TrackBar).Value = 35
            CType(c.Controls("TrackBarPan"), TrackBar).Value = -20
            ' Index 1 needs at least two entries in PlayDevices.
            CType(c.Controls("comboboxDevice"), ComboBox).SelectedIndex = 1
            c.ParentForm.Close()
            ' On close, exactly these three lines are written in this order under [Sound]. The
            ' device is stored by the DriverGUID of PlayDevices(1), so the combo index and the
            ' PlayDevices index must line up.
            Assert.Equal({"[Sound]", "Volume=35", "Pan=-20", "DeviceGUID=" & CType(q.PlayDevices(1), PlayQueue.PlayDeviceInfo).DriverGUID}, File.ReadAllLines(ini))

            ' The same queue is reused. Volume 35 and Pan −20 on it must now come from the values
            ' read back into the new control.
            c = Host(ini, q)
            Assert.Equal(35, CType(c.Controls("TrackBarVolume"), TrackBar).Value)
            Assert.Equal(-20, CType(c.Controls("TrackBarPan"), TrackBar).Value)
            Assert.Equal(1, CType(c.Controls("comboboxDevice"), ComboBox).SelectedIndex)
            Assert.Equal(35, q.Volume)
            Assert.Equal(-20, q.Pan)
            c.ParentForm.Close()
        End Using
        File.Delete(ini)
    End Sub

    <Fact>
    Public Sub NoSoundDeviceShowsThePlaceholderAndADeviceThatArrivesIsListed()
        Dim ini As String = Path.GetTempFileName()
        Using q As New PlayQueue()
            ' The list LoadPlayDevices makes when no playback device is present.
            q.PlayDevices.Clear()
            ' The placeholder's Description is matched text for text, including its spelling, by
            ' the assertion below.
            q.PlayDevices.Add(New PlayQueue.PlayDeviceInfo With {.Description = "(sound not availale)"})
            Dim c = Host(ini, q)
            Dim combo = CType(c.Controls("comboboxDevice"), ComboBox)
            Assert.Equal("(sound not availale)", combo.Text)

            c.NeedToRebuildCombo = True
            ' OnMouseDown is protected, so reflection is used to simulate a click. With
            ' NeedToRebuildCombo set, the click rebuilds the list from the devices present.
            GetType(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(combo, {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})
            ' After the rebuild the placeholder is gone. The combo lists two entries and selects
            ' the Windows default device.
            Assert.Equal(2, combo.Items.Count)
            Assert.Equal("Windows Default Sound Device", combo.Text)
            c.ParentForm.Close()
        End Using
        ' The ini file is deleted only after the queue has been disposed at End Using.
        File.Delete(ini)
    End Sub
End Class
