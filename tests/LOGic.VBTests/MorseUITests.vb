Imports System.IO
Imports System.Windows.Forms
Imports LANNONOR.LOGic.Morse
Imports LANNONORWindowsControls

Public Class MorseUITests

    ''' <summary>
    ''' Attached builds a fresh MorseUI on the same ini file and section, with no form, and returns
    ''' the Annunciator it configured. This is how the test reads back what the first control saved.
    ''' </summary>
    Private Shared Function Attached(ByVal file As String) As Annunciator
        Dim ui As New MorseUI.MorseUI()
        ui.configFileName = file
        ui.ConfigSection = "Keyer"
        ui.Init()
        Dim annunciator As New Annunciator()
        ui.SetMorseObj(annunciator)
        Return annunciator
    End Function

    <Fact>
    Public Sub PushesTheSettingsIntoTheAnnunciatorAndSavesThem()
        Dim file As String = Path.GetTempFileName()
        ' The asserted values fit FarnsworthWPM = WPM × (1 + Farnsworth/100). For example, 22 × (1
        ' + 50/100) = 33.
        IO.File.WriteAllLines(file, {"[Keyer]", "WPM=22", "Frequency=600", "Weight=10", "Farnsworth=50"})
        Dim form As New Form()
        Dim ui As New MorseUI.MorseUI()
        ui.configFileName = file
        ui.ConfigSection = "Keyer"
        form.Controls.Add(ui)
        form.Show()
        ' Init runs after the control is on a shown form and before the Annunciator is attached.
        ' SetMorseObj then pushes the loaded settings into it.
        ui.Init()
        Dim annunciator As New Annunciator()
        ui.SetMorseObj(annunciator)
        Assert.Equal({22.0, 10.0, 50.0, 33.0, 600.0}, {annunciator.Elements.WPM, annunciator.Elements.Weight, annunciator.Elements.Farnsworth, annunciator.Elements.FarnsworthWPM, annunciator.Frequency})

        ' Farnsworth WPM and percent stay in step, in the control and in the Annunciator.
        CType(ui.Controls.Find("spnFansworthWPM", True)(0), TrackBarSpinner).Value = 44
        ' Raising FarnsworthWPM to 44 at 22 WPM gives 44 / 22 − 1 = 100 percent. That percent is
        ' written back to both the spinner and the Annunciator.
        Assert.Equal(100D, CType(ui.Controls.Find("spnFarnsworthPercent", True)(0), TrackBarSpinner).Value)
        Assert.Equal(100.0, annunciator.Elements.Farnsworth)
        ' With the percent held at 100, changing WPM to 12 moves FarnsworthWPM to 12 × 2 = 24.
        CType(ui.Controls.Find("spnWPM", True)(0), TrackBarSpinner).Value = 12
        Assert.Equal(24.0, annunciator.Elements.FarnsworthWPM)
        Assert.Equal(24D, CType(ui.Controls.Find("spnFansworthWPM", True)(0), TrackBarSpinner).Value)

        ' The settings are written when the form closes, so the read-back comes only after Close.
        form.Close()
        Dim readBack As Annunciator = Attached(file)
        Assert.Equal({12.0, 100.0, 24.0}, {readBack.Elements.WPM, readBack.Elements.Farnsworth, readBack.Elements.FarnsworthWPM})
        IO.File.Delete(file)
    End Sub

End Class
