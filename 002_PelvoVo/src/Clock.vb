''' <summary>
''' The desktop clock widget. It shows the time on a gradient from ClockGradient to ClockGradient2,
''' the colour names that Clock_Options stores under HKCU\Software\Evteren, read when it loads.
''' </summary>
Public Class Clock

    Private GradientTop As Color
    Private GradientBottom As Color

    Private Sub Clock_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The swatch clicks open Software\Evteren without creating it, so the key is made here,
        ' with a default pair where it has none.
        Using Key = My.Computer.Registry.CurrentUser.CreateSubKey("Software\Evteren")
            If Key.GetValue("ClockGradient") Is Nothing Then
                Key.SetValue("ClockGradient", "Blue")
                Key.SetValue("ClockGradient2", "Dark Blue")
            End If
            GradientTop = GradientColor(Key.GetValue("ClockGradient"))
            GradientBottom = GradientColor(Key.GetValue("ClockGradient2", "Dark Blue"))
        End Using
        Timer1.Start()
    End Sub

    ''' <summary>
    ''' A stored name is a .NET colour name written with spaces ("Pale Violet Red"). A name that .NET
    ''' does not know ("Dark Pink", "Cadet Green") is the colour of its last word, darkened.
    ''' </summary>
    Public Shared Function GradientColor(Name As String) As Color
        Dim Known = Color.FromName(Name.Replace(" ", ""))
        If Known.IsKnownColor Then Return Known
        Dim Base = Color.FromName(Name.Substring(Name.LastIndexOf(" "c) + 1))
        Return Color.FromArgb(Base.R * 3 \ 5, Base.G * 3 \ 5, Base.B * 3 \ 5)
    End Function

    Private Sub Clock_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        Using Brush As New Drawing2D.LinearGradientBrush(ClientRectangle, GradientTop, GradientBottom,
                                                         Drawing2D.LinearGradientMode.Vertical)
            e.Graphics.FillRectangle(Brush, ClientRectangle)
        End Using
        TextRenderer.DrawText(e.Graphics, DateTime.Now.ToLongTimeString(), Font, ClientRectangle, Color.White,
                              TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Invalidate()
    End Sub

    Private Sub OptionsMenuItem_Click(sender As Object, e As EventArgs) Handles OptionsMenuItem.Click
        Clock_Options.Show()
    End Sub
End Class
