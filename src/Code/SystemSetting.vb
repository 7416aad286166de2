Imports System.Web
Imports System.Data.OleDb
Imports System.Configuration

Namespace Passwordstate

    ''' <summary>
    ''' Both methods read every row of [SystemSettings] and close the connection through Using;
    ''' neither filters the rows, so how many rows the table holds decides what they return.
    ''' </summary>
    Public Class SystemSetting

        ''' <summary>
        ''' Reads the branded colour from the system settings and keeps it for this request, where
        ''' Common.ReturnCSSStyling finds it.
        ''' </summary>
        Public Shared Sub QueryBrandedColors()

            Using conn As OleDbConnection = New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)

                conn.Open()

                Dim Command As OleDbCommand = New OleDbCommand("SELECT BaseColor FROM [SystemSettings] ", conn)
                Dim Reader As OleDbDataReader = Command.ExecuteReader()

                ' With several rows the last BaseColor wins; with none, Items gets no BaseColor
                ' and ReturnCSSStyling writes an empty colour. Items lasts one request, so this
                ' must run before ReturnCSSStyling in the same request.
                Do While Reader.Read()
                    HttpContext.Current.Items("BaseColor") = Reader("BaseColor").ToString()
                Loop

                ' If ExecuteReader or Read throws, these lines are skipped, but the Using still
                ' disposes the connection.
                Reader.Dispose()
                Command.Dispose()

            End Using

        End Sub

        ''' <summary>
        ''' Returns the custom dialog title and logo file name from the system settings.
        ''' </summary>
        Public Shared Function QueryCustomDialogOptions() As DataTable

            ' The columns are untyped, so they hold strings; the table keeps both columns even
            ' when no row is read.
            Dim dt As New DataTable
            dt.Columns.Add("DialogTitle")
            dt.Columns.Add("DialogLogoFileName")

            Using conn As OleDbConnection = New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)

                conn.Open()

                Dim Command As OleDbCommand = New OleDbCommand("SELECT DialogTitle, DialogLogoFileName FROM [SystemSettings] ", conn)
                Dim Reader As OleDbDataReader = Command.ExecuteReader()

                Do While Reader.Read()
                    ' One table row per settings row; ToString turns a NULL column into "".
                    dt.Rows.Add(Reader("DialogTitle").ToString(), Reader("DialogLogoFileName").ToString())
                Loop

                Reader.Dispose()
                Command.Dispose()

            End Using

            ' Empty when [SystemSettings] has no rows, so callers must check Rows.Count.
            Return dt

        End Function

    End Class

End Namespace
