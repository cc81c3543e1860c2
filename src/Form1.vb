' Lets a user enter or randomise a 14-digit code, pick a gender and a culture group, and shows the
' 128x128 portrait that loadportrait builds from bitmap strips under the game's gfx\portraits
' folder. The install folder is read from the registry when the form loads, can be viewed or
' replaced from the menu, and is shared through the gamepath field by every drawing handler. Each
' drawing button turns the culture combo into one culture name and calls loadportrait. The three
' framed buttons then paint a frame bitmap over the result using the same colour-key rule before
' showing it in pbg. All of this runs on the UI thread, so lblload is shown and the form refreshed
' before the slow per-pixel loops start.
Imports Microsoft.Win32

''' <summary>
''' The form keeps its shared state in fields (install path, culture, last frame and last portrait),
''' and the event handlers below read and overwrite them in whatever order the user clicks.
''' </summary>
Public Class Form1

    ''' <summary>
    ''' Randomize seeds Rnd from the system timer, so the codes Button1_Click generates differ from
    ''' one run to the next.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Randomize()

    End Sub

    ''' <summary>
    ''' loadportrait declares its own local mybitmap, val, x and y, which hide these fields, so
    ''' building a portrait never changes them.
    ''' </summary>
    Dim mybitmap As Bitmap
    ''' <summary>
    ''' tempbit holds the last framed portrait. Each framed handler replaces it with loadportrait's
    ''' result before drawing the frame on top, so the initial blank bitmap is only what exists
    ''' before the first click.
    ''' </summary>
    Dim tempbit As New Bitmap(128, 128)
    ''' <summary>
    ''' frame is reloaded by each framed handler, and becomes a blank 128x128 bitmap when the file
    ''' cannot be read.
    ''' </summary>
    Dim frame As New Bitmap(128, 128)

    ''' <summary>
    ''' The frame handlers use x and y as their loop counters, so after a framed draw these fields
    ''' hold the last values those loops reached.
    ''' </summary>
    Dim val, x, y As Integer
    Dim femheads(0) As Bitmap

    ''' <summary>
    ''' Set from ComboBox2 by each drawing handler. Any text other than European or Arabic leaves
    ''' the previous value in place, and that value starts as Nothing, which matches neither culture
    ''' list and gives a blank portrait.
    ''' </summary>
    Dim culture As String

    ''' <summary>
    ''' Starts at HKEY_LOCAL_MACHINE and is replaced in Form1_Load by the game's subkey, so after
    ''' loading it no longer points at the hive root.
    ''' </summary>
    Private pRegKey As RegistryKey = Registry.LocalMachine
    ''' <summary>
    ''' The install folder, with no trailing backslash, set in Form1_Load or MenuItem4_Click and
    ''' read by every drawing handler. Each asset path is appended to it starting with a backslash.
    ''' </summary>
    Dim gamepath As String

    ''' <summary>
    ''' Holds the InputBox reply in MenuItem4_Click until it is checked for being empty.
    ''' </summary>
    Dim temp As String

    ''' <summary>
    ''' Builds one 128x128 portrait by stacking seven layers: heads, eyes, noses, mouths, hairs,
    ''' ears, misc. Each layer is picked by one two-digit pair of dna, so a full code has 14 digits.
    ''' The first culture list uses the "testface" strips and the second uses the "dark" ones. Any
    ''' other culture, or a gender other than exactly "female" or "male", falls through and returns
    ''' a blank image. It is declared without As, so it returns Object and callers convert it on
    ''' assignment.
    ''' </summary>
    Public Function loadportrait(ByVal gamepath As String, ByVal dna As String, _
    ByVal gender As String, ByVal culture As String)

        ' mybitmap holds the strip for the current layer and is reassigned for each layer. bitmap2
        ' is the 128x128 result and starts fully transparent, so any area no layer paints stays
        ' see-through.
        Dim mybitmap As Bitmap
        Dim bitmap2 As New Bitmap(128, 128)
        ' val is the tile index for the current layer. Assigning Mid's two-character string to it
        ' converts the text to a number, so "07" becomes 7. For "01020304050607", the layers take
        ' tiles 1 through 7 in order.
        Dim val, x, y As Integer

        'Here we have a big piece of switch soup.

        'The bulk of the conditions work by first nominating a culture (or class of cultures in some cases).
        'Then the sex of the portrait is nominated as either "male" or "female".
        'Finally we have what may appear to be a weird piece of code, which is really just a 'neat' way of 
        'doing the complex pixel copying calculations needed to generate the portrait.

        If culture = "none" Or culture = "lappish" Or culture = "norwegian" Or culture = "swedish" Or culture = "danish" Or culture = "scottish" Or culture = "saxon" Or culture = "irish" Or culture = "welsh" Or culture = "english" Or culture = "finnish" Or culture = "prussian" Or culture = "lettigallish" Or culture = "lithuanian" Or culture = "german" Or culture = "dutch" Or culture = "frankish" Or culture = "norman" Or culture = "basque" Or culture = "castillan" Or culture = "catalan" Or culture = "italian" Or culture = "latin" Or culture = "hungarian" Or culture = "westernslavic" Or culture = "southslavic" Or culture = "russian" Or culture = "greek" Or culture = "georgian" Or culture = "armenian" Or culture = "byzantine" Or culture = "easternslavic" Or culture = "iberian" Or culture = "celtic" Or culture = "ugricbaltic" Or culture = "norse" Or culture = "polish" Or culture = "bohemian" Or culture = "portugese" Or culture = "templar" Or culture = "teutonic" Or culture = "hospitaler" Then
            ' Within each culture group the gender must match exactly. A mismatch skips both
            ' branches and reaches the final Return with the blank bitmap.
            If gender = "female" Then
                'First layer - heads
                Try
                    ' Image.FromFile gives an Image that is converted to Bitmap on assignment. A
                    ' missing or unreadable file throws, which jumps to the Catch, and bitmap2 is
                    ' returned holding only the layers already drawn.
                    mybitmap = Image.FromFile(gamepath & "\gfx\portraits\testface_fem_heads.bmp")
                    ' Pure green (0,255,0) is the key colour in the strips. After this call those
                    ' pixels read back as fully transparent.
                    mybitmap.MakeTransparent(Color.FromArgb(0, 255, 0))
                    ' The first two digits select the head tile. If dna is too short for a pair,
                    ' Mid returns a shorter or empty string. An empty string cannot convert to
                    ' Integer, so the Try stops at that layer and the layers drawn so far are
                    ' returned; a single leftover digit still converts, for example "5" becomes 5.
                    val = Mid(dna, 1, 2)
                    ' Each strip is a row of 128-pixel tiles, so Width / 128 is the tile count.
                    ' The loop wraps an index past the last tile back into range: with a 1280-wide
                    ' strip (10 tiles), 37 becomes 27, then 17, then 7. Width / 128 is a Double,
                    ' so each subtraction is rounded back to Integer on assignment.
                    While val > mybitmap.Width / 128 - 1
                        val = val - mybitmap.Width / 128
                    End While
                    ' Walks one 128x128 tile whose columns run from 128*val to 128*val+127. With
                    ' val 7 that is x 896 to 1023, read row by row.
                    For y = 0 To 127 Step 1
                        For x = 128 * val To 128 * (val + 1) - 1 Step 1
                            Dim mycolor As Color = mybitmap.GetPixel(x, y)
                            ' Pixels equal to the strip's pixel at (1,1) count as background and
                            ' are skipped, so only the drawn shape overwrites what earlier layers
                            ' left. This relies on (1,1) of the first tile holding the key colour,
                            ' which after MakeTransparent reads as the transparent value.
                            If Not (mycolor.Equals(mybitmap.GetPixel(1, 1))) Then
                                ' Subtracting 128*val moves the tile to the origin, so x 896 with
                                ' val 7 lands at column 0 of the portrait.
                                bitmap2.SetPixel(x - 128 * val, y, mybitmap.GetPixel(x, y))
                            End If
                        Next
                    Next

                    'Second layer - eyes
                    mybitmap = Image.FromFile(gamepath & "\gfx\portraits\testface_fem_eyes.bmp")
                    ' Eyes use digits 3-4 and are drawn after the head, so their opaque pixels
                    ' cover it wherever they overlap.
                    mybitmap.MakeTransparent(Color.FromArgb(0, 255, 0))
                    val = Mid(dna, 3, 2)
                    While val > mybitmap.Width / 128 - 1
                        val = val - mybitmap.Width / 128
                    End While
                    For y = 0 To 127 Step 1
                        For x = 128 * val To 128 * (val + 1) - 1 Step 1
                            Dim mycolor As Color = mybitmap.GetPixel(x, y)
                            If Not (mycolor.Equals(mybitmap.GetPixel(1, 1))) Then
                                bitmap2.SetPixel(x - 128 * val, y, mybitmap.GetPixel(x, y))
                            End If
                        Next
                    Next

                    'Third layer - noses
                    mybitmap = Image.FromFile(gamepath & "\gfx\portraits\testface_fem_noses.bmp")
                    mybitmap.MakeTransparent(Color.FromArgb(0, 255, 0))
                    ' Digits 5-6 pick the nose tile. The same wrap, key-colour and offset rules
                    ' apply to every layer.
                    val = Mid(dna, 5, 2)
                    While val > mybitmap.Width / 128 - 1
                        val = val - mybitmap.Width / 128
                    End While
                    For y = 0 To 127 Step 1
                        For x = 128 * val To 128 * (val + 1) - 1 Step 1
                            Dim mycolor As Color = mybitmap.GetPixel(x, y)
                            If Not (mycolor.Equals(mybitmap.GetPixel(1, 1))) Then
                                bitmap2.SetPixel(x - 128 * val, y, mybitmap.GetPixel(x, y))
                            End If
                        Next
                    Next

                    'Fourth layer - mouths
                    mybitmap = Image.FromFile(gamepath & "\gfx\portraits\testface_fem_mouths.bmp")
                    mybitmap.MakeTransparent(Color.FromArgb(0, 255, 0))
                    ' Digits 7-8 pick the mouth tile.
                    val = Mid(dna, 7, 2)
                    While val > mybitmap.Width / 128 - 1
                        val = val - mybitmap.Width / 128
                    End While
                    For y = 0 To 127 Step 1
                        For x = 128 * val To 128 * (val + 1) - 1 Step 1
                            Dim mycolor As Color = mybitmap.GetPixel(x, y)
                            If Not (mycolor.Equals(mybitmap.GetPixel(1, 1))) Then
                                bitmap2.SetPixel(x - 128 * val, y, mybitmap.GetPixel(x, y))
                            End If
                        Next
                    Next

                    'Fifth layer - hairs
                    mybitmap = Image.FromFile(gamepath & "\gfx\portraits\testface_fem_hairs.bmp")
                    mybitmap.MakeTransparent(Color.FromArgb(0, 255, 0))
                    ' Digits 9-10 pick the hair, which is painted after the face features and so
                    ' hides them where the two overlap.
                    val = Mid(dna, 9, 2)
                    While val > mybitmap.Width / 128 - 1
                        val = val - mybitmap.Width / 128
                    End While
                    For y = 0 To 127 Step 1
                        For x = 128 * val To 128 * (val + 1) - 1 Step 1
                            Dim mycolor As Color = mybitmap.GetPixel(x, y)
                            If Not (mycolor.Equals(mybitmap.GetPixel(1, 1))) Then
                                bitmap2.SetPixel(x - 128 * val, y, mybitmap.GetPixel(x, y))
                            End If
                        Next
                    Next

                    'Sixth layer - ears
                    mybitmap = Image.FromFile(gamepath & "\gfx\portraits\testface_fem_ears.bmp")
                    mybitmap.MakeTransparent(Color.FromArgb(0, 255, 0))
                    ' Digits 11-12 pick the ears, which are drawn above the hair.
                    val = Mid(dna, 11, 2)
                    While val > mybitmap.Width / 128 - 1
                        val = val - mybitmap.Width / 128
                    End While
                    For y = 0 To 127 Step 1
                        For x = 128 * val To 128 * (val + 1) - 1 Step 1
                            Dim mycolor As Color = mybitmap.GetPixel(x, y)
                            If Not (mycolor.Equals(mybitmap.GetPixel(1, 1))) Then
                                bitmap2.SetPixel(x - 128 * val, y, mybitmap.GetPixel(x, y))
                            End If
                        Next
                    Next

                    'Seventh layer - misc
                    mybitmap = Image.FromFile(gamepath & "\gfx\portraits\testface_fem_misc.bmp")
                    mybitmap.MakeTransparent(Color.FromArgb(0, 255, 0))
                    ' Digits 13-14 pick the misc tile, the topmost layer. This is the last pair,
                    ' so characters after the fourteenth are never read.
                    val = Mid(dna, 13, 2)
                    While val > mybitmap.Width / 128 - 1
                        val = val - mybitmap.Width / 128
                    End While
                    For y = 0 To 127 Step 1
                        For x = 128 * val To 128 * (val + 1) - 1 Step 1
                            Dim mycolor As Color = mybitmap.GetPixel(x, y)
                            If Not (mycolor.Equals(mybitmap.GetPixel(1, 1))) Then
                                bitmap2.SetPixel(x - 128 * val, y, mybitmap.GetPixel(x, y))
                            End If
                        Next
                    Next

                Catch
                    ' Any error from loading, converting or reading pixels lands here and is
                    ' swallowed, so the result is whatever layers finished before the error.
                    If Len(dna) < 14 Then
                    End If
                End Try
                ' This branch hands back a 128x128 bitmap rather than Nothing, even after a
                ' failure.
                Return bitmap2

            ElseIf gender = "male" Then
                'First layer - heads
                Try
                    ' The male strips use the same layer order and digit pairs as the female ones.
                    ' Their file names simply drop the fem_ part.
                    mybitmap = Image.FromFile(gamepath & "\gfx\portraits\testface_heads.bmp")
                    mybitmap.MakeTransparent(Color.FromArgb(0, 255, 0))
                    val = Mid(dna, 1, 2)
                    While val > mybitmap.Width / 128 - 1
                        val = val - mybitmap.Width / 128
                    End While
                    ' This is the same tile walk as in the female branch. Only the source strip
                    ' differs.
                    For y = 0 To 127 Step 1
                        For x = 128 * val To 128 * (val + 1) - 1 Step 1
                            Dim mycolor As Color = mybitmap.GetPixel(x, y)
                            If Not (mycolor.Equals(mybitmap.GetPixel(1, 1))) Then
                                bitmap2.SetPixel(x - 128 * val, y, mybitmap.GetPixel(x, y))
                            End If
                        Next
                    Next

                    'Second layer - eyes
                    mybitmap = Image.FromFile(gamepath & "\gfx\portraits\testface_eyes.bmp")
                    mybitmap.MakeTransparent(Color.FromArgb(0, 255, 0))
                    val = Mid(dna, 3, 2)
                    While val > mybitmap.Width / 128 - 1
                        val = val - mybitmap.Width / 128
                    End While
                    For y = 0 To 127 Step 1
                        For x = 128 * val To 128 * (val + 1) - 1 Step 1
                            Dim mycolor As Color = mybitmap.GetPixel(x, y)
                            If Not (mycolor.Equals(mybitmap.GetPixel(1, 1))) Then
                                bitmap2.SetPixel(x - 128 * val, y, mybitmap.GetPixel(x, y))
                            End If
                        Next
                    Next

                    'Third layer - noses
                    mybitmap = Image.FromFile(gamepath & "\gfx\portraits\testface_noses.bmp")
                    mybitmap.MakeTransparent(Color.FromArgb(0, 255, 0))
                    val = Mid(dna, 5, 2)
                    While val > mybitmap.Width / 128 - 1
                        val = val - mybitmap.Width / 128
                    End While
                    For y = 0 To 127 Step 1
                        For x = 128 * val To 128 * (val + 1) - 1 Step 1
                            Dim mycolor As Color = mybitmap.GetPixel(x, y)
                            If Not (mycolor.Equals(mybitmap.GetPixel(1, 1))) Then
                                bitmap2.SetPixel(x - 128 * val, y, mybitmap.GetPixel(x, y))
                            End If
                        Next
                    Next

                    'Fourth layer - mouths
                    mybitmap = Image.FromFile(gamepath & "\gfx\portraits\testface_mouths.bmp")
                    mybitmap.MakeTransparent(Color.FromArgb(0, 255, 0))
                    val = Mid(dna, 7, 2)
                    While val > mybitmap.Width / 128 - 1
                        val = val - mybitmap.Width / 128
                    End While
                    For y = 0 To 127 Step 1
                        For x = 128 * val To 128 * (val + 1) - 1 Step 1
                            Dim mycolor As Color = mybitmap.GetPixel(x, y)
                            If Not (mycolor.Equals(mybitmap.GetPixel(1, 1))) Then
                                bitmap2.SetPixel(x - 128 * val, y, mybitmap.GetPixel(x, y))
                            End If
                        Next
                    Next

                    'Fifth layer - hairs
                    mybitmap = Image.FromFile(gamepath & "\gfx\portraits\testface_hairs.bmp")
                    mybitmap.MakeTransparent(Color.FromArgb(0, 255, 0))
                    val = Mid(dna, 9, 2)
                    While val > mybitmap.Width / 128 - 1
                        val = val - mybitmap.Width / 128
                    End While
                    For y = 0 To 127 Step 1
                        For x = 128 * val To 128 * (val + 1) - 1 Step 1
                            Dim mycolor As Color = mybitmap.GetPixel(x, y)
                            If Not (mycolor.Equals(mybitmap.GetPixel(1, 1))) Then
                                bitmap2.SetPixel(x - 128 * val, y, mybitmap.GetPixel(x, y))
                            End If
                        Next
                    Next

                    'Sixth layer - ears
                    mybitmap = Image.FromFile(gamepath & "\gfx\portraits\testface_ears.bmp")
                    mybitmap.MakeTransparent(Color.FromArgb(0, 255, 0))
                    val = Mid(dna, 11, 2)
                    While val > mybitmap.Width / 128 - 1
                        val = val - mybitmap.Width / 128
                    End While
                    For y = 0 To 127 Step 1
                        For x = 128 * val To 128 * (val + 1) - 1 Step 1
                            Dim mycolor As Color = mybitmap.GetPixel(x, y)
                            If Not (mycolor.Equals(mybitmap.GetPixel(1, 1))) Then
                                bitmap2.SetPixel(x - 128 * val, y, mybitmap.GetPixel(x, y))
                            End If
                        Next
                    Next

                    'Seventh layer - misc
                    mybitmap = Image.FromFile(gamepath & "\gfx\portraits\testface_misc.bmp")
                    mybitmap.MakeTransparent(Color.FromArgb(0, 255, 0))
                    val = Mid(dna, 13, 2)
                    While val > mybitmap.Width / 128 - 1
                        val = val - mybitmap.Width / 128
                    End While
                    For y = 0 To 127 Step 1
                        For x = 128 * val To 128 * (val + 1) - 1 Step 1
                            Dim mycolor As Color = mybitmap.GetPixel(x, y)
                            If Not (mycolor.Equals(mybitmap.GetPixel(1, 1))) Then
                                bitmap2.SetPixel(x - 128 * val, y, mybitmap.GetPixel(x, y))
                            End If
                        Next
                    Next

                Catch
                    If Len(dna) < 14 Then
                    End If
                End Try
                ' As in the female branch, a partial image is returned when any layer fails.
                Return bitmap2
            End If

        ElseIf culture = "abghazian" Or culture = "alan" Or culture = "cuman" Or culture = "pecheneg" Or culture = "turkish" Or culture = "muslim" Or culture = "persian" Or culture = "mongol" Then
            If gender = "female" Then
                'First layer - heads
                Try
                    ' This culture group reads the dark_ strips. The drawing steps are identical
                    ' to the first group, so a given code picks the same tile indices here, taken
                    ' from different art.
                    mybitmap = Image.FromFile(gamepath & "\gfx\portraits\dark_fem_heads.bmp")
                    mybitmap.MakeTransparent(Color.FromArgb(0, 255, 0))
                    ' Digits 1-2 pick the head, exactly as in the first group.
                    val = Mid(dna, 1, 2)
                    While val > mybitmap.Width / 128 - 1
                        val = val - mybitmap.Width / 128
                    End While
                    For y = 0 To 127 Step 1
                        For x = 128 * val To 128 * (val + 1) - 1 Step 1
                            Dim mycolor As Color = mybitmap.GetPixel(x, y)
                            If Not (mycolor.Equals(mybitmap.GetPixel(1, 1))) Then
                                bitmap2.SetPixel(x - 128 * val, y, mybitmap.GetPixel(x, y))
                            End If
                        Next
                    Next

                    'Second layer - eyes
                    mybitmap = Image.FromFile(gamepath & "\gfx\portraits\dark_fem_eyes.bmp")
                    mybitmap.MakeTransparent(Color.FromArgb(0, 255, 0))
                    val = Mid(dna, 3, 2)
                    While val > mybitmap.Width / 128 - 1
                        val = val - mybitmap.Width / 128
                    End While
                    For y = 0 To 127 Step 1
                        For x = 128 * val To 128 * (val + 1) - 1 Step 1
                            Dim mycolor As Color = mybitmap.GetPixel(x, y)
                            If Not (mycolor.Equals(mybitmap.GetPixel(1, 1))) Then
                                bitmap2.SetPixel(x - 128 * val, y, mybitmap.GetPixel(x, y))
                            End If
                        Next
                    Next

                    'Third layer - noses
                    mybitmap = Image.FromFile(gamepath & "\gfx\portraits\dark_fem_noses.bmp")
                    mybitmap.MakeTransparent(Color.FromArgb(0, 255, 0))
                    val = Mid(dna, 5, 2)
                    While val > mybitmap.Width / 128 - 1
                        val = val - mybitmap.Width / 128
                    End While
                    For y = 0 To 127 Step 1
                        For x = 128 * val To 128 * (val + 1) - 1 Step 1
                            Dim mycolor As Color = mybitmap.GetPixel(x, y)
                            If Not (mycolor.Equals(mybitmap.GetPixel(1, 1))) Then
                                bitmap2.SetPixel(x - 128 * val, y, mybitmap.GetPixel(x, y))
                            End If
                        Next
                    Next

                    'Fourth layer - mouths
                    mybitmap = Image.FromFile(gamepath & "\gfx\portraits\dark_fem_mouths.bmp")
                    mybitmap.MakeTransparent(Color.FromArgb(0, 255, 0))
                    val = Mid(dna, 7, 2)
                    While val > mybitmap.Width / 128 - 1
                        val = val - mybitmap.Width / 128
                    End While
                    For y = 0 To 127 Step 1
                        For x = 128 * val To 128 * (val + 1) - 1 Step 1
                            Dim mycolor As Color = mybitmap.GetPixel(x, y)
                            If Not (mycolor.Equals(mybitmap.GetPixel(1, 1))) Then
                                bitmap2.SetPixel(x - 128 * val, y, mybitmap.GetPixel(x, y))
                            End If
                        Next
                    Next

                    'Fifth layer - hairs
                    mybitmap = Image.FromFile(gamepath & "\gfx\portraits\dark_fem_hairs.bmp")
                    mybitmap.MakeTransparent(Color.FromArgb(0, 255, 0))
                    val = Mid(dna, 9, 2)
                    While val > mybitmap.Width / 128 - 1
                        val = val - mybitmap.Width / 128
                    End While
                    For y = 0 To 127 Step 1
                        For x = 128 * val To 128 * (val + 1) - 1 Step 1
                            Dim mycolor As Color = mybitmap.GetPixel(x, y)
                            If Not (mycolor.Equals(mybitmap.GetPixel(1, 1))) Then
                                bitmap2.SetPixel(x - 128 * val, y, mybitmap.GetPixel(x, y))
                            End If
                        Next
                    Next

                    'Sixth layer - ears
                    mybitmap = Image.FromFile(gamepath & "\gfx\portraits\dark_fem_ears.bmp")
                    mybitmap.MakeTransparent(Color.FromArgb(0, 255, 0))
                    val = Mid(dna, 11, 2)
                    While val > mybitmap.Width / 128 - 1
                        val = val - mybitmap.Width / 128
                    End While
                    For y = 0 To 127 Step 1
                        For x = 128 * val To 128 * (val + 1) - 1 Step 1
                            Dim mycolor As Color = mybitmap.GetPixel(x, y)
                            If Not (mycolor.Equals(mybitmap.GetPixel(1, 1))) Then
                                bitmap2.SetPixel(x - 128 * val, y, mybitmap.GetPixel(x, y))
                            End If
                        Next
                    Next

                    'Seventh layer - misc
                    mybitmap = Image.FromFile(gamepath & "\gfx\portraits\dark_fem_misc.bmp")
                    mybitmap.MakeTransparent(Color.FromArgb(0, 255, 0))
                    val = Mid(dna, 13, 2)
                    While val > mybitmap.Width / 128 - 1
                        val = val - mybitmap.Width / 128
                    End While
                    For y = 0 To 127 Step 1
                        For x = 128 * val To 128 * (val + 1) - 1 Step 1
                            Dim mycolor As Color = mybitmap.GetPixel(x, y)
                            If Not (mycolor.Equals(mybitmap.GetPixel(1, 1))) Then
                                bitmap2.SetPixel(x - 128 * val, y, mybitmap.GetPixel(x, y))
                            End If
                        Next
                    Next

                Catch
                    If Len(dna) < 14 Then
                    End If
                End Try
                ' As in the first group, a failure still returns the layers drawn so far.
                Return bitmap2

            ElseIf gender = "male" Then
                'First layer - heads
                Try
                    ' The male dark_ strips use the same seven layers and digit pairs.
                    mybitmap = Image.FromFile(gamepath & "\gfx\portraits\dark_heads.bmp")
                    mybitmap.MakeTransparent(Color.FromArgb(0, 255, 0))
                    val = Mid(dna, 1, 2)
                    While val > mybitmap.Width / 128 - 1
                        val = val - mybitmap.Width / 128
                    End While
                    For y = 0 To 127 Step 1
                        For x = 128 * val To 128 * (val + 1) - 1 Step 1
                            Dim mycolor As Color = mybitmap.GetPixel(x, y)
                            If Not (mycolor.Equals(mybitmap.GetPixel(1, 1))) Then
                                bitmap2.SetPixel(x - 128 * val, y, mybitmap.GetPixel(x, y))
                            End If
                        Next
                    Next

                    'Second layer - eyes
                    mybitmap = Image.FromFile(gamepath & "\gfx\portraits\dark_eyes.bmp")
                    mybitmap.MakeTransparent(Color.FromArgb(0, 255, 0))
                    val = Mid(dna, 3, 2)
                    While val > mybitmap.Width / 128 - 1
                        val = val - mybitmap.Width / 128
                    End While
                    For y = 0 To 127 Step 1
                        For x = 128 * val To 128 * (val + 1) - 1 Step 1
                            Dim mycolor As Color = mybitmap.GetPixel(x, y)
                            If Not (mycolor.Equals(mybitmap.GetPixel(1, 1))) Then
                                bitmap2.SetPixel(x - 128 * val, y, mybitmap.GetPixel(x, y))
                            End If
                        Next
                    Next

                    'Third layer - noses
                    mybitmap = Image.FromFile(gamepath & "\gfx\portraits\dark_noses.bmp")
                    mybitmap.MakeTransparent(Color.FromArgb(0, 255, 0))
                    val = Mid(dna, 5, 2)
                    While val > mybitmap.Width / 128 - 1
                        val = val - mybitmap.Width / 128
                    End While
                    For y = 0 To 127 Step 1
                        For x = 128 * val To 128 * (val + 1) - 1 Step 1
                            Dim mycolor As Color = mybitmap.GetPixel(x, y)
                            If Not (mycolor.Equals(mybitmap.GetPixel(1, 1))) Then
                                bitmap2.SetPixel(x - 128 * val, y, mybitmap.GetPixel(x, y))
                            End If
                        Next
                    Next

                    'Fourth layer - mouths
                    mybitmap = Image.FromFile(gamepath & "\gfx\portraits\dark_mouths.bmp")
                    mybitmap.MakeTransparent(Color.FromArgb(0, 255, 0))
                    val = Mid(dna, 7, 2)
                    While val > mybitmap.Width / 128 - 1
                        val = val - mybitmap.Width / 128
                    End While
                    For y = 0 To 127 Step 1
                        For x = 128 * val To 128 * (val + 1) - 1 Step 1
                            Dim mycolor As Color = mybitmap.GetPixel(x, y)
                            If Not (mycolor.Equals(mybitmap.GetPixel(1, 1))) Then
                                bitmap2.SetPixel(x - 128 * val, y, mybitmap.GetPixel(x, y))
                            End If
                        Next
                    Next

                    'Fifth layer - hairs
                    mybitmap = Image.FromFile(gamepath & "\gfx\portraits\dark_hairs.bmp")
                    mybitmap.MakeTransparent(Color.FromArgb(0, 255, 0))
                    val = Mid(dna, 9, 2)
                    While val > mybitmap.Width / 128 - 1
                        val = val - mybitmap.Width / 128
                    End While
                    For y = 0 To 127 Step 1
                        For x = 128 * val To 128 * (val + 1) - 1 Step 1
                            Dim mycolor As Color = mybitmap.GetPixel(x, y)
                            If Not (mycolor.Equals(mybitmap.GetPixel(1, 1))) Then
                                bitmap2.SetPixel(x - 128 * val, y, mybitmap.GetPixel(x, y))
                            End If
                        Next
                    Next

                    'Sixth layer - ears
                    mybitmap = Image.FromFile(gamepath & "\gfx\portraits\dark_ears.bmp")
                    mybitmap.MakeTransparent(Color.FromArgb(0, 255, 0))
                    val = Mid(dna, 11, 2)
                    While val > mybitmap.Width / 128 - 1
                        val = val - mybitmap.Width / 128
                    End While
                    For y = 0 To 127 Step 1
                        For x = 128 * val To 128 * (val + 1) - 1 Step 1
                            Dim mycolor As Color = mybitmap.GetPixel(x, y)
                            If Not (mycolor.Equals(mybitmap.GetPixel(1, 1))) Then
                                bitmap2.SetPixel(x - 128 * val, y, mybitmap.GetPixel(x, y))
                            End If
                        Next
                    Next

                    'Seventh layer - misc
                    mybitmap = Image.FromFile(gamepath & "\gfx\portraits\dark_misc.bmp")
                    mybitmap.MakeTransparent(Color.FromArgb(0, 255, 0))
                    val = Mid(dna, 13, 2)
                    While val > mybitmap.Width / 128 - 1
                        val = val - mybitmap.Width / 128
                    End While
                    For y = 0 To 127 Step 1
                        For x = 128 * val To 128 * (val + 1) - 1 Step 1
                            Dim mycolor As Color = mybitmap.GetPixel(x, y)
                            If Not (mycolor.Equals(mybitmap.GetPixel(1, 1))) Then
                                bitmap2.SetPixel(x - 128 * val, y, mybitmap.GetPixel(x, y))
                            End If
                        Next
                    Next

                Catch
                    If Len(dna) < 14 Then
                    End If
                End Try
                ' As in the other branches, a partial image is returned after a failure.
                Return bitmap2

            End If

        End If

        ' Reached when culture is in neither list or gender is neither exact value; bitmap2 is
        ' still blank at this point.
        Return bitmap2

    End Function

    ''' <summary>
    ''' Draws the portrait without a frame.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        lblload.Visible = True
        ' Refresh repaints right away, so the loading label appears before the long synchronous
        ' build blocks the UI thread.
        Me.Refresh()

        ' Only two combo texts are mapped: European to a culture in the first list and Arabic to
        ' one in the second. Any other text keeps the culture from the previous click.
        If ComboBox2.Text = "European" Then
            culture = "english"
        ElseIf ComboBox2.Text = "Arabic" Then
            culture = "cuman"
        End If

        ' loadportrait returns Object, which is converted to Image here. TextBox1 supplies the
        ' code and ComboBox1 the gender, which must read exactly female or male to draw anything.
        pbg.Image = loadportrait(gamepath, TextBox1.Text, ComboBox1.Text, culture)

        lblload.Visible = False

    End Sub

    ''' <summary>
    ''' Lets only digits and backspace (code 8) into the code box. Other keys are marked handled, so
    ''' the text box drops them. Only typed keys go through this handler.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        If KeyAscii <> 8 Then
            ' InStr returns 0 when the character is not found among the ten digits.
            If InStr("0123456789", Chr(KeyAscii)) = 0 Then
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws the portrait with frame_count.bmp on top. Button4_Click and Button3_Click repeat these
    ''' steps with other frame files.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click

        lblload.Visible = True
        Me.Refresh()

        ' gamepath must be the install folder without a trailing backslash, because the relative
        ' part starts with one. A frame that cannot be read is replaced by a blank one, so the
        ' portrait is shown unframed.
        Try
            frame = Image.FromFile(gamepath & "\gfx\portraits\frame_count.bmp")
        Catch
            frame = New Bitmap(128, 128)
        End Try
        ' With the blank fallback, every pixel equals the one at (1,1), so the overlay loop below
        ' copies nothing.
        frame.MakeTransparent(Color.FromArgb(0, 255, 0))

        If ComboBox2.Text = "European" Then
            culture = "english"
        ElseIf ComboBox2.Text = "Arabic" Then
            culture = "cuman"
        End If

        ' tempbit receives the new portrait, and the frame is then painted straight into it.
        tempbit = loadportrait(gamepath & "", TextBox1.Text, ComboBox1.Text, culture)
        ' Lays the frame over the whole 128x128 portrait using loadportrait's rule: pixels
        ' matching the frame's (1,1) are skipped, so the portrait shows through them. The frame
        ' image needs at least 128x128 pixels, because GetPixel is called across that whole range.
        For y = 0 To 127 Step 1
            For x = 0 To 127 Step 1
                If Not (frame.GetPixel(x, y).Equals(frame.GetPixel(1, 1))) Then
                    tempbit.SetPixel(x, y, frame.GetPixel(x, y))
                End If
            Next
        Next

        ' The image is assigned only after the frame is on, so the unframed portrait is never
        ' displayed by this handler.
        pbg.Image = tempbit

        lblload.Visible = False

    End Sub

    ''' <summary>
    ''' Same steps as Button5_Click, with the duke frame.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click

        lblload.Visible = True
        Me.Refresh()

        Try
            ' If this file cannot be read, the blank fallback below leaves the portrait unframed.
            frame = Image.FromFile(gamepath & "\gfx\portraits\frame_duke.bmp")
        Catch
            frame = New Bitmap(128, 128)
        End Try
        frame.MakeTransparent(Color.FromArgb(0, 255, 0))

        If ComboBox2.Text = "European" Then
            culture = "english"
        ElseIf ComboBox2.Text = "Arabic" Then
            culture = "cuman"
        End If

        tempbit = loadportrait(gamepath & "", TextBox1.Text, ComboBox1.Text, culture)
        For y = 0 To 127 Step 1
            For x = 0 To 127 Step 1
                If Not (frame.GetPixel(x, y).Equals(frame.GetPixel(1, 1))) Then
                    tempbit.SetPixel(x, y, frame.GetPixel(x, y))
                End If
            Next
        Next

        pbg.Image = tempbit

        lblload.Visible = False

    End Sub

    ''' <summary>
    ''' Same steps as Button5_Click, with the king frame.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click

        lblload.Visible = True
        Me.Refresh()

        Try
            ' If this file cannot be read, the blank fallback below leaves the portrait unframed.
            frame = Image.FromFile(gamepath & "\gfx\portraits\frame_king.bmp")
        Catch
            frame = New Bitmap(128, 128)
        End Try
        frame.MakeTransparent(Color.FromArgb(0, 255, 0))

        If ComboBox2.Text = "European" Then
            culture = "english"
        ElseIf ComboBox2.Text = "Arabic" Then
            culture = "cuman"
        End If

        tempbit = loadportrait(gamepath & "", TextBox1.Text, ComboBox1.Text, culture)
        For y = 0 To 127 Step 1
            For x = 0 To 127 Step 1
                If Not (frame.GetPixel(x, y).Equals(frame.GetPixel(1, 1))) Then
                    tempbit.SetPixel(x, y, frame.GetPixel(x, y))
                End If
            Next
        Next

        pbg.Image = tempbit

        lblload.Visible = False

    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Set to empty first, so a failed lookup leaves a defined value that MenuItem2 then shows
        ' as blank.
        gamepath = ""

        Try
            ' The loading label starts hidden. The drawing handlers show it only while they work.
            lblload.Visible = False
            Me.Refresh()
            ' OpenSubKey returns Nothing when the key is missing, so GetValue on the next line
            ' then throws and the Catch reports the problem.
            Me.pRegKey = Me.pRegKey.OpenSubKey("SOFTWARE\Paradox Entertainment\Crusader Kings")
            ' If the key exists but has no path value, GetValue yields Nothing and CStr keeps it
            ' as Nothing. Later concatenation treats that as an empty string.
            gamepath = CStr(Me.pRegKey.GetValue("path"))
        Catch
            ' On failure gamepath stays empty, so layer and frame loads will look for files relative
            ' to the drive root.
            MessageBox.Show("There was a problem locating your CK directory, please check the Debug menu and post your info to me at the Paradox boards")
        End Try

    End Sub

    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        ' Shows the path currently in use, whether it came from the registry or from MenuItem4.
        MessageBox.Show(gamepath, "Gamepath Currently Loaded:", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        MessageBox.Show("Just a small app to check my .NET programming works. If there are any problems with this program please report them to me at the Paradox forums.")
    End Sub

    Private Sub MenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        ' The prompt's default is the current path. InputBox returns an empty string on Cancel as
        ' well as on empty input.
        temp = InputBox("Input the game path to be used. Leave off the final '\'", , gamepath)
        ' Empty input keeps the existing path, so cancelling never clears it.
        If temp = "" Then
        Else
            gamepath = temp
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Builds a 14-digit code, one character per digit and two per layer. Rnd()*9 lies in [0,
        ' 9), and Math.Round rounds halves to even, so 0 covers [0, 0.5] and 9 covers only (8.5,
        ' 9). Those two digits turn up about half as often as 1 to 8.
        TextBox1.Text = CStr(Math.Round(Rnd() * 9)) & CStr(Math.Round(Rnd() * 9)) & CStr(Math.Round(Rnd() * 9)) & _
        CStr(Math.Round(Rnd() * 9)) & CStr(Math.Round(Rnd() * 9)) & CStr(Math.Round(Rnd() * 9)) & _
        CStr(Math.Round(Rnd() * 9)) & CStr(Math.Round(Rnd() * 9)) & CStr(Math.Round(Rnd() * 9)) & _
        CStr(Math.Round(Rnd() * 9)) & CStr(Math.Round(Rnd() * 9)) & CStr(Math.Round(Rnd() * 9)) & _
        CStr(Math.Round(Rnd() * 9)) & CStr(Math.Round(Rnd() * 9))
    End Sub
End Class
