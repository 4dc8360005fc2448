Imports System.Drawing
Imports System.Windows.Forms
Imports LANNONOR.ToolTip

Public Class ManualToolTipTests
    ''' <summary>
    ''' Host puts a 120×30 button at (20,20) inside whatever parent the test passes in. The test
    ''' therefore decides whether the button's parent is a Form or some other container.
    ''' </summary>
    Private Shared Function Host(parent As Control) As Button
        Dim b As New Button With {.Bounds = New Rectangle(20, 20, 120, 30)}
        parent.Controls.Add(b)
        Return b
    End Function

    <Fact>
    Public Sub CreateShowAndDestroyOnAForm()
        Using f As New Form With {.StartPosition = FormStartPosition.Manual, .Bounds = New Rectangle(100, 100, 300, 200)}
            Dim b = Host(f)
            ' The form is shown before the tooltip is created and shown. This way the button has a
            ' live window for CreateToolTip and Show to work against.
            f.Show()
            Dim tip As New ManualToolTip With {.TipText = "tip", .Title = "title", .Icon = ManualToolTip.ttIconType.TTIconInfo, .PopupOnDemand = True}
            tip.CreateToolTip(b)
            tip.Show(10, 10, b)
            ' This test asserts nothing. It passes as long as Create, Show and Destroy all run in
            ' that order without throwing.
            tip.Destroy()
        End Using
    End Sub

    <Fact>
    Public Sub ShowRefusesAParentThatIsNeitherFormNorUserControl()
        ' A Panel sits between the form and the button here. Show is expected to throw for this
        ' layout.
        Using f As New Form, p As New Panel
            f.Controls.Add(p)
            Dim b = Host(p)
            Dim tip As New ManualToolTip With {.TipText = "tip"}
            tip.CreateToolTip(b)
            Assert.Throws(Of Exception)(Sub() tip.Show(1, 1, b))
            ' A click on the control afterwards finds no close handler left behind.
            GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(b, {New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)})
        End Using
    End Sub
End Class
