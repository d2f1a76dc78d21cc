Imports System.Reflection
Imports Microsoft.Win32
Imports PelvoVo.My

' The forms' default instances and HKCU\Software\Evteren are shared, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Tests drive the Clock and Clock_Options forms through their My.Forms default instances and check
''' either the ClockGradient pair stored under HKCU\Software\Evteren or the pixels the clock paints.
''' Each test shows forms, raises clicks in code, then reads the registry or renders the clock to a
''' bitmap. Dispose closes every open form after each test, so the next test gets new default
''' instances.
''' </summary>
Public Class ClockTests
    Implements IDisposable

    Private Const EvterenKey As String = "HKEY_CURRENT_USER\Software\Evteren"

    Public Sub Dispose() Implements IDisposable.Dispose
        ' ToList copies OpenForms first, because each Close removes a form from that collection
        ' while it is being enumerated.
        For Each OpenForm In Application.OpenForms.Cast(Of Form)().ToList()
            OpenForm.Close()
        Next
    End Sub

    ' Raises Click as a mouse click on the control would.
    Private Shared Sub Click(Target As Control)
        ' OnClick is protected on Control, so it is found by reflection with NonPublic and
        ' Instance.
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Target, {EventArgs.Empty})
    End Sub

    ' The colours that the clock painted at the top and at the bottom of its client area.
    Private Shared Function Painted(Shown As PelvoVo.Clock) As Color()
        Using Image As New Bitmap(Shown.ClientSize.Width, Shown.ClientSize.Height)
            Shown.DrawToBitmap(Image, New Rectangle(Point.Empty, Shown.ClientSize))
            ' With a vertical gradient, row 0 holds the top colour and row Height - 1 the bottom
            ' one.
            Return {Image.GetPixel(2, 0), Image.GetPixel(2, Image.Height - 1)}
        End Using
    End Function

    Private Shared Sub AssertNear(Expected As Color, Actual As Color)
        ' CInt widens the Byte so the difference can go negative; each channel may be off by up to
        ' 8, because the end rows of a gradient are interpolated.
        Assert.True(Math.Abs(CInt(Expected.R) - Actual.R) <= 8 AndAlso Math.Abs(CInt(Expected.G) - Actual.G) <= 8 AndAlso
                    Math.Abs(CInt(Expected.B) - Actual.B) <= 8, $"expected {Expected}, painted {Actual}")
    End Sub

    <Fact>
    Public Sub ClockCreatesAMissingKeyWithTheDefaultPairAndPaintsIt()
        ' False makes a missing key no error, so the test always starts with no stored pair.
        Registry.CurrentUser.DeleteSubKeyTree("Software\Evteren", False)
        MyProject.Forms.Clock.Show()
        Assert.Equal("Blue", Registry.GetValue(EvterenKey, "ClockGradient", Nothing))
        Assert.Equal("Dark Blue", Registry.GetValue(EvterenKey, "ClockGradient2", Nothing))
        Dim Colors = Painted(MyProject.Forms.Clock)
        AssertNear(Color.Blue, Colors(0))
        AssertNear(Color.DarkBlue, Colors(1))
    End Sub

    <Fact>
    Public Sub ContextMenuOpensTheOptions()
        MyProject.Forms.Clock.Show()
        MyProject.Forms.Clock.ContextMenuStrip.Items(0).PerformClick()
        Assert.True(MyProject.Forms.Clock_Options.Visible)
    End Sub

    <Fact>
    Public Sub SwatchClickStoresItsPair()
        MyProject.Forms.Clock.Show()
        ' The swatch stores its pair even though the dialog was never shown.
        Click(MyProject.Forms.Clock_Options.LightGreen)
        Assert.Equal("Light Green", Registry.GetValue(EvterenKey, "ClockGradient", Nothing))
        Assert.Equal("Cadet Green", Registry.GetValue(EvterenKey, "ClockGradient2", Nothing))
    End Sub

    <Fact>
    Public Sub ApplyShowsANewClockPaintedFromTheStoredPair()
        Dim OldClock = MyProject.Forms.Clock
        OldClock.Show()
        Dim Options = MyProject.Forms.Clock_Options
        Options.Show()
        Click(Options.Pink)
        Options.Button2.PerformClick()
        Dim NewClock = MyProject.Forms.Clock
        Assert.True(OldClock.IsDisposed)
        Assert.NotSame(OldClock, NewClock)
        Assert.True(NewClock.Visible)
        Assert.True(Options.Visible)
        Dim Colors = Painted(NewClock)
        AssertNear(Color.Pink, Colors(0))
        ' Dark Pink is not a .NET colour name, so the bottom row is Pink darkened by
        ' GradientColor.
        AssertNear(PelvoVo.Clock.GradientColor("Dark Pink"), Colors(1))
    End Sub

    <Fact>
    Public Sub OkClosesOnlyTheDialog()
        MyProject.Forms.Clock.Show()
        Dim Options = MyProject.Forms.Clock_Options
        Options.Show()
        Options.Button1.PerformClick()
        Assert.True(Options.IsDisposed)
        Assert.True(MyProject.Forms.Clock.Visible)
    End Sub

    <Fact>
    Public Sub ColourNamesWithSpacesAndNamesDotNetLacks()
        ' Removing the spaces gives PaleVioletRed, a known colour, which is returned unchanged.
        Assert.Equal(Color.PaleVioletRed, PelvoVo.Clock.GradientColor("Pale Violet Red"))
        ' Dark Pink is Pink (255, 192, 203) darkened to three fifths.
        Assert.Equal(Color.FromArgb(153, 115, 121), PelvoVo.Clock.GradientColor("Dark Pink"))
    End Sub
End Class
