Imports System.Web
Imports System.Web.SessionState

''' <summary>
''' Test only, mapped as session.axd in the tests' copy of web.config: it stands for the sign-in of
''' the larger application. Each query value goes into the session under its name, but ActiveUsers
''' and LastActiveSessionTime, whose comma-separated entries become the application's lists. It
''' answers with the session's UserID and both lists.
''' </summary>
Public Class SessionHandler
    Implements IHttpHandler, IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

    Public Sub ProcessRequest(context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim lists As String() = {"ActiveUsers", "LastActiveSessionTime"}
        ' Titles holding markup are test values here, so request validation is passed by.
        Dim query As Specialized.NameValueCollection = context.Request.Unvalidated.QueryString
        For Each key As String In query
            If lists.Contains(key) Then
                context.Application(key) = New List(Of String)(query(key).Split(","c))
            Else
                context.Session(key) = query(key)
            End If
        Next
        context.Response.Write("UserID=" & context.Session("UserID"))
        For Each key As String In lists
            context.Response.Write(";" & key & "=" & String.Join(",", If(TryCast(context.Application(key), List(Of String)), New List(Of String))))
        Next
    End Sub

End Class
