''' <summary>
''' Drives Form1 as a user would, on the stand-in for the game's install (stubs/), whose strips
''' hold four 128x128 tiles each.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    Shared ReadOnly standIn As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "standin")
    Shared ReadOnly install As String = Path.Combine(standIn, "game")

    ''' <summary>
    ''' The shared constructor runs before the form field below is initialised, so the variable is
    ''' already set when the first Form1 is built and any registry lookups it makes under Mono read
    ''' from the standin folder.
    ''' </summary>
    Shared Sub New()
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(standIn, "registry"))
    End Sub

    ''' <summary>
    ''' xUnit builds a new instance of this class for each test, so every test starts from a freshly
    ''' created form, and Dispose closes it afterwards.
    ''' </summary>
    ReadOnly form As New Portrait_Loader.Form1()

    Sub New()
        ' Showing the form is needed because Visible reads false and PerformClick does nothing on
        ' controls whose parent window has not been shown.
        form.Show()
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
    End Sub

    ''' <summary>
    ''' Returns whatever image the click left in pbg, so callers see the portrait produced by that
    ''' button.
    ''' </summary>
    Function Click(button As String) As Bitmap
        CType(form.Controls(button), Button).PerformClick()
        Return CType(form.Controls("pbg"), PictureBox).Image
    End Function

    Shared Function Strip(name As String) As Bitmap
        Return Image.FromFile(install & "\gfx\portraits\" & name)
    End Function

    ''' <summary>
    ''' Strips lay their tiles side by side, so pixel (x, y) of tile n sits at column 128*n+x; for
    ''' example, tile 2 at x 45 is column 301.
    ''' </summary>
    Shared Sub AssertTile(portrait As Bitmap, strip As String, tile As Integer, x As Integer, y As Integer)
        Assert.Equal(Form1Tests.Strip(strip).GetPixel(128 * tile + x, y), portrait.GetPixel(x, y))
    End Sub

    <Fact>
    Sub StartShowsTheWindowWithItsControlsAndMenus()
        For Each name In {"TextBox1", "Button1", "Button2", "Button5", "Button4", "Button3", "ComboBox1", "ComboBox2", "pbg"}
            Assert.True(form.Controls(name).Visible, name)
        Next
        Assert.False(form.Controls("lblload").Visible)
        Assert.Equal({"&Debug", "&About"}, form.Menu.MenuItems.Cast(Of MenuItem).Select(Function(m) m.Text))
    End Sub

    <Fact>
    Sub RandomDnaFillsFourteenDigitsAndChangesEachClick()
        Click("Button1")
        Dim first = form.Controls("TextBox1").Text
        Assert.Matches("^[0-9]{14}$", first)
        Click("Button1")
        Assert.NotEqual(first, form.Controls("TextBox1").Text)
    End Sub

    <Fact>
    Sub DnaBoxRefusesLettersAndKeepsDigitsAndBackspace()
        ' OnKeyPress is protected, so reflection calls it to run the box's key handling without a
        ' real keyboard; ChrW(8) is backspace.
        Dim onKeyPress = GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance)
        For Each key In "a5" & ChrW(8)
            Dim e As New KeyPressEventArgs(key)
            onKeyPress.Invoke(form.Controls("TextBox1"), {e})
            ' Only the letter may come back marked Handled, meaning refused.
            Assert.Equal(key = "a"c, e.Handled)
        Next
    End Sub

    <Theory>
    <InlineData("female", "European", "testface_fem_")>
    <InlineData("male", "European", "testface_")>
    <InlineData("female", "Arabic", "dark_fem_")>
    <InlineData("male", "Arabic", "dark_")>
    Sub NormalDrawsThePortraitFromTheChosenStrips(gender As String, culture As String, strips As String)
        form.Controls("TextBox1").Text = "01020000000000"
        form.Controls("ComboBox1").Text = gender
        form.Controls("ComboBox2").Text = culture
        Dim portrait = Click("Button2")
        AssertTile(portrait, strips & "heads.bmp", 1, 64, 110)
        AssertTile(portrait, strips & "eyes.bmp", 2, 45, 55)
    End Sub

    <Theory>
    <InlineData("Button5", "frame_count.bmp")>
    <InlineData("Button4", "frame_duke.bmp")>
    <InlineData("Button3", "frame_king.bmp")>
    Sub RankButtonsLayTheirFrameOverThePortrait(button As String, frame As String)
        ' The combo boxes are left alone, yet the female European strips are expected, so this
        ' test relies on the form's starting selections.
        form.Controls("TextBox1").Text = "01000000000000"
        Dim portrait = Click(button)
        Assert.Equal(Strip(frame).GetPixel(6, 64), portrait.GetPixel(6, 64))
        AssertTile(portrait, "testface_fem_heads.bmp", 1, 64, 110)
        ' The corner outside the frame must stay fully transparent (ARGB 0).
        Assert.Equal(0, portrait.GetPixel(1, 1).ToArgb())
    End Sub

    <Fact>
    Sub RankButtonWithAWrongGamepathShowsABlankPortrait()
        ' The private gamepath field is pointed at a folder that does not exist, so the frame
        ' cannot load and its pixel stays blank.
        GetType(Portrait_Loader.Form1).GetField("gamepath", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, install & "x")
        form.Controls("TextBox1").Text = "01000000000000"
        Assert.Equal(0, Click("Button5").GetPixel(6, 64).ToArgb())
    End Sub

    <Fact>
    Sub DnaPairAboveTheTileCountWrapsIntoTheStrip()
        ' With four tiles per strip, the pair 05 wraps to tile 1 (5 mod 4) and 09 also to tile 1
        ' (9 mod 4).
        Dim portrait = form.loadportrait(install, "05090000000000", "male", "english")
        AssertTile(portrait, "testface_heads.bmp", 1, 64, 110)
        AssertTile(portrait, "testface_eyes.bmp", 1, 45, 55)
    End Sub

    <Fact>
    Sub LaterLayersPaintOverEarlierOnesAndGreenIsSkipped()
        Dim portrait = form.loadportrait(install, "00000000000000", "male", "cuman")
        AssertTile(portrait, "dark_hairs.bmp", 0, 64, 30)
        AssertTile(portrait, "dark_ears.bmp", 0, 28, 70)
        AssertTile(portrait, "dark_heads.bmp", 0, 64, 110)
        ' The corner is expected to stay transparent because green pixels in the strips are not
        ' copied.
        Assert.Equal(0, portrait.GetPixel(2, 2).ToArgb())
    End Sub

    <Fact>
    Sub UnknownCultureOrGenderGivesABlankPortraitThatFramesStillCover()
        Assert.Equal(0, form.loadportrait(install, "00000000000000", "male", "elvish").GetPixel(64, 110).ToArgb())
        ' "Male" with a capital letter counts as an unknown gender here, yet the duke frame is
        ' still drawn.
        form.Controls("ComboBox1").Text = "Male"
        Dim portrait = Click("Button4")
        Assert.Equal(Strip("frame_duke.bmp").GetPixel(6, 64), portrait.GetPixel(6, 64))
        Assert.Equal(0, portrait.GetPixel(64, 110).ToArgb())
    End Sub

    <Fact>
    Sub EmptyOrShortDnaGivesABlankOrPartlyBuiltPortrait()
        Assert.Equal(0, form.loadportrait(install, "", "female", "english").GetPixel(64, 110).ToArgb())
        ' A four-digit DNA still places the eyes and head from the pairs it does have.
        Dim part = form.loadportrait(install, "0102", "female", "english")
        AssertTile(part, "testface_fem_eyes.bmp", 2, 45, 55)
        AssertTile(part, "testface_fem_heads.bmp", 1, 64, 70)
    End Sub
End Class
