' Hosts a window that shows properties, with timers for advancing to the next property, hiding the
' cursor and resuming after idle, plus a set of stored-procedure wrappers. The constructor loads
' an icon resource dictionary, blanks the detail text fields and wires the timer and mouse-move
' handlers, but starts no timer itself. Each database function opens its own SqlConnection from
' _connString, calls one stored procedure and returns a string, integer or DataTable, so
' _connString must hold a usable connection string before any of them runs.
' createPropertyListDynamic yields a view id of the kind that
' ep_u_property_fetch_list_byepview_extended and ep_en_epvid_FETCH take as input.
#Region "Imports"
Imports System.ComponentModel
Imports System.Threading.Thread
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Threading
Imports System.Data.SqlClient
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports OutlineFont
Imports TransitionEffects
#End Region

Partial Public Class Window1
    Inherits System.Windows.Window

#Region "Declarations"

    Private _propertySlideShow As Carousel.PropertySlideShow
    Private _tempPropertySlideShow As Carousel.PropertySlideShow


    Dim iconResourceDictionary As ResourceDictionary


    'Variables
    'CONNECTION STRING
    Dim _dataLoaded As Boolean
    Private _epvid As Integer
    Private _cachedEpViewText As String
    Private _connString As String
    Private _loading As Boolean = False
    Private _playing As Boolean = False
    Private _stop As Boolean = False
    Private _selectedOffice As Integer
    Private _selectedQuickGroup As Integer
    Private _program As Integer = 0
    Private _officeid As Integer = 0
    Private _currentIndex As Integer = 0
    Private _propertyCount As Integer = 0
    Private _advertNumber As Integer = 0


    ''' <summary>
    ''' DispatcherTimer raises Tick on the dispatcher thread, so its handlers can touch window
    ''' controls directly without marshalling.
    ''' </summary>
    Dim nextPropTimer As New System.Windows.Threading.DispatcherTimer
    Dim hideCursorTimer As New System.Windows.Threading.DispatcherTimer
    Dim idleResumeTimer As New System.Windows.Threading.DispatcherTimer

    'Internal Slideshow Lists
    Private listInternalsSmall As New List(Of ImageSource)
    Private listInternalsLarge As New List(Of ImageSource)
    Private listInternalsCaptions As New List(Of String)

    'Floorplan Slideshow Lists
    Private listFloorplans As New List(Of ImageSource)

    ''' <summary>
    ''' WithEvents lets these workers' event handlers be bound with Handles clauses elsewhere in the
    ''' class.
    ''' </summary>
    Private WithEvents _bwLoadFromDataBase As BackgroundWorker
    Private WithEvents _bwLoadFromXML As BackgroundWorker
    Private WithEvents _bwLoadFromAlto As BackgroundWorker
    Private WithEvents _bwLoadPictures As BackgroundWorker
    Private WithEvents _bwLoadInternals As BackgroundWorker
    Private WithEvents _bwLoadFloorplans As BackgroundWorker
    Private WithEvents _bwLoadAdvert As BackgroundWorker


    'Variables
    Private _queryDate As DateTime
    Private _xmlwritetime As DateTime


    ''' <summary>
    ''' Defaults to the pound sign, the same fallback getGlobalCurrency returns for an unknown or
    ''' missing currency code.
    ''' </summary>
    Private _currPrefix As String = "£"

#End Region


