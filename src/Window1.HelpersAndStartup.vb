' Holds the helpers and startup code for a full-screen slideshow window that reads either a
' database or files in a working directory. Startup runs in two stages. Initialized reads the
' command line, settles which program mode applies, gets the connection string and picks a logo.
' Loaded then sizes the layout and either loads from XML in the working directory or fetches a
' saved view or query from the database. The other helpers share state through My.Settings,
' RollConn paths and the fields _program, _epvid, _connString and _loading: stored-procedure
' wrappers, a dated log writer, DBNull converters, an address formatter, an image scaler and cache
' path builders.
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.IO
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Partial Public Class Window1
    Inherits System.Windows.Window

    Public Function ep_en_epvid_SAVE(epvid As Integer, userid As Integer, epview As String) As Integer
        '// Stores the current EpViewID for TeldalinLive

        Using conn As New SqlConnection(_connString)
            Dim cmd As New SqlCommand("ep_en_epvid_SAVE", conn) With {
                    .CommandType = CommandType.StoredProcedure
                }
            Dim pEpid As SqlParameter = cmd.Parameters.AddWithValue("@epvid", epvid)
            cmd.Parameters.AddWithValue("@userid", userid)
            cmd.Parameters.AddWithValue("@epview", epview)
            ' The direction only needs to be set before ExecuteNonQuery, so setting it after
            ' AddWithValue works.
            pEpid.Direction = ParameterDirection.InputOutput

            conn.Open()
            cmd.ExecuteNonQuery()
            ' The output value arrives as Object and is converted implicitly to Integer on
            ' assignment.
            epvid = cmd.Parameters("@epvid").Value

            conn.Close()
            Return epvid
        End Using

    End Function

    Public Function ep_u_epvid_makeepvID() As Integer

        Using conn As New SqlConnection(_connString)
            Dim cmd As New SqlCommand("ep_u_epvid_makeepvID", conn) With {
                    .CommandType = CommandType.StoredProcedure
                }
            Dim pEpid As SqlParameter = cmd.Parameters.AddWithValue("@epvid", SqlDbType.Int)
            cmd.Parameters.AddWithValue("@userid", 0)
            ' Output only, so the procedure's value is read back after execution, not sent.
            pEpid.Direction = ParameterDirection.Output

            conn.Open()
            cmd.ExecuteNonQuery()
            ' The field _epvid is not changed here. Callers keep the returned value themselves.
            Dim newEpvid As Integer = cmd.Parameters("@epvid").Value

            conn.Close()
            Return newEpvid
        End Using

    End Function

    ''' <summary>
    ''' Appends one timestamped line to a log file named by today's date, so each day gets a new
    ''' file. break = 1 puts a blank line before the entry. break = 2 ends the entry with a tab
    ''' instead of a newline, so the next call continues on the same line: "time: A&lt;tab&gt;time:
    ''' B". Every exception is swallowed, so a logging failure never reaches the caller.
    ''' </summary>
    Public Sub LogMessage(ByVal message As String, Optional break As Int32 = 0)
        '// Log the message to the log file
        If My.Settings.GlobalProgram = 0 Then
            ' In program mode 0 the log lives under the install folder's local\temp.
            Dim logfile As String = My.Computer.FileSystem.CombinePath(RollConn._InstallDir, $"local\temp\RollingV2Log-{Now.ToString("yyyy-MM-dd")}.txt")
            Try
                ' The folder is not created here, so if it is missing nothing is logged.
                If System.IO.Directory.Exists(My.Computer.FileSystem.CombinePath(RollConn._InstallDir, "local\temp\")) Then
                    If break = 1 Then
                        System.IO.File.AppendAllText(logfile, ControlChars.NewLine & DateTime.Now & ": " & message & ControlChars.NewLine)
                    ElseIf break = 2 Then
                        System.IO.File.AppendAllText(logfile, DateTime.Now & ": " & message & ControlChars.Tab)
                    Else
                        System.IO.File.AppendAllText(logfile, DateTime.Now & ": " & message & ControlChars.NewLine)
                    End If
                End If
            Catch ex As Exception
            End Try
        Else
            ' In the other modes the log goes into the working directory, and a missing folder
            ' only ends in the swallowed exception.
            Dim logfile As String = My.Computer.FileSystem.CombinePath(My.Settings.WorkingDirectory, $"RollingV2Log-{Now.ToString("yyyy-MM-dd")}.txt")
            Try
                If break = 1 Then
                    System.IO.File.AppendAllText(logfile, ControlChars.NewLine & DateTime.Now & ": " & message & ControlChars.NewLine)
                ElseIf break = 2 Then
                    System.IO.File.AppendAllText(logfile, DateTime.Now & ": " & message & ControlChars.Tab)
                Else
                    System.IO.File.AppendAllText(logfile, DateTime.Now & ": " & message & ControlChars.NewLine)
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns the trimmed text of a database value, or an empty string for DBNull.
    ''' </summary>
    Public Function getDBString(item As Object) As String
        '// Function to test for DB null value and replace as required
        If item IsNot DBNull.Value Then
            Return Trim(item.ToString)
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' DBNull becomes False, and any other value goes through Convert.ToBoolean, which throws for
    ''' text that is neither true nor false.
    ''' </summary>
    Public Function getDBBoolean(item As Object) As String
        '// Function to test for DB null value and replace as required
        If item IsNot DBNull.Value Then
            Return Convert.ToBoolean(item)
        Else
            Return False
        End If
    End Function

    Public Function getDBInt(item As Object) As Integer
        '// Function to test for DB null value and replace as required
        If item IsNot DBNull.Value Then
            ' Relies on implicit conversion, so a non-null value that cannot become an Integer
            ' throws here.
            Return item
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Parses the value's text form. When TryParse fails, value keeps its default of 0, so
    ''' unparseable input also returns 0, as DBNull does.
    ''' </summary>
    Public Function getDBDecimal(item As Object) As Decimal
        '// Function to test for DB null value and replace as required
        If item IsNot DBNull.Value Then
            Dim value As Decimal
            Decimal.TryParse(CStr(item), value)
            Return value
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Joins the non-empty address parts with ", " in a fixed order: name, number and street,
    ''' locality, area, town, county, postcode. Every part is trimmed first and the postcode is
    ''' upper-cased. Example: name "Rose Cottage", number "3", street "High St", town "Bath",
    ''' postcode "ba1 1aa" gives "Rose Cottage, 3 High St, Bath, BA1 1AA".
    ''' </summary>
    Public Function formatPropertyAddress(housename As String, housenumber As String, locality As String, area As String, street As String, town As String, county As String, postcode As String) As String
        housename = Trim(housename)
        housenumber = Trim(housenumber)
        locality = Trim(locality)
        area = Trim(area)
        street = Trim(street)
        town = Trim(town)
        county = Trim(county)
        postcode = Trim(postcode).ToUpper

        Dim address As String = ""
        If housename <> "" Then address &= housename
        If street <> "" Then
            If address <> "" Then address &= ", "
            ' The house number is used only together with a street. With no street it is dropped.
            If housenumber <> "" Then
                address &= housenumber & " " & street
            Else
                address &= street
            End If
        End If
        If locality <> "" Then
            If address <> "" Then address &= ", "
            address &= locality
        End If
        If area <> "" Then
            If address <> "" Then address &= ", "
            address &= area
        End If
        If town <> "" Then
            If address <> "" Then address &= ", "
            address &= town
        End If
        If county <> "" Then
            If address <> "" Then address &= ", "
            address &= county
        End If
        If postcode <> "" Then
            If address <> "" Then address &= ", "
            address &= postcode
        End If
        address = Trim(address)
        Return address

    End Function

    ''' <summary>
    ''' Loads an image file and returns it scaled for a width x height box as a frozen WPF
    ''' BitmapImage. crop fills the box and cuts the centre out. pad fits the image inside the box
    ''' on a background. fit scales a short image up to the box height. pad and fit are only looked
    ''' at when crop is False. A missing file is logged and returns Nothing, and any exception while
    ''' loading or drawing also returns Nothing.
    ''' </summary>
    Public Function resizeanypic(sourcefile As String, width As Integer, height As Integer, Optional crop As Boolean = True, Optional pad As Boolean = False, Optional fit As Boolean = False) As BitmapImage
        If File.Exists(sourcefile) Then
            Try
                Dim refimage As Bitmap = Nothing
                Dim _currentpadx As Integer = 0
                Dim _currentpady As Integer = 0
                ' A metafile (.wmf or .emf, in any case) is drawn onto a bitmap cleared to white, so
                ' the scaling below always works on a raster image of the same size.
                If {".wmf", ".emf"}.Contains(Path.GetExtension(sourcefile).ToLower) Then
                    'load image
                    Dim newImage As Image = Image.FromFile(sourcefile, True)

                    'create new bitmap based on the image
                    Dim newBitmap As Bitmap = New Bitmap(newImage)

                    'get a graphics object based on the bitmap
                    Dim newGraphics As Graphics = Graphics.FromImage(newBitmap)

                    'wipe out the bitmap and paint the stored image
                    newGraphics.Clear(System.Drawing.Color.White)
                    newGraphics.DrawImage(newImage, 0, 0, newImage.Width, newImage.Height)
                    newGraphics.Dispose()
                    newImage.Dispose()
                    'return new bitmap 
                    refimage = newBitmap
                Else
                    refimage = Image.FromFile(sourcefile)
                End If

                ' The working size starts as the source size. A source wider than the box is
                ' scaled to the box width first, keeping its aspect: 1600x1200 into width 800
                ' gives ratio 1.333 and 800x600.
                Dim workwidth1 As Integer = refimage.Width
                Dim workheight1 As Integer = refimage.Height
                If workwidth1 > width Then
                    Dim ratio As Decimal
                    If refimage.Width > refimage.Height Then
                        ratio = refimage.Width / refimage.Height
                        workwidth1 = width
                        workheight1 = workwidth1 / ratio
                    Else
                        ratio = refimage.Height / refimage.Width
                        workwidth1 = width
                        workheight1 = workwidth1 * ratio
                    End If
                End If
                ' In crop mode the working size is grown until both sides reach the box, so the
                ' later centre cut has no empty edges. Example: 800x600 into an 800x800 box is too
                ' short, so it becomes 800 high and CInt(800 * 1.333) = 1067 wide.
                If crop Then
                    'if crop then don't pad and ignore variables
                    'crop the image so 1px at least is out of spec
                    If workheight1 < height Then
                        Dim ratio As Decimal
                        If refimage.Width > refimage.Height Then
                            ratio = refimage.Width / refimage.Height
                            workheight1 = height
                            workwidth1 = CInt(height * ratio)
                        Else
                            ratio = refimage.Height / refimage.Width
                            workheight1 = height
                            workwidth1 = CInt(height / ratio)
                        End If
                    End If
                    If workwidth1 < width Then
                        Dim ratio As Decimal
                        If refimage.Width > refimage.Height Then
                            ratio = refimage.Width / refimage.Height
                            workwidth1 = width
                            workheight1 = width / ratio
                        Else
                            ratio = refimage.Height / refimage.Width
                            workwidth1 = width
                            workheight1 = width * ratio
                        End If
                    End If
                Else
                    ' In pad mode the drawn size is kept in _currentpadx and _currentpady, and the
                    ' canvas becomes exactly the box, so the image is drawn centred inside it.
                    If pad Then
                        Dim ratio As Decimal
                        If workheight1 > height Then
                            ratio = refimage.Height / refimage.Width
                            workheight1 = height
                            workwidth1 = height / ratio
                        End If
                        If workwidth1 > width Then
                            ratio = refimage.Width / refimage.Height
                            workwidth1 = width
                            workheight1 = height * ratio
                        End If
                        _currentpadx = workwidth1
                        _currentpady = workheight1
                        workwidth1 = width
                        workheight1 = height
                    End If
                    ' Fit only acts when the source is shorter than the box. It scales to the box
                    ' height and centres on a box-sized canvas, as pad does.
                    If fit Then
                        If refimage.Height < height Then
                            Dim ratio As Decimal
                            ratio = refimage.Height / refimage.Width
                            workheight1 = height
                            workwidth1 = height / ratio
                            _currentpadx = workwidth1
                            _currentpady = workheight1
                            workwidth1 = width
                            workheight1 = height
                        End If
                    End If
                End If
                ' The canvas size is the working size. That is the full box for pad and fit, and
                ' may be larger than the box for crop.
                Dim thumbImage As New Bitmap(workwidth1, workheight1)
                Dim g As Graphics = Graphics.FromImage(thumbImage)

                ' Only pad fills the canvas first, using the window background colour setting.
                If pad Then
                    Dim bgColour = My.Settings.WindowBackgroundColour
                    g.Clear(System.Drawing.Color.FromArgb(bgColour.A, bgColour.R, bgColour.G, bgColour.B))
                End If
                g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
                If _currentpadx > 0 Then
                    ' Pad and fit keep the drawn size, and the image is centred. For example,
                    ' 600x450 drawn in an 800x600 box lands at (100, 75).
                    Dim workcent As Rectangle = New Rectangle(CInt((width - _currentpadx) / 2), CInt((height - _currentpady) / 2), _currentpadx, _currentpady)
                    Dim sourcecent As Rectangle = New Rectangle(0, 0, refimage.Width, refimage.Height)
                    g.DrawImage(refimage, workcent, sourcecent, GraphicsUnit.Pixel)
                Else
                    ' With no centring, the whole source is stretched over the whole canvas.
                    g.DrawImage(refimage, New Rectangle(0, 0, workwidth1, workheight1), New Rectangle(0, 0, refimage.Width, refimage.Height), GraphicsUnit.Pixel)
                End If
                g.Dispose()
                Dim croppedimage As Bitmap

                ' The offsets centre the box on the canvas. With the 1067x800 example, cropx =
                ' CInt(133.5) = 134 and cropy = 0.
                Dim cropx As Integer = CInt((workwidth1 - width) / 2)
                Dim cropy As Integer = CInt((workheight1 - height) / 2)

                If crop Then
                    ' If the crop rectangle does not fit inside the canvas, Clone throws. The
                    ' Catch below then makes the function return Nothing.
                    croppedimage = thumbImage.Clone(New Rectangle(cropx, cropy, width, height), thumbImage.PixelFormat)
                Else
                    croppedimage = thumbImage
                End If

                Dim ms As New MemoryStream()
                ' The result is always JPEG-encoded, whatever the source format was.
                croppedimage.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg)
                ' Disposing the source releases the file, so it can be replaced while the show runs.
                refimage.Dispose()
                thumbImage.Dispose()
                croppedimage.Dispose()
                ' The bitmap is built from a copy of the encoded bytes, and Freeze lets it be used
                ' from threads other than the one that created it.
                Dim bmi As New System.Windows.Media.Imaging.BitmapImage
                bmi.BeginInit()
                bmi.StreamSource = New MemoryStream(ms.ToArray)
                bmi.EndInit()
                bmi.Freeze()
                Return bmi

            Catch ex As Exception
                Return Nothing
            End Try
        Else
            LogMessage($"File not found: {sourcefile}")
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Zero-pads the property id to 6 digits, or to 8 digits from 1000000 up, by adding a power of
    ''' ten and keeping the rightmost characters. Examples: 42 gives "000042", and 1234567 gives
    ''' "01234567".
    ''' </summary>
    Public Function GetPropertyString(propertyId As Int32) As String
        '// This function represents the standards laid down for image caching based on the 
        '// property
        Dim ourString As String = ""

        If propertyId >= 1000000 Then
            ourString = Right(CStr(100000000 + propertyId), 8)
        Else
            ourString = Right(CStr(1000000 + propertyId), 6)
        End If

        Return ourString

    End Function

    ''' <summary>
    ''' Builds a cached photo path of the form lanPath + ProgDir +
    ''' "\CACHE\q&lt;quality&gt;\p&lt;property&gt;_&lt;nn&gt;.jpg", with the photo number padded to
    ''' two digits. The ByRef path flag is set True when the quality folder exists and False when it
    ''' does not, and it is left untouched when _lanPath is empty. A zero-length file returns
    ''' Nothing without trying another quality.
    ''' </summary>
    Public Function getPhotoPath(propertyid As Integer, num As Int32, quality As Integer, ByRef path As Boolean) As String
        Dim photonumstring As String = num.ToString
        If photonumstring.Length < 2 Then photonumstring = "0" & photonumstring
        Dim propertystring As String = GetPropertyString(propertyid)

        If RollConn._lanPath <> "" Then
            '//Look in the cache
            Dim ImageCachePath As String = RollConn._lanPath & RollConn._ProgDir & "\CACHE\q" & quality.ToString & "\"
            If Directory.Exists(ImageCachePath) Then
                path = True
                Dim imagepath1 As String = ImageCachePath & "p" & propertystring & "_" & photonumstring & ".jpg"
                If File.Exists(imagepath1) Then
                    Try
                        Dim finfo As New FileInfo(imagepath1)
                        If finfo.Length > 0 Then
                            Return imagepath1
                        Else
                            Return Nothing
                        End If
                    Catch ex As Exception
                        Return Nothing
                    End Try
                Else
                    ' A missing file retries one quality lower down to 1. Property 42, photo 3,
                    ' quality 3 tries q3\p000042_03.jpg, then q2, then q1. Each step resets the
                    ' path flag, so a missing lower folder ends with the flag False.
                    If quality > 1 Then
                        Return getPhotoPath(propertyid, num, quality - 1, path)
                    Else
                        Return Nothing
                    End If
                End If
            Else
                path = False
                Return Nothing
            End If
        Else
            '// Not LIVE, use alternative
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Like getPhotoPath, but for floorplans. It always looks in CACHE\f1 with an "f" prefix and
    ''' has no fallback when the file is missing.
    ''' </summary>
    Public Function getFloorplanPath(propertyid As Integer, num As Integer, quality As Integer, ByRef path As Boolean) As String
        Dim photonumstring As String = num.ToString
        If photonumstring.Length < 2 Then photonumstring = "0" & photonumstring
        Dim propertystring As String = GetPropertyString(propertyid)

        If RollConn._lanPath <> "" Then
            '//Look in the cache
            Dim ImageCachePath As String = RollConn._lanPath & RollConn._ProgDir & "\CACHE\f1\"
            If Directory.Exists(ImageCachePath) Then
                path = True
                Dim imagepath1 As String = ImageCachePath & "f" & propertystring & "_" & photonumstring & ".jpg"
                If File.Exists(imagepath1) Then
                    Try
                        Dim finfo As New FileInfo(imagepath1)
                        If finfo.Length > 0 Then
                            Return imagepath1
                        Else
                            Return Nothing
                        End If
                    Catch ex As Exception
                        Return Nothing
                    End Try
                Else
                    Return Nothing
                End If
            Else
                path = False
                Return Nothing
            End If
        Else
            '// Not LIVE, use alternative
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Program mode 1 looks in the shared data\images\adverts folder, and modes above 1 look in the
    ''' working directory. Mode 0, or a missing base path, returns Nothing and leaves gotpath
    ''' unchanged. gotpath only reports whether the folder exists. The file itself may still be
    ''' missing.
    ''' </summary>
    Public Function getAdvertPath(ad As String, ByRef gotpath As Boolean) As String

        If (RollConn._lanPath <> "" And My.Settings.GlobalProgram = 1) Or (My.Settings.GlobalProgram > 1 And My.Settings.WorkingDirectory <> "") Then

            Dim advertPath As String = ""

            If My.Settings.GlobalProgram = 1 Then
                advertPath = Path.Combine(RollConn._lanPath, RollConn._ProgDir)
                advertPath = Path.Combine(advertPath, "data\images\adverts\")
            Else
                advertPath = My.Settings.WorkingDirectory
            End If

            If Directory.Exists(advertPath) Then
                gotpath = True
                Dim imagepath1 As String = Path.Combine(advertPath, ad)
                If File.Exists(imagepath1) Then
                    Return imagepath1
                Else
                    Return Nothing
                End If
            Else
                gotpath = False
                Return Nothing
            End If
        Else
            Return Nothing
        End If

    End Function

    Private Sub Window1_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized

        ' _loading stays True for the whole startup and is cleared only at the end of
        ' Window1_Loaded.
        _loading = True

        'Determine the program
        For Each commandLineArgument As DictionaryEntry In Application.CommandLineArgs
            If commandLineArgument.Key.ToString.ToLower = "/p" Then
                ' TryParse writes 0 when parsing fails, so a non-numeric /p leaves _program at 0
                ' and the setting unchanged.
                Int32.TryParse(commandLineArgument.Value, _program)
                If _program > 0 Then My.Settings.GlobalProgram = _program
            End If
            If commandLineArgument.Key.ToString.ToLower = "/o" Then
                Int32.TryParse(commandLineArgument.Value, _officeid)
                If _officeid > 0 Then My.Settings.LiveOffice = _officeid
            End If
            If commandLineArgument.Key.ToString.ToLower = "/e" Then
                ' A /e id makes Window1_Loaded load that saved view instead of showing the query
                ' dialog.
                Int32.TryParse(commandLineArgument.Value, _epvid)
            End If
        Next

        'Let the user choose the program if none is set
        If My.Settings.GlobalProgram = 0 And _program = 0 Then
            Dim form As New SoftwareSelect()
            Dim result As Boolean? = form.ShowDialog()
            If result = True Then
                If form.live Then _program = 1
                If form.winman Then _program = 2
                If form.alto Then _program = 3
                If form.jupix Then _program = 4
                If _program > 0 Then
                    My.Settings.GlobalProgram = _program
                    My.Settings.Save()
                End If
            End If
        End If

        ' Without a mode nothing below can be set up, so the window closes, and Exit Sub skips the
        ' rest of this handler.
        If My.Settings.GlobalProgram = 0 And _program = 0 Then
            MsgBox("Program not set - Please start from within suite")
            Me.Close()
            Exit Sub
        End If

        ' Only mode 1 gets a connection string here. A currency lookup failure is ignored, so the
        ' window still opens without that value.
        If My.Settings.GlobalProgram = 1 Then
            _connString = RollConn.getConnstring()
            If _connString <> "" Then
                Try
                    _currPrefix = getGlobalCurrency()
                Catch ex As Exception
                End Try
            End If
        End If

        Dim customLogo As BitmapImage = Nothing
        ' Picks the built-in logo for the mode, and for mode 1 also by RollConn._Brand.
        ' setCustomLogo, called next, can then replace it with a site logo file.
        Select Case My.Settings.GlobalProgram
            Case 1
                If RollConn._Brand = 2 Then
                    customLogo = New BitmapImage(New Uri("resources/vebralive_logo.png", UriKind.Relative))
                Else
                    customLogo = New BitmapImage(New Uri("resources/encorelive_logo.png", UriKind.Relative))
                End If
            Case 2
                customLogo = New BitmapImage(New Uri("resources/CFPwinMan_logo.png", UriKind.Relative))
            Case 3
                customLogo = New BitmapImage(New Uri("resources/TeldalinAlto.png", UriKind.Relative))
            Case 4
                customLogo = New BitmapImage(New Uri("resources/jupix.png", UriKind.Relative))
        End Select
        If customLogo IsNot Nothing Then imgLogo.Source = customLogo

        setCustomLogo()
        SetCustomIcons()

        txbAddress.Foreground = New SolidColorBrush(Colors.WhiteSmoke)
        txbAddress.FontWeight = FontWeights.Bold
        txbPrice.Foreground = New SolidColorBrush(Colors.White)

        ' Starts full screen with no window chrome, and the menu tick shows that state.
        mnuFullscreen.IsChecked = True
        Me.WindowStyle = WindowStyle.None
        Me.WindowState = WindowState.Maximized

    End Sub

    ''' <summary>
    ''' Replaces the main logo with a site logo file when one is found. Modes above 1 look only for
    ''' rslogo.png in the working directory. Mode 1 tries, in order, the install folder's local png
    ''' and jpg, then the shared data\images\custom png and jpg, and uses the first file that
    ''' exists. Mode 0 changes nothing.
    ''' </summary>
    Public Sub setCustomLogo()
        If My.Settings.GlobalProgram > 1 Then
            If My.Settings.WorkingDirectory <> "" Then
                Dim logoPath As String = Path.Combine(My.Settings.WorkingDirectory, "rslogo.png")
                If File.Exists(logoPath) Then
                    SetMainLogo(logoPath)
                End If
            End If
        Else
            If My.Settings.GlobalProgram = 1 Then
                Dim logoPath As String = Path.Combine(RollConn._InstallDir, "local\rslogo.png")
                If File.Exists(logoPath) Then
                    SetMainLogo(logoPath)
                Else
                    logoPath = Path.Combine(RollConn._InstallDir, "local\rslogo.jpg")
                    If File.Exists(logoPath) Then
                        SetMainLogo(logoPath)
                    Else
                        Dim logoPath1 As String = Path.Combine(RollConn._lanPath, RollConn._ProgDir)
                        Dim logoPath2 As String = Path.Combine(logoPath1, "data\images\custom\rslogo.png")
                        If File.Exists(logoPath2) Then
                            SetMainLogo(logoPath2)
                        Else
                            logoPath2 = Path.Combine(logoPath1, "data\images\custom\rslogo.jpg")
                            If File.Exists(logoPath2) Then
                                SetMainLogo(logoPath2)
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub Window1_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.WindowState = WindowState.Maximized
        Me.Activate()

        ' Footer row 1 gets a fixed height from settings. Columns 0 and 2 are star-sized, so they
        ' share the leftover width in the ratio of the two settings: 1 and 3 give a quarter and
        ' three quarters.
        gridResize.RowDefinitions(1).Height = New GridLength(My.Settings.FooterHeight)

        Dim footerSplitLeft = New GridLength(My.Settings.FooterSplitLeft, GridUnitType.Star)
        Dim footerSplitRight = New GridLength(My.Settings.FooterSplitRight, GridUnitType.Star)
        grdFooter.ColumnDefinitions(0).Width = footerSplitLeft
        grdFooter.ColumnDefinitions(2).Width = footerSplitRight

        ApplySettings()

        ' With no connection string the window runs from files, so a working directory is required
        ' first.
        If _connString = "" Then
            ' Keeps reopening the folder dialog until a directory is saved, so cancelling with no
            ' directory set just asks again.
            While My.Settings.WorkingDirectory = ""
                ChangeWorkingDirectory()
            End While

            'jupix user activation
            If My.Settings.GlobalProgram = 4 Then
                ' Mode 4 needs both credential settings. If either is empty, the user is told and
                ' the config screen is opened after the OK.
                If ((My.Settings.JupixClientID = String.Empty) Or (My.Settings.JupixPassphrase = String.Empty)) Then
                    If MessageBox.Show("Please set Jupix credentials on the Data tab") = MessageBoxResult.OK Then
                        LoadConfig()
                    End If
                End If
            End If

            If My.Settings.WorkingDirectory <> "" Then
                loadFromXML()
            End If
        Else
            ' The view text fetched for the command-line id is cached before LoadQuery(0) runs. A
            ' failed fetch is ignored, and the query still loads.
            If _epvid > 0 Then
                Try
                    _cachedEpViewText = ep_en_epvid_FETCH(_epvid)
                Catch ex As Exception
                End Try
                LoadQuery(0)
            End If
        End If

        ' With a database but no /e id, the user picks a query. This is the case when the id is 0
        ' or was not given.
        If _connString <> "" And _epvid = 0 Then selectQuery()
        _loading = False
    End Sub

    ''' <summary>
    ''' Opens the query dialog modally. Only OK stores the chosen office and group and loads that
    ''' query. Cancel leaves the current state as it is.
    ''' </summary>
    Public Sub selectQuery()
        Dim form As QueryWindow = New QueryWindow
        form.Connstring = _connString
        form.ShowDialog()
        Dim result As Boolean? = form.DialogResult
        If result = True Then
            _selectedOffice = form.selectedOffice
            _selectedQuickGroup = form.selectedQuery
            LoadQuery(form.selectedQuery)
        End If
    End Sub

    ''' <summary>
    ''' Opens the folder dialog at the current directory and saves the new path only on OK.
    ''' </summary>
    Public Sub ChangeWorkingDirectory()
        Dim form As FolderWindow = New FolderWindow
        form.workingDir = My.Settings.WorkingDirectory
        Dim result As Boolean? = form.ShowDialog
        If result = True Then
            My.Settings.WorkingDirectory = form.workingDir
            My.Settings.Save()
        End If
    End Sub

End Class
