Public Class diaPolarOptions
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Settings go straight into the shared ucPolarMap values; Cancel leaves them unchanged.
        ucPolarMap.ScaleDb = nudDBOffset.Value
        ucPolarMap.ColorScheme = cbColorScheme.SelectedIndex
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' The box accepts -6 to 6 in 0.5 steps; a ScaleDb outside that range throws here.
        nudDBOffset.Value = ucPolarMap.ScaleDb
        cbColorScheme.SelectedIndex = ucPolarMap.ColorScheme
        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
