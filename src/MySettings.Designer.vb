<Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.1.0.0"), _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

    Public Shared ReadOnly Property [Default]() As MySettings
        Get
            Return defaultInstance
        End Get
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("2")> _
    Public Property LiveOffice() As Integer
        Get
            Return CType(Me("LiveOffice"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("LiveOffice") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property LiveQuery() As Integer
        Get
            Return CType(Me("LiveQuery"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("LiveQuery") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property BedsShow() As Boolean
        Get
            Return CType(Me("BedsShow"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("BedsShow") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("200")> _
    Public Property BedsSize() As Integer
        Get
            Return CType(Me("BedsSize"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("BedsSize") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("200")> _
    Public Property StatusFlashSize() As Integer
        Get
            Return CType(Me("StatusFlashSize"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("StatusFlashSize") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("100")> _
    Public Property FooterHeight() As Integer
        Get
            Return CType(Me("FooterHeight"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("FooterHeight") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("45")> _
    Public Property FooterSplitLeft() As Integer
        Get
            Return CType(Me("FooterSplitLeft"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("FooterSplitLeft") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("45")> _
    Public Property FooterSplitRight() As Integer
        Get
            Return CType(Me("FooterSplitRight"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("FooterSplitRight") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("#88FCFCFC")> _
    Public Property FooterBackground() As Global.System.Windows.Media.Color
        Get
            Dim f = Me("FooterBackground")
            If f Is Nothing Then
                Return New System.Windows.Media.Color()
            End If
            Return CType(f, System.Windows.Media.Color)
        End Get
        Set(ByVal value As Global.System.Windows.Media.Color)
            Me("FooterBackground") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("#FFFFFFFF")> _
    Public Property FooterForeground() As Global.System.Windows.Media.Color
        Get
            Dim f = Me("FooterForeground")
            If f Is Nothing Then
                Return New System.Windows.Media.Color()
            End If
            Return CType(f, System.Windows.Media.Color)
        End Get
        Set(ByVal value As Global.System.Windows.Media.Color)
            Me("FooterForeground") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property PropertyTransition() As Integer
        Get
            Return CType(Me("PropertyTransition"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("PropertyTransition") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("3")> _
    Public Property PropertyTransitionTime() As Integer
        Get
            Return CType(Me("PropertyTransitionTime"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("PropertyTransitionTime") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property AdvertTransition() As Integer
        Get
            Return CType(Me("AdvertTransition"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("AdvertTransition") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("3")> _
    Public Property AdvertTransitionTime() As Integer
        Get
            Return CType(Me("AdvertTransitionTime"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("AdvertTransitionTime") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("3")> _
    Public Property PropertyDisplayTime() As Integer
        Get
            Return CType(Me("PropertyDisplayTime"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("PropertyDisplayTime") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property RSSFeedEnabled() As Boolean
        Get
            Return CType(Me("RSSFeedEnabled"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("RSSFeedEnabled") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("Top")> _
    Public Property RSSFeedDock() As Global.System.Windows.Controls.Dock
        Get
            Return CType(Me("RSSFeedDock"), Global.System.Windows.Controls.Dock)
        End Get
        Set(ByVal value As Global.System.Windows.Controls.Dock)
            Me("RSSFeedDock") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("http://newsrss.bbc.co.uk/rss/newsonline_uk_edition/front_page/rss.xml")> _
    Public Property RSSFeedURL() As String
        Get
            Return CType(Me("RSSFeedURL"), String)
        End Get
        Set(ByVal value As String)
            Me("RSSFeedURL") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("5")> _
    Public Property RSSFeedSpeed() As Integer
        Get
            Return CType(Me("RSSFeedSpeed"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("RSSFeedSpeed") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("20")> _
    Public Property RSSFontSize() As Integer
        Get
            Return CType(Me("RSSFontSize"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("RSSFontSize") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("60")> _
    Public Property RSSRefreshTime() As String
        Get
            Return CType(Me("RSSRefreshTime"), String)
        End Get
        Set(ByVal value As String)
            Me("RSSRefreshTime") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("#FF224499")> _
    Public Property RSSPrimary() As Global.System.Windows.Media.Color
        Get
            Dim f = Me("RSSPrimary")
            If f Is Nothing Then
                Return New System.Windows.Media.Color()
            End If
            Return CType(f, System.Windows.Media.Color)
        End Get
        Set(ByVal value As Global.System.Windows.Media.Color)
            Me("RSSPrimary") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("#FF22AADD")> _
    Public Property RSSSecondary() As Global.System.Windows.Media.Color
        Get
            Dim f = Me("RSSSecondary")
            If f Is Nothing Then
                Return New System.Windows.Media.Color()
            End If
            Return CType(f, System.Windows.Media.Color)
        End Get
        Set(ByVal value As Global.System.Windows.Media.Color)
            Me("RSSSecondary") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("#22CCEE44")> _
    Public Property RSSBackgroundColour() As Global.System.Windows.Media.Color
        Get
            Dim f = Me("RSSBackgroundColour")
            If f Is Nothing Then
                Return New System.Windows.Media.Color()
            End If
            Return CType(f, System.Windows.Media.Color)
        End Get
        Set(ByVal value As Global.System.Windows.Media.Color)
            Me("RSSBackgroundColour") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("#FFEEEEEE")> _
    Public Property WindowBackgroundColour() As Global.System.Windows.Media.Color
        Get
            Dim f = Me("WindowBackgroundColour")
            If f Is Nothing Then
                Return New System.Windows.Media.Color()
            End If
            Return CType(f, System.Windows.Media.Color)
        End Get
        Set(ByVal value As Global.System.Windows.Media.Color)
            Me("WindowBackgroundColour") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property AdvertEnabled() As Boolean
        Get
            Return CType(Me("AdvertEnabled"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("AdvertEnabled") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property StatusFlashShow() As Boolean
        Get
            Return CType(Me("StatusFlashShow"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("StatusFlashShow") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property PropertyTransitionRandom() As Boolean
        Get
            Return CType(Me("PropertyTransitionRandom"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("PropertyTransitionRandom") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property InternalPhotoShow() As Boolean
        Get
            Return CType(Me("InternalPhotoShow"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("InternalPhotoShow") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("2")> _
    Public Property InternalPhotoTransTime() As Integer
        Get
            Return CType(Me("InternalPhotoTransTime"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("InternalPhotoTransTime") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property FloorplanShow() As Boolean
        Get
            Return CType(Me("FloorplanShow"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("FloorplanShow") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("2")> _
    Public Property InternalPhotoDisplayTime() As Integer
        Get
            Return CType(Me("InternalPhotoDisplayTime"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("InternalPhotoDisplayTime") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("4")> _
    Public Property AdvertInterval() As Integer
        Get
            Return CType(Me("AdvertInterval"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("AdvertInterval") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property AdvertSameAsProp() As Boolean
        Get
            Return CType(Me("AdvertSameAsProp"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("AdvertSameAsProp") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("3")> _
    Public Property AdvertDisplayTime() As String
        Get
            Return CType(Me("AdvertDisplayTime"), String)
        End Get
        Set(ByVal value As String)
            Me("AdvertDisplayTime") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property WorkingDirectory() As String
        Get
            Return CType(Me("WorkingDirectory"), String)
        End Get
        Set(ByVal value As String)
            Me("WorkingDirectory") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property AdvertJpgs() As String
        Get
            Return CType(Me("AdvertJpgs"), String)
        End Get
        Set(ByVal value As String)
            Me("AdvertJpgs") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property InternalPhotoGrow() As Boolean
        Get
            Return CType(Me("InternalPhotoGrow"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("InternalPhotoGrow") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("180")> _
    Public Property QueryRefresh() As Integer
        Get
            Return CType(Me("QueryRefresh"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("QueryRefresh") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property GlobalProgram() As Integer
        Get
            Return CType(Me("GlobalProgram"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("GlobalProgram") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property LiveBrand() As Integer
        Get
            Return CType(Me("LiveBrand"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("LiveBrand") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property PriceQualifier() As Boolean
        Get
            Return CType(Me("PriceQualifier"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("PriceQualifier") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property AddressHousename() As Boolean
        Get
            Return CType(Me("AddressHousename"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("AddressHousename") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property AddressHousenumber() As Boolean
        Get
            Return CType(Me("AddressHousenumber"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("AddressHousenumber") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property AddressStreet() As Boolean
        Get
            Return CType(Me("AddressStreet"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("AddressStreet") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property AddressLocality() As Boolean
        Get
            Return CType(Me("AddressLocality"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("AddressLocality") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property AddressArea() As Boolean
        Get
            Return CType(Me("AddressArea"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("AddressArea") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property AddressTown() As Boolean
        Get
            Return CType(Me("AddressTown"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("AddressTown") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property AddressCounty() As Boolean
        Get
            Return CType(Me("AddressCounty"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("AddressCounty") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property AddressPostcode() As Boolean
        Get
            Return CType(Me("AddressPostcode"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("AddressPostcode") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("Segoe UI")> _
    Public Property FooterFont() As Global.System.Windows.Media.FontFamily
        Get
            Return CType(Me("FooterFont"), Global.System.Windows.Media.FontFamily)
        End Get
        Set(ByVal value As Global.System.Windows.Media.FontFamily)
            Me("FooterFont") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("Segoe UI")> _
    Public Property RSSFont() As Global.System.Windows.Media.FontFamily
        Get
            Return CType(Me("RSSFont"), Global.System.Windows.Media.FontFamily)
        End Get
        Set(ByVal value As Global.System.Windows.Media.FontFamily)
            Me("RSSFont") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property PropertyCropImage() As Boolean
        Get
            Return CType(Me("PropertyCropImage"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("PropertyCropImage") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property ShowSoldoverSSTC() As Boolean
        Get
            Return CType(Me("ShowSoldoverSSTC"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("ShowSoldoverSSTC") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property Upgraded() As Boolean
        Get
            Return CType(Me("Upgraded"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("Upgraded") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property FooterDropShadow() As Boolean
        Get
            Return CType(Me("FooterDropShadow"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("FooterDropShadow") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property RandomSequence() As Boolean
        Get
            Return CType(Me("RandomSequence"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("RandomSequence") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property AdvertCropImage() As Boolean
        Get
            Return CType(Me("AdvertCropImage"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("AdvertCropImage") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property JupixClientID() As String
        Get
            Return CType(Me("JupixClientID"), String)
        End Get
        Set(ByVal value As String)
            Me("JupixClientID") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property JupixPassphrase() As String
        Get
            Return CType(Me("JupixPassphrase"), String)
        End Get
        Set(ByVal value As String)
            Me("JupixPassphrase") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property JupixDepartment() As String
        Get
            Return CType(Me("JupixDepartment"), String)
        End Get
        Set(ByVal value As String)
            Me("JupixDepartment") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property ShowPrice() As Boolean
        Get
            Return CType(Me("ShowPrice"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("ShowPrice") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property ShowAddress() As Boolean
        Get
            Return CType(Me("ShowAddress"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("ShowAddress") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property PriceCommas() As Boolean
        Get
            Return CType(Me("PriceCommas"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("PriceCommas") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("#FFFF0000")> _
    Public Property FlashBackground() As Global.System.Windows.Media.Color
        Get
            Dim f = Me("FlashBackground")
            If f Is Nothing Then
                Return New System.Windows.Media.Color()
            End If
            Return CType(f, System.Windows.Media.Color)
        End Get
        Set(ByVal value As Global.System.Windows.Media.Color)
            Me("FlashBackground") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property IncludeEPC() As Boolean
        Get
            Return CType(Me("IncludeEPC"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("IncludeEPC") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property EPCoption() As Integer
        Get
            Return CType(Me("EPCoption"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("EPCoption") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property FadeMain() As Boolean
        Get
            Return CType(Me("FadeMain"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("FadeMain") = value
        End Set
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("asp")> _
    Public ReadOnly Property WanSqlUser() As String
        Get
            Return CType(Me("WanSqlUser"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("<password>")> _
    Public ReadOnly Property WanSqlPassword() As String
        Get
            Return CType(Me("WanSqlPassword"), String)
        End Get
    End Property
End Class

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.RollingV2.MySettings
            Get
                Return Global.RollingV2.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
