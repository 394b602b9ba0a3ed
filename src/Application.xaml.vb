Imports System.Windows

''' <summary>
''' The WPF application definition; StartupUri opens Window1 once Startup has run.
''' </summary>
Class Application

    ''' <summary>
    ''' The command line as switches: an argument written /x:value is stored under the key "/x" as
    ''' typed, with the text after the first colon as its value. Window1_Initialized reads it.
    ''' </summary>
    Public Shared CommandLineArgs As New Hashtable

    Private Sub Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
        For Each arg As String In e.Args
            Dim colon As Integer = arg.IndexOf(":"c)
            If arg.StartsWith("/") AndAlso colon > 1 Then
                CommandLineArgs(arg.Substring(0, colon)) = arg.Substring(colon + 1)
            End If
        Next
    End Sub

End Class
