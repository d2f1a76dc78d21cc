''' <summary>
''' Each swatch click writes both gradient values under HKCU\Software\Evteren at once. OK and Apply
''' do not save anything, and there is no undo.
''' </summary>
Public Class Clock_Options

    ''' <summary>
    ''' Loading reads nothing from the registry, so no swatch is marked as the currently stored
    ''' gradient when the form opens.
    ''' </summary>
    Private Sub Clock_Options_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub Silver_Click(sender As System.Object, e As System.EventArgs) Handles Silver.Click
        ' The Software\Evteren key must already exist. OpenSubKey returns Nothing for a missing
        ' key, so the chained SetValue would throw.
        My.Computer.Registry.CurrentUser.OpenSubKey("Software", True).OpenSubKey(
            "Evteren", True).SetValue("ClockGradient", "Silver")

        ' Both keys are reopened for the second write, so if a click gets past the first write,
        ' the second finds the same Evteren key.
        My.Computer.Registry.CurrentUser.OpenSubKey("Software", True).OpenSubKey(
            "Evteren", True).SetValue("ClockGradient2", "Dark Silver")
    End Sub

    ''' <summary>
    ''' Every swatch handler follows the Silver pattern: ClockGradient gets the first colour name
    ''' and ClockGradient2 gets the second, both stored as plain strings.
    ''' </summary>
    Private Sub Pink_Click(sender As Object, e As System.EventArgs) Handles Pink.Click
        My.Computer.Registry.CurrentUser.OpenSubKey("Software", True).OpenSubKey(
            "Evteren", True).SetValue("ClockGradient", "Pink")

        My.Computer.Registry.CurrentUser.OpenSubKey("Software", True).OpenSubKey(
            "Evteren", True).SetValue("ClockGradient2", "Dark Pink")
    End Sub

    Private Sub Blue_Click(sender As System.Object, e As System.EventArgs) Handles Blue.Click
        My.Computer.Registry.CurrentUser.OpenSubKey("Software", True).OpenSubKey(
           "Evteren", True).SetValue("ClockGradient", "Blue")

        My.Computer.Registry.CurrentUser.OpenSubKey("Software", True).OpenSubKey(
            "Evteren", True).SetValue("ClockGradient2", "Dark Blue")
    End Sub

    ''' <summary>
    ''' Despite its name, this handler stores the Purple pair (Purple, Dark Purple). The handler for
    ''' Purple stores the Violet pair.
    ''' </summary>
    Private Sub Violet_Click(sender As Object, e As System.EventArgs) Handles Violet.Click
        My.Computer.Registry.CurrentUser.OpenSubKey("Software", True).OpenSubKey(
            "Evteren", True).SetValue("ClockGradient", "Purple")

        My.Computer.Registry.CurrentUser.OpenSubKey("Software", True).OpenSubKey(
            "Evteren", True).SetValue("ClockGradient2", "Dark Purple")
    End Sub

    Private Sub Purple_Click(sender As Object, e As System.EventArgs) Handles Purple.Click
        My.Computer.Registry.CurrentUser.OpenSubKey("Software", True).OpenSubKey(
            "Evteren", True).SetValue("ClockGradient", "Violet")

        My.Computer.Registry.CurrentUser.OpenSubKey("Software", True).OpenSubKey(
            "Evteren", True).SetValue("ClockGradient2", "Dark Violet")
    End Sub

    Private Sub Green_Click(sender As Object, e As System.EventArgs) Handles Green.Click
        My.Computer.Registry.CurrentUser.OpenSubKey("Software", True).OpenSubKey(
            "Evteren", True).SetValue("ClockGradient", "Green")

        My.Computer.Registry.CurrentUser.OpenSubKey("Software", True).OpenSubKey(
            "Evteren", True).SetValue("ClockGradient2", "Dark Green")
    End Sub

    ''' <summary>
    ''' DarkRed and Red both store ClockGradient as Red and differ only in ClockGradient2. DarkRed
    ''' gives Red to Dark Red, and Red gives Red to Indian Red.
    ''' </summary>
    Private Sub DarkRed_Click(sender As Object, e As System.EventArgs) Handles DarkRed.Click
        My.Computer.Registry.CurrentUser.OpenSubKey("Software", True).OpenSubKey(
            "Evteren", True).SetValue("ClockGradient", "Red")

        My.Computer.Registry.CurrentUser.OpenSubKey("Software", True).OpenSubKey(
            "Evteren", True).SetValue("ClockGradient2", "Dark Red")
    End Sub

    Private Sub Orange_Click(sender As System.Object, e As System.EventArgs) Handles Orange.Click
        My.Computer.Registry.CurrentUser.OpenSubKey("Software", True).OpenSubKey(
       "Evteren", True).SetValue("ClockGradient", "Orange")

        My.Computer.Registry.CurrentUser.OpenSubKey("Software", True).OpenSubKey(
            "Evteren", True).SetValue("ClockGradient2", "Dark Orange")
    End Sub

    Private Sub Red_Click(sender As Object, e As System.EventArgs) Handles Red.Click
        My.Computer.Registry.CurrentUser.OpenSubKey("Software", True).OpenSubKey(
            "Evteren", True).SetValue("ClockGradient", "Red")

        My.Computer.Registry.CurrentUser.OpenSubKey("Software", True).OpenSubKey(
          "Evteren", True).SetValue("ClockGradient2", "Indian Red")
    End Sub

    ''' <summary>
    ''' LightPurple stores two Violet Red shades rather than a purple pair: Pale Violet Red to
    ''' Medium Violet Red.
    ''' </summary>
    Private Sub LightPurple_Click(sender As System.Object, e As System.EventArgs) Handles LightPurple.Click
        My.Computer.Registry.CurrentUser.OpenSubKey("Software", True).OpenSubKey(
           "Evteren", True).SetValue("ClockGradient", "Pale Violet Red")

        My.Computer.Registry.CurrentUser.OpenSubKey("Software", True).OpenSubKey(
            "Evteren", True).SetValue("ClockGradient2", "Medium Violet Red")
    End Sub

    Private Sub LightGreen_Click(sender As Object, e As System.EventArgs) Handles LightGreen.Click
        My.Computer.Registry.CurrentUser.OpenSubKey("Software", True).OpenSubKey(
            "Evteren", True).SetValue("ClockGradient", "Light Green")

        My.Computer.Registry.CurrentUser.OpenSubKey("Software", True).OpenSubKey(
            "Evteren", True).SetValue("ClockGradient2", "Cadet Green")
    End Sub

    ''' <summary>
    ''' LightAqua stores the blue pair Light Blue to Cadet Blue under the same two value names.
    ''' </summary>
    Private Sub LightAqua_Click(sender As Object, e As System.EventArgs) Handles LightAqua.Click
        My.Computer.Registry.CurrentUser.OpenSubKey("Software", True).OpenSubKey(
            "Evteren", True).SetValue("ClockGradient", "Light Blue")

        My.Computer.Registry.CurrentUser.OpenSubKey("Software", True).OpenSubKey(
            "Evteren", True).SetValue("ClockGradient2", "Cadet Blue")
    End Sub

    ''' <summary>
    ''' Closing the default Clock instance disposes it. Calling Show on the same My.Forms name then
    ''' creates a new instance, so the clock is built again from scratch rather than just repainted.
    ''' </summary>
    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Clock.Close()
        Clock.Show()
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        ' Closing only hides this dialog. Any swatch writes already sit in the registry, so there
        ' is nothing to commit or roll back here.
        Me.Close()
    End Sub
End Class
