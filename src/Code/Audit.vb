Imports System.Web
Imports System.Data.OleDb
Imports System.Data.SQLite
Imports System.Configuration

Namespace Passwordstate

    Public Class Audit

        ''' <summary>
        ''' Writes an audit row for the signed-in user: to the database when PassiveNode is "false",
        ''' else to the local HighAvailability.db file.
        ''' </summary>
        Public Shared Sub AddAuditing(ByVal strActivity As String, ByVal strDescription As String, ByVal intPasswordListID As Integer, ByVal intPasswordID As Integer)

            Dim Session As SessionState.HttpSessionState = HttpContext.Current.Session

            Dim strColumns As String = "AuditDate, UserID, FirstName, Surname, Activity, Description, IPAddress, PasswordListID, PasswordID, Platform"
            Dim strSQL As String = "INSERT INTO [Auditing] (" & strColumns & ") VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"

            ' The values follow the column list, as the "?" placeholders are bound by position. A
            ' zero ID means no password list or password is involved, so NULL is stored.
            Dim Names As String() = strColumns.Split(New String() {", "}, StringSplitOptions.None)
            Dim Values As Object() = {Common.GetCurrentDateTime(), Session("UserID"), Session("FirstName"), Session("Surname"), Left(strActivity, 50), Left(strDescription, 1000), Common.GetIPAddress(),
                                      If(intPasswordListID <> 0, CObj(intPasswordListID), DBNull.Value), If(intPasswordID <> 0, CObj(intPasswordID), DBNull.Value), 0}

            If ConfigurationManager.AppSettings("PassiveNode").ToString().ToLower() = "false" Then

                Using conn As New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
                    Using cmd As New OleDbCommand(strSQL, conn)
                        For i As Integer = 0 To Names.Length - 1
                            cmd.Parameters.AddWithValue(Names(i), Values(i))
                        Next
                        conn.Open()
                        cmd.ExecuteNonQuery()
                    End Using
                End Using

            Else

                Using conn As New SQLiteConnection("data source=" & HttpContext.Current.Server.MapPath("~/App_Data/HighAvailability.db"))
                    Using cmd As New SQLiteCommand(strSQL, conn)
                        For i As Integer = 0 To Names.Length - 1
                            cmd.Parameters.AddWithValue(Names(i), Values(i))
                        Next
                        conn.Open()
                        cmd.ExecuteNonQuery()
                    End Using
                End Using

            End If

        End Sub

    End Class

End Namespace