#Region "Constructors"
    ''' <summary>
    ''' Instantiate a new window.
    ''' </summary>

    Public Sub New()
        ' Set before InitializeComponent so the flag is already true while the designer-generated
        ' setup runs.
        _loading = True
        ' This call is required by the designer.

        InitializeComponent()

        iconResourceDictionary = New ResourceDictionary()
        ' The pack URI points into the RollingV2 assembly; assigning Source makes the dictionary
        ' load that XAML.
        iconResourceDictionary.Source = New Uri("/RollingV2;component/icons/iconDictionary.xaml", UriKind.RelativeOrAbsolute)

        ' Add any initialization after the InitializeComponent() call.
        txbAddress.Text = String.Empty
        txbPrice.Text = String.Empty
        otcBeds.Text = String.Empty
        otcBaths.Text = String.Empty
        otcRecp.Text = String.Empty
        otcEER.Text = String.Empty
        otcEIR.Text = String.Empty


        ' Giving the window its own NameScope lets names registered at run time be resolved
        ' against this window.
        System.Windows.NameScope.SetNameScope(Me, New System.Windows.NameScope)

        ' Handlers are attached here but no timer is started, so nothing ticks until Start is
        ' called on each.
        AddHandler nextPropTimer.Tick, AddressOf Me.OnTimer ' event to show the next property
        AddHandler idleResumeTimer.Tick, AddressOf OnResume


        AddHandler win1.MouseMove, AddressOf OnMouseMoveHandler
        AddHandler hideCursorTimer.Tick, AddressOf OnMouseHideHandler
        ' A tick fires three seconds after the timer starts and then every three seconds while it
        ' runs.
        hideCursorTimer.Interval = TimeSpan.FromSeconds(3)
        ' Thirty seconds separate this timer's start and its first tick.
        idleResumeTimer.Interval = TimeSpan.FromSeconds(30)


    End Sub

#End Region

#Region "Controls"

    Friend WithEvents gridImages As Grid
    Friend WithEvents grdBeds As Grid


#End Region

#Region "Functions"

#Region "Database functions"

    ''' <summary>
    ''' Takes the text value of ItemId and retrieves the Item Description from the U_Item table.
    ''' If no ItemDescription exists, ""is returned.
    ''' </summary>
    ''' <param name="itemid"></param>
    ''' <returns>U_Item Description</returns>
    ''' <remarks></remarks>
    Public Function ItemDescription(ByVal itemid As Object) As String
        Dim tempstring As String = ""
        ' DBNull and non-positive ids skip the database entirely and return the empty string.
        If itemid IsNot DBNull.Value AndAlso itemid > 0 Then
            ' The Using block disposes the connection even if Open or ExecuteReader throws.
            Using itemiddescriptionconnection As New SqlConnection(_connString)
                Dim itemiddescriptioncommand As New SqlCommand("ep_u_item_FETCH")
                With itemiddescriptioncommand
                    .Connection = itemiddescriptionconnection
                    .CommandType = CommandType.StoredProcedure
                    .CommandTimeout = 60
                    .Parameters.AddWithValue("@itemid", itemid)
                End With
                itemiddescriptionconnection.Open()
                Dim itemiddescriptionreader As SqlDataReader = itemiddescriptioncommand.ExecuteReader()
                If itemiddescriptionreader.HasRows Then
                    ' If the procedure returns several rows, only the last row's description is
                    ' kept.
                    While itemiddescriptionreader.Read()
                        tempstring = itemiddescriptionreader.Item("description").ToString
                    End While
                End If
                itemiddescriptionreader.Close()
                itemiddescriptionconnection.Close()
            End Using
        End If
        Return tempstring
    End Function

    Public Function ep_u_setting_FETCH(ByVal Section As String, ByVal SettingKey As String) As String
        Dim returnvalue As String
        Using ep_u_setting_FETCH_cnn As New SqlClient.SqlConnection(_connString)
            Dim ep_u_setting_FETCH_cmd As New SqlCommand("ep_u_setting_FETCH")
            With ep_u_setting_FETCH_cmd
                .Connection = ep_u_setting_FETCH_cnn
                .CommandType = CommandType.StoredProcedure
                .CommandTimeout = 60
                .Parameters.AddWithValue("@Section", Section)
                .Parameters.AddWithValue("@SettingKey", SettingKey)
                ' AddWithValue infers the parameter size from the value, so an 8000-character
                ' padded string lets the procedure return up to 8000 characters instead of being
                ' cut to the input length.
                Dim p1 As SqlParameter = .Parameters.AddWithValue("@SettingValue", New String(" "c, 8000))
                p1.Direction = ParameterDirection.InputOutput
                ep_u_setting_FETCH_cnn.Open()
                .ExecuteNonQuery()
                ep_u_setting_FETCH_cnn.Close()
                ' The output value is filled in once ExecuteNonQuery returns and stays readable
                ' after Close; Trim strips the leftover padding.
                returnvalue = p1.Value.ToString.Trim
            End With
        End Using
        Return returnvalue
    End Function

    Public Function ep_u_office_fetch_all() As DataTable
        Using ep_u_office_fetch_all_cnn As New SqlConnection(_connString)
            Dim ep_u_office_fetch_all_cmd As New SqlCommand("ep_u_office_fetch_all")
            With ep_u_office_fetch_all_cmd
                .Connection = ep_u_office_fetch_all_cnn
                .CommandType = CommandType.StoredProcedure
                Dim tempdatatable As New DataTable
                Dim da As New SqlDataAdapter(ep_u_office_fetch_all_cmd)
                ' Fill opens and closes the connection itself when it starts closed, so no
                ' explicit Open is needed here.
                da.Fill(tempdatatable)
                ep_u_office_fetch_all = tempdatatable
            End With
        End Using
    End Function

    ''' <summary>
    ''' Returns all rows the procedure yields for the office id, or an empty table if there are
    ''' none.
    ''' </summary>
    Public Function getQuickPropertyGroups(ByVal officeid As Integer) As DataTable
        Using connection As New SqlClient.SqlConnection(_connString)
            Dim command As New SqlClient.SqlCommand("ep_u_query_property_fetch_byofficeid")
            With command
                .Connection = connection
                .CommandType = CommandType.StoredProcedure
                .Parameters.AddWithValue("@OfficeId", officeid)
                Dim tempdatatable As New DataTable
                Dim da As New SqlDataAdapter(command)
                da.Fill(tempdatatable)
                getQuickPropertyGroups = tempdatatable
            End With
        End Using
    End Function

    Public Function createPropertyListDynamic(ByVal q1 As Integer) As Integer
        Using connection As New SqlClient.SqlConnection(_connString)
            Dim ep_u_query_property_createdynamic_command As New SqlClient.SqlCommand("ep_u_query_property_createdynamic")
            With ep_u_query_property_createdynamic_command
                .Connection = connection
                .CommandType = CommandType.StoredProcedure
                .Parameters.AddWithValue("@userid", 0)
                Dim p1 As SqlParameter = .Parameters.AddWithValue("@epvid", SqlDbType.Int)
                .Parameters.AddWithValue("@queryid1", q1)
                .Parameters.AddWithValue("@queryid2", 0)
                .Parameters.AddWithValue("@queryid3", 0)
                .Parameters.AddWithValue("@queryid4", 0)
                .Parameters.AddWithValue("@queryid5", 0)
                .Parameters.AddWithValue("@queryid6", 0)
                .Parameters.AddWithValue("@queryid7", 0)
                .Parameters.AddWithValue("@queryid8", 0)
                ' The direction must be set before ExecuteNonQuery, or the procedure's value is
                ' never copied back into the parameter.
                p1.Direction = ParameterDirection.Output
                connection.Open()
                .ExecuteNonQuery()
                ' Read only after ExecuteNonQuery, because the output value is not available
                ' before the command completes.
                Dim retval As Integer = CType(.Parameters("@epvid").Value, Integer)
                connection.Close()
                createPropertyListDynamic = retval
            End With
        End Using
    End Function

    ''' <summary>
    ''' Takes a view id, such as the one createPropertyListDynamic returns, and loads that view's
    ''' property rows into a DataTable.
    ''' </summary>
    Public Function ep_u_property_fetch_list_byepview_extended(ByVal epvid As Integer) As DataTable
        Using connection As New SqlClient.SqlConnection(_connString)
            Dim command As New SqlCommand("ep_u_property_fetch_list_byepview_extended")
            With command
                .Connection = connection
                .CommandType = CommandType.StoredProcedure
                .Parameters.AddWithValue("@epvid", epvid)
                Dim tempDataTable As New DataTable
                Dim da As New SqlDataAdapter(command)
                da.Fill(tempDataTable)
                ep_u_property_fetch_list_byepview_extended = tempDataTable
            End With
        End Using
    End Function

    Public Function ep_u_roomphoto_junc_FETCH_group(ByVal propertyid As Integer) As DataTable
        ' Ids of zero or below return Nothing instead of an empty table, so callers must check for
        ' Nothing before using the result.
        If propertyid > 0 Then
            Using connection As New SqlConnection(_connString)
                Dim command As New SqlClient.SqlCommand("ep_u_roomphoto_junc_FETCH_group")
                With command
                    .Connection = connection
                    .CommandType = CommandType.StoredProcedure
                    ' Sixty seconds replaces the default command timeout for this call.
                    .CommandTimeout = 60
                    .Parameters.AddWithValue("@PropertyId", propertyid)
                    Dim retval As New DataTable
                    Dim da As New SqlDataAdapter(command)
                    da.Fill(retval)
                    ep_u_roomphoto_junc_FETCH_group = retval
                End With
            End Using
        Else
            ep_u_roomphoto_junc_FETCH_group = Nothing
        End If
    End Function

    ''' <summary>
    ''' Retrieves the storage currency from the configuration.
    ''' For Storage purposes only.
    ''' 230 = GBP
    ''' 231 = EUR
    ''' 232 = USD
    ''' </summary>
    ''' <returns>£, €, or $</returns>
    ''' <remarks></remarks>
    Public Function getGlobalCurrency() As String
        ' Starting at 0 means a missing row or a null storagecurrency falls through to Case Else.
        Dim currencyCode As Integer = 0
        Using connection As New SqlConnection(_connString)
            Dim commandCurrency As New SqlCommand("ep_u_configuration_FETCH")
            With commandCurrency
                .Connection = connection
                .CommandType = CommandType.StoredProcedure
                connection.Open()
                Dim reader As SqlDataReader = commandCurrency.ExecuteReader()

                If reader.HasRows Then
                    ' With several configuration rows, the last one that holds a non-null code
                    ' wins.
                    While reader.Read()
                        If Not reader("storagecurrency") Is DBNull.Value Then
                            currencyCode = CType(reader("storagecurrency"), Integer)
                        End If
                    End While
                End If
                reader.Close()
                connection.Close()
            End With
        End Using
        ' For example, a stored code of 231 returns "€", while 0, or any code outside 230 to 232,
        ' returns "£".
        Select Case currencyCode
            Case 230
                getGlobalCurrency = "£"
            Case 231
                getGlobalCurrency = "€"
            Case 232
                getGlobalCurrency = "$"
            Case Else
                getGlobalCurrency = "£"
        End Select
    End Function

    ''' <summary>
    ''' Returns the trimmed epview text for the given view id, or the empty string when no row or
    ''' only null values come back.
    ''' </summary>
    Public Function ep_en_epvid_FETCH(ByVal epvid As Integer) As String
        Using connection As New SqlClient.SqlConnection(_connString)
            Dim command As New SqlClient.SqlCommand("ep_en_epvid_FETCH")
            With command
                .Connection = connection
                .CommandType = CommandType.StoredProcedure
                .Parameters.AddWithValue("@epvid", epvid)
                connection.Open()
                Dim cachedText As String = ""
                Dim rs As SqlDataReader = command.ExecuteReader()

                If rs.HasRows Then
                    ' As elsewhere, the last row with a non-null epview determines the result.
                    While rs.Read()
                        If Not rs("epview") Is DBNull.Value Then
                            cachedText = Trim(CType(rs("epview"), String))
                        End If
                    End While
                End If
                rs.Close()
                connection.Close()
                ep_en_epvid_FETCH = cachedText
            End With
        End Using
    End Function


#End Region



#End Region

End Class
