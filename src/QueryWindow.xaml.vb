' Lets the user pick an office and one of that office's quick property groups, and closes as a
' dialog with the choice exposed through selectedOffice and selectedQuery. Connstring must be set
' before the window loads, since every lookup runs stored procedures over it. On load the office
' list is filled and the saved LiveOffice and LiveQuery settings are reselected. Each office
' change reloads the group list, and the Load button accepts only a group with a positive value.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls

Public Class QueryWindow
    Private _connString As String
    Public Property Connstring() As String
        Get
            Return _connString
        End Get
        Set(value As String)
            _connString = value
        End Set
    End Property

    Private _loading As Boolean = False

    ''' <summary>
    ''' SelectedValue is converted to Integer implicitly, so no selection reads as 0.
    ''' </summary>
    Public ReadOnly Property selectedOffice() As Integer
        Get
            Return cmbOffices.SelectedValue
        End Get
    End Property
    Public ReadOnly Property selectedQuery() As Integer
        Get
            Return cmbQuickGroups.SelectedValue
        End Get
    End Property
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub QueryWindow_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized

    End Sub

    Private Sub QueryWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' With an empty connection string both lists stay empty and nothing is reselected.
        If Connstring <> "" Then
            _loading = True
            ' Failures in either block are swallowed, so a bad connection just leaves the lists
            ' empty.
            Try
                Me.cmbOffices.DataContext = ep_u_office_fetch_all()
                ' When this changes the selection, cmbOffices_SelectionChanged runs and loads the
                ' groups, and the next block loads them again.
                cmbOffices.SelectedValue = My.Settings.LiveOffice
            Catch ex As Exception

            End Try
            Try
                ' With no office selected, the empty value becomes 0 as the office id.
                cmbQuickGroups.DataContext = getQuickPropertyGroups(cmbOffices.SelectedValue)
                cmbQuickGroups.SelectedValue = My.Settings.LiveQuery
            Catch ex As Exception
            End Try
            _loading = False
        End If
    End Sub

    Function ep_u_office_fetch_all() As DataTable
        ' The adapter opens the closed connection for Fill and closes it again; Using disposes it.
        Using thisConnection As New System.Data.SqlClient.SqlConnection(_connString)
            Dim command = New System.Data.SqlClient.SqlCommand("ep_u_office_fetch_all")
            command.Connection = thisConnection
            command.CommandType = System.Data.CommandType.StoredProcedure

            Dim datatable As New DataTable
            Dim adapter As New SqlDataAdapter(command)
            adapter.Fill(datatable)

            Return datatable
        End Using
    End Function

    Public Function getQuickPropertyGroups(officeid As Integer) As DataTable
        Using thisConnection As New System.Data.SqlClient.SqlConnection(_connString)
            Dim command = New SqlClient.SqlCommand("ep_u_query_property_fetch_byofficeid")
            command.Connection = thisConnection
            command.CommandType = System.Data.CommandType.StoredProcedure
            command.Parameters.AddWithValue("@OfficeId", officeid)

            Dim datatable As New DataTable
            Dim adapter As New SqlDataAdapter(command)
            adapter.Fill(datatable)

            Return datatable
        End Using
    End Function

    Private Sub LoadButton_Click(sender As Object, e As RoutedEventArgs) Handles LoadButton.Click
        If cmbQuickGroups.SelectedItem IsNot Nothing Then
            ' A selected group whose value is 0 or less neither closes the dialog nor shows a
            ' message.
            If cmbQuickGroups.SelectedValue > 0 Then
                DialogResult = True
            End If
        Else
            MsgBox("There are no quickgroups to load")
        End If
    End Sub

    Private Sub CancelButton_Click(sender As Object, e As RoutedEventArgs) Handles CancelButton.Click
        DialogResult = False
    End Sub

    ''' <summary>
    ''' Fires on user changes and also while the Loaded handler restores the saved office.
    ''' </summary>
    Private Sub cmbOffices_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cmbOffices.SelectionChanged
        Try
            cmbQuickGroups.DataContext = getQuickPropertyGroups(cmbOffices.SelectedValue)
        Catch ex As Exception
            MsgBox("Couldn't get quick groups")
        End Try
    End Sub
End Class
