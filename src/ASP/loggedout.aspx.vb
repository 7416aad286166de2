' Builds and serves a fixed page telling the user that their session has ended. It lays out a head
' with an icon, a stylesheet, inline CSS and a script, and a form holding two message panels: one
' for an ordinary logout and one for an expired remote-locations subscription. FrameworkInitialize
' runs __BuildControlTree, which calls the builder functions in document order and appends each
' result to its parent through IParserAccessor.AddParsedSubObject, so the call order is the render
' order. Named builders also store their control in an inherited field, which gives the base class
' access to it. Every builder reports its control to an optional tracing helper that is looked up
' once by reflection.
Imports System.Reflection
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP

    ''' <summary>
    ''' Page type for ~/loggedout.aspx. The control fields assigned below (litHead, Head1,
    ''' LoginButton and the rest) are not declared in this class, so they come from the
    ''' Global.loggedout base class. Renaming or removing a field there breaks the matching builder
    ''' here.
    ''' </summary>
    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class loggedout_aspx
        Inherits Global.loggedout

        ''' <summary>
        ''' Shared by every instance of the page. It is set after the first constructor call, so the
        ''' dependency list is built only once per type.
        ''' </summary>
        Private Shared __initialized As Boolean
        ''' <summary>
        ''' Holds the wrapped dependency list from GetWrappedFileDependencies. FrameworkInitialize
        ''' passes the same object to AddWrappedFileDependencies for every instance.
        ''' </summary>
        Private Shared __fileDependencies As Object
        ''' <summary>
        ''' Resolved once, when the type initializes. It is Nothing whenever the helper type or
        ''' method cannot be found, and then every trace report below does nothing.
        ''' </summary>
        Private Shared __PageInspector_SetTraceDataMethod As MethodInfo = __PageInspector_LoadHelper("SetTraceData")

        <DebuggerNonUserCode()>
        Public Sub New()
            Me.AppRelativeVirtualPath = "~/loggedout.aspx"
            If Not __initialized Then
                ' Both the markup file and its code-behind file are listed, so a change to either
                ' one is registered as a dependency of this page.
                Dim dependencies() As String = {"~/loggedout.aspx", "~/loggedout.aspx.vb"}
                __fileDependencies = GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' ScriptTimeout is in seconds and is reassigned on every construction, not only the
            ' first. 30,000,000 seconds is about 347 days.
            Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' Returning False means that handlers named by convention in the base class (such as
        ''' Page_Load) are not attached automatically. Any event handling must be wired explicitly,
        ''' for example with Handles or AddHandler.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control2() As LiteralControl
            ' The doctype literal comes first in the page. Literal builders pass True as the last
            ' trace element, while server-control builders pass False.
            Dim ctrl As New LiteralControl(vbCrLf & vbCrLf &
                "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" & vbCrLf &
                vbCrLf)
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 99, 129, True})
            Return ctrl
        End Function

        ''' <summary>
        ''' Type.GetType is called with throwOnError False and ignoreCase False, so a missing
        ''' assembly or type gives Nothing instead of an exception. GetMethod likewise returns
        ''' Nothing when no public method by that name exists.
        ''' </summary>
        Private Shared Function __PageInspector_LoadHelper(helperName As String) As MethodInfo
            Dim helperType As Type = Type.GetType("Microsoft.WebTools.BrowserLink.Runtime.WebForms.TraceHelpers, Microsoft.WebTools.BrowserLink.Tracing, Version=16.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", False, False)
            If helperType IsNot Nothing Then
                Return helperType.GetMethod(helperName)
            Else
                Return Nothing
            End If
        End Function

        Private Sub __PageInspector_SetTraceData(parameters As Object())
            If __PageInspector_SetTraceDataMethod IsNot Nothing Then
                ' The helper is invoked as a static method (target Nothing), with the array
                ' elements as its argument list. Each call site here passes five elements. An
                ' exception thrown inside the helper would surface wrapped in a
                ' TargetInvocationException.
                __PageInspector_SetTraceDataMethod.Invoke(Nothing, parameters)
            End If
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control3() As LiteralControl
            ' Opens the html element. The matching close tag is emitted by
            ' __BuildControl__control25 at the very end of the tree.
            Dim ctrl As New LiteralControl(vbCrLf & vbCrLf &
                "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf)
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 316, 49, True})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control4() As HtmlLink
            Dim ctrl As New HtmlLink()
            ' Attributes set through IAttributeAccessor are rendered as written on the link tag.
            ' Href uses ~/, so it is resolved relative to the application root at render time.
            CType(ctrl, IAttributeAccessor).SetAttribute("rel", "shortcut icon")
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "image/x-icon")
            ctrl.Href = "~/images/favicon.ico"
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 403, 76, False})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control5() As HtmlLink
            Dim ctrl As New HtmlLink()
            ' Site stylesheet. It is added after the icon link and before the title, following the
            ' order used in __BuildControlHead1.
            ctrl.Href = "~/App_Themes/stylesheet-8000.css"
            CType(ctrl, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "text/css")
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 485, 81, False})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control6() As HtmlTitle
            ' The title control gets no text here, so the title stays empty unless other code sets
            ' it.
            Dim ctrl As New HtmlTitle()
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 572, 15, False})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllitHead() As Literal
            Dim ctrl As New Literal()
            ' The field is assigned before the ID is set. The Literal is an empty placeholder
            ' inside the head, filled only if other code gives it text.
            litHead = ctrl
            ctrl.ID = "litHead"
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 589, 43, False})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control7() As LiteralControl
            ' Inline CSS fixes html, body and form to full height and hides overflow. #centered
            ' places its top-left corner at the viewport midpoint, then the negative margins pull
            ' the box 200px up and 250px left. The literal also loads jQuery from /App_JScript,
            ' after the style block.
            Dim ctrl As New LiteralControl(vbCrLf &
                "    " & vbCrLf &
                "    <style type=""text/css"">" & vbCrLf &
                "    html, body, form " & vbCrLf &
                "    {" & vbCrLf &
                vbTab & "    height:100%;" & vbCrLf &
                vbTab & "    margin:0;" & vbCrLf &
                vbTab & "    padding:0;" & vbCrLf &
                vbTab & "    overflow:hidden;" & vbCrLf &
                "    }" & vbCrLf &
                vbCrLf &
                "     #centered" & vbCrLf &
                "    {" & vbCrLf &
                "        width: 580px;" & vbCrLf &
                "        position: absolute;" & vbCrLf &
                "        top: 50%;" & vbCrLf &
                "        left: 50%;" & vbCrLf &
                "        background-color: #cdcdcd;" & vbCrLf &
                "        padding: 1px;" & vbCrLf &
                "        margin: -200px auto auto -250px; /* text-align: center; */" & vbCrLf &
                "    }" & vbCrLf &
                vbCrLf &
                "    .titleHeader {" & vbCrLf &
                "        text-align: right; " & vbCrLf &
                "        vertical-align: top; " & vbCrLf &
                "        width: 470px; /* needs to be 30px less than the #centered width above so it displays right aligned, cross browser*/" & vbCrLf &
                "    }" & vbCrLf &
                vbCrLf &
                "</style>" & vbCrLf &
                "    <script type=""text/javascript"" src=""/App_JScript/jquery-3.4.1.min.js""></script>" & vbCrLf &
                "    ")
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 632, 714, True})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control8() As LiteralControl
            ' LogBackIn sets the location of the topmost window to the site root. Because it
            ' navigates top rather than the current frame, the whole browser window leaves this
            ' page even when the page is shown inside a frame.
            Dim ctrl As New LiteralControl(vbCrLf &
                "<script type=""text/javascript"">" & vbCrLf &
                vbCrLf &
                "    function LogBackIn() {" & vbCrLf &
                "            top.document.location.href = '/';" & vbCrLf &
                "    }" & vbCrLf &
                "</script>" & vbCrLf)
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 1402, 130, True})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlRadCodeBlock1() As Telerik.Web.UI.RadCodeBlock
            Dim ctrl As New Telerik.Web.UI.RadCodeBlock()
            ' The code block wraps the LogBackIn script literal, which is its only child, and is
            ' the last child of the head.
            RadCodeBlock1 = ctrl
            ctrl.ID = "RadCodeBlock1"
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(__BuildControl__control8())
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 1346, 209, False})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlHead1() As HtmlHead
            ' Children are added in render order: icon, stylesheet, title, litHead placeholder,
            ' CSS/jQuery block, then the script code block. Reordering these calls reorders the
            ' emitted head markup.
            Dim ctrl As New HtmlHead("head")
            Head1 = ctrl
            ctrl.ID = "Head1"
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(__BuildControl__control4())
            parser.AddParsedSubObject(__BuildControl__control5())
            parser.AddParsedSubObject(__BuildControl__control6())
            parser.AddParsedSubObject(__BuildControllitHead())
            parser.AddParsedSubObject(__BuildControl__control7())
            parser.AddParsedSubObject(__BuildControlRadCodeBlock1())
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 365, 1199, False})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control9() As LiteralControl
            ' Opens the body with the BaseColor class. The form follows, and
            ' __BuildControl__control25 closes the body.
            Dim ctrl As New LiteralControl(vbCrLf &
                "<body class=""BaseColor"">" & vbCrLf &
                "    ")
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 1564, 32, True})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control10() As LiteralControl
            Dim ctrl As New LiteralControl(vbCrLf & "    ")
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 1628, 6, True})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlRadScriptManager1() As Telerik.Web.UI.RadScriptManager
            Dim ctrl As New Telerik.Web.UI.RadScriptManager()
            RadScriptManager1 = ctrl
            ctrl.ID = "RadScriptManager1"
            ' AsyncPostBackTimeout is in seconds, so partial postbacks may run for up to one hour
            ' (3600 s). The script manager is the first server control inside form1.
            ctrl.AsyncPostBackTimeout = 3600
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 1634, 119, False})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control11() As LiteralControl
            ' Opens the wrapper div, the centered div, the outer table, its cell, the inner header
            ' table and the header cell. These tags are closed later by __BuildControl__control12,
            ' __BuildControl__control23 and __BuildControl__control24, so editing one literal
            ' needs a matching edit in the others.
            Dim ctrl As New LiteralControl(vbCrLf &
                "                " & vbCrLf &
                "    <div id=""wrapper"" style=""width: 100%; height: 100%;"">" & vbCrLf &
                "    <div id=""centered"">" & vbCrLf &
                vbCrLf &
                "        <table cellspacing=""0"" cellpadding=""0"" style=""width: 100%; background-color: white !important; border-style: none;"">" & vbCrLf &
                "            <tr>" & vbCrLf &
                "                <td style=""vertical-align: top;"">" & vbCrLf &
                "                    <table cellspacing=""0"" cellpadding=""0"" style=""width: 100%;"">" & vbCrLf &
                "                        <tr>" & vbCrLf &
                "                            <td class=""BaseColor"" style=""vertical-align: top; height: 30px; color: white; font-size: 14px; padding-top: 4px; padding-left: 8px;"">" & vbCrLf &
                "                                ")
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 1753, 608, True})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlDialogTitleLabel() As Label
            Dim ctrl As New Label()
            DialogTitleLabel = ctrl
            ' ApplyStyleSheetSkin applies any skin from the page's StyleSheetTheme before the
            ' properties are set. Properties assigned afterwards take precedence over skin values.
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "DialogTitleLabel"
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 2361, 60, False})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control12() As LiteralControl
            ' Closes the header cell, row and inner table opened in __BuildControl__control11,
            ' leaving the outer cell open for the two panels.
            Dim ctrl As New LiteralControl(vbCrLf &
                "                            </td>" & vbCrLf &
                "                        </tr>" & vbCrLf &
                "                     </table>" & vbCrLf &
                "                    ")
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 2421, 119, True})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control13() As LiteralControl
            ' Opens the fixed-height container for the standard panel. __BuildControl__control18
            ' closes it.
            Dim ctrl As New LiteralControl(vbCrLf &
                "                        <div id=""paddingContainer"" class=""paddingContainer"" style=""height: 288px !important;"">" & vbCrLf &
                "                            ")
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 2631, 142, True})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlLogo() As HtmlImage
            Dim ctrl As New HtmlImage()
            Logo = ctrl
            ctrl.ID = "Logo"
            ' Src is root-relative rather than ~/-relative, so it is emitted without
            ' application-path resolution. Border 0 removes the image border.
            ctrl.Src = "/images/logos/dialog_logo.png"
            ctrl.Alt = ""
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "float: right; margin-top: -10px;")
            ctrl.Border = 0
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 2773, 127, False})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control14() As LiteralControl
            ' The visible sentence reads "Your", then BrandingLabel1's text, then "Session Has
            ' Ended" from the next literal, so the label supplies the word between them.
            Dim ctrl As New LiteralControl("<br />" & vbCrLf &
                "                            <div style=""float: right; width: 100%; text-align: right;"" class=""title2"">" & vbCrLf &
                "                                Your" & vbCrLf &
                "                                ")
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 2900, 182, True})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlBrandingLabel1() As Label
            Dim ctrl As New Label()
            ' First of three branding labels. It carries no text of its own here, so whatever text
            ' it shows must be set elsewhere.
            BrandingLabel1 = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "BrandingLabel1"
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 3082, 58, False})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control15() As LiteralControl
            ' Emits the end of the title sentence, the underlined heading and another "Your" that
            ' BrandingLabel2 completes.
            Dim ctrl As New LiteralControl(vbCrLf &
                "                                Session Has Ended" & vbCrLf &
                "                            </div>" & vbCrLf &
                "                            <br />" & vbCrLf &
                "                            <div class=""titleUnderline"" style=""width: 100%; margin-top: 20px;"">&nbsp;Session Logged Out</div>" & vbCrLf &
                "                            <br />" & vbCrLf &
                "                            Your" & vbCrLf &
                "                            ")
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 3140, 350, True})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlBrandingLabel2() As Label
            Dim ctrl As New Label()
            ' Second branding label, completing the "Your … Session has now ended." sentence.
            BrandingLabel2 = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "BrandingLabel2"
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 3490, 58, False})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control16() As LiteralControl
            ' Explains that with Windows Authentication the browser may keep cached credentials,
            ' so the user is told to close the browser. The closing sentence continues after
            ' BrandingLabel3.
            Dim ctrl As New LiteralControl(vbCrLf &
                "                            Session has now ended." & vbCrLf &
                "                            <br /><br />" & vbCrLf &
                "                            As browsers can cache authentication details when using Windows Authentication, the only true method of expiring your authenticated session is to <span style=""background-color: #dbecff; font-weight: bold; color: #111111; font-size: 1em;"">Close Your Browser.</span>&nbsp;" & vbCrLf &
                "                            <br /><br />" & vbCrLf &
                "                            Please be aware of this if you are accessing" & vbCrLf &
                "                            ")
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 3548, 540, True})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlBrandingLabel3() As Label
            Dim ctrl As New Label()
            ' Third branding label, placed inside the sentence about using another computer.
            BrandingLabel3 = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "BrandingLabel3"
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 4088, 58, False})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control17() As LiteralControl
            ' Ends that sentence and opens the centered div that holds LoginButton.
            Dim ctrl As New LiteralControl(vbCrLf &
                "                            from a different computer than your own." & vbCrLf &
                "                            <br /><br />" & vbCrLf &
                "                            <div style=""text-align: center; padding-top: 10px;"">" & vbCrLf &
                "                                ")
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 4146, 228, True})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlLoginButton() As LinkButton
            Dim ctrl As New LinkButton()
            ' No click handler is attached here. Since SupportAutoEvents is False, any handler
            ' must be wired explicitly, for example from the base class through the LoginButton
            ' field.
            LoginButton = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "LoginButton"
            ctrl.CssClass = "stLink2"
            ctrl.Text = "Log Back In"
            ' Inline padding is marked !important so that it overrides the stLink2 class padding.
            CType(ctrl, IAttributeAccessor).SetAttribute("Style", "padding: 3px 11px 3px 11px !important;")
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 4374, 135, False})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control18() As LiteralControl
            ' Closes the button's centered div and the padding container opened in
            ' __BuildControl__control13.
            Dim ctrl As New LiteralControl(vbCrLf &
                "                            </div>" & vbCrLf &
                "                        </div>" & vbCrLf &
                "                    ")
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 4509, 90, True})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlStandardLogout() As HtmlGenericControl
            ' Standard logout panel: logo, title sentence with BrandingLabel1, heading,
            ' explanation with BrandingLabel2 and BrandingLabel3, and the LoginButton. Nothing in
            ' this class hides this panel or the remote-locations panel, so both render unless
            ' other code changes their visibility.
            Dim ctrl As New HtmlGenericControl("div")
            StandardLogout = ctrl
            ctrl.ID = "StandardLogout"
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "float: left; padding: 10px 15px 10px 15px;")
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(__BuildControl__control13())
            parser.AddParsedSubObject(__BuildControlLogo())
            parser.AddParsedSubObject(__BuildControl__control14())
            parser.AddParsedSubObject(__BuildControlBrandingLabel1())
            parser.AddParsedSubObject(__BuildControl__control15())
            parser.AddParsedSubObject(__BuildControlBrandingLabel2())
            parser.AddParsedSubObject(__BuildControl__control16())
            parser.AddParsedSubObject(__BuildControlBrandingLabel3())
            parser.AddParsedSubObject(__BuildControl__control17())
            parser.AddParsedSubObject(__BuildControlLoginButton())
            parser.AddParsedSubObject(__BuildControl__control18())
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 2540, 2065, False})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control19() As LiteralControl
            ' Whitespace between the two panels, keeping the emitted markup indented.
            Dim ctrl As New LiteralControl(vbCrLf & "                   ")
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 4605, 21, True})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control20() As LiteralControl
            ' Uses the id paddingContainer2 so that the two containers sharing the
            ' paddingContainer class still have distinct element ids.
            Dim ctrl As New LiteralControl(vbCrLf &
                "                       <div id=""paddingContainer2"" class=""paddingContainer"" style=""height: 288px !important;"">" & vbCrLf &
                "                            ")
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 4728, 142, True})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlImg1() As HtmlImage
            Dim ctrl As New HtmlImage()
            ' Same image, style and border as Logo, but under its own ID and field.
            Img1 = ctrl
            ctrl.ID = "Img1"
            ctrl.Src = "/images/logos/dialog_logo.png"
            ctrl.Alt = ""
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "float: right; margin-top: -10px;")
            ctrl.Border = 0
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 4870, 127, False})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control21() As LiteralControl
            ' Same "Your" title opening as __BuildControl__control14, completed here by Label1.
            Dim ctrl As New LiteralControl("<br />" & vbCrLf &
                "                            <div style=""float: right; width: 100%; text-align: right;"" class=""title2"">" & vbCrLf &
                "                                Your" & vbCrLf &
                "                                ")
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 4997, 182, True})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlLabel1() As Label
            Dim ctrl As New Label()
            ' Takes the place of the branding label in this panel's title sentence.
            Label1 = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "Label1"
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 5179, 50, False})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control22() As LiteralControl
            ' Tells the user that the remote-locations subscription has expired and to contact an
            ' administrator. This literal also closes paddingContainer2 itself, and unlike the
            ' standard panel it offers no log-back-in button.
            Dim ctrl As New LiteralControl(vbCrLf &
                "                                Session Has Ended" & vbCrLf &
                "                            </div>" & vbCrLf &
                "                            <br />" & vbCrLf &
                "                            <div class=""titleUnderline"" style=""width: 100%; margin-top: 20px;"">&nbsp;Session Logged Out</div>" & vbCrLf &
                "                            <br />" & vbCrLf &
                "                            It appears the subscription for the 'Remote Site Locations' feeature for Passwordstate has expired, preventing you from logging into Passwordstate." & vbCrLf &
                "                            <br />" & vbCrLf &
                "                            <br />" & vbCrLf &
                "                            Please speak with one of your Passwordstate Security Administrators to investigate this licensing issue." & vbCrLf &
                "                            <br /><br />  " & vbCrLf &
                "                        </div>" & vbCrLf &
                "                   ")
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 5229, 766, True})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlRemoteSiteLocationsLogout() As HtmlGenericControl
            ' Remote-locations panel. It is built like StandardLogout, with the same float and
            ' padding, but holds only the image, the title with Label1, and the expiry message.
            Dim ctrl As New HtmlGenericControl("div")
            RemoteSiteLocationsLogout = ctrl
            ctrl.ID = "RemoteSiteLocationsLogout"
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "float: left; padding: 10px 15px 10px 15px;")
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(__BuildControl__control20())
            parser.AddParsedSubObject(__BuildControlImg1())
            parser.AddParsedSubObject(__BuildControl__control21())
            parser.AddParsedSubObject(__BuildControlLabel1())
            parser.AddParsedSubObject(__BuildControl__control22())
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 4626, 1375, False})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control23() As LiteralControl
            ' Closes the outer cell, row and table opened in __BuildControl__control11.
            Dim ctrl As New LiteralControl(vbCrLf & vbCrLf &
                "                </td>" & vbCrLf &
                "            </tr>" & vbCrLf &
                "        </table>" & vbCrLf &
                "        ")
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 6001, 72, True})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlLogonButton2() As LinkButton
            Dim ctrl As New LinkButton()
            ' Hidden by the inline display:none, but still rendered, so it stays in the markup and
            ' in the control tree through the LogonButton2 field.
            LogonButton2 = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "LogonButton2"
            ctrl.Text = "Logon"
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "display: none;")
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 6073, 87, False})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control24() As LiteralControl
            ' Closes the centered and wrapper divs, completing the markup opened in
            ' __BuildControl__control11.
            Dim ctrl As New LiteralControl(vbCrLf &
                "    </div>" & vbCrLf &
                "    </div>" & vbCrLf &
                "    ")
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 6160, 30, True})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlform1() As HtmlForm
            ' The form's children are added in this order: script manager, header markup, title
            ' label, both panels, closing markup, hidden button. All server controls that post
            ' back sit inside this single form.
            Dim ctrl As New HtmlForm()
            form1 = ctrl
            ctrl.ID = "form1"
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(__BuildControl__control10())
            parser.AddParsedSubObject(__BuildControlRadScriptManager1())
            parser.AddParsedSubObject(__BuildControl__control11())
            parser.AddParsedSubObject(__BuildControlDialogTitleLabel())
            parser.AddParsedSubObject(__BuildControl__control12())
            parser.AddParsedSubObject(__BuildControlStandardLogout())
            parser.AddParsedSubObject(__BuildControl__control19())
            parser.AddParsedSubObject(__BuildControlRemoteSiteLocationsLogout())
            parser.AddParsedSubObject(__BuildControl__control23())
            parser.AddParsedSubObject(__BuildControlLogonButton2())
            parser.AddParsedSubObject(__BuildControl__control24())
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 1596, 4601, False})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control25() As LiteralControl
            Dim ctrl As New LiteralControl(vbCrLf &
                "</body>" & vbCrLf &
                "</html>" & vbCrLf)
            __PageInspector_SetTraceData(New Object() {ctrl, Nothing, 6197, 20, True})
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Sub __BuildControlTree(__ctrl As loggedout_aspx)
            ' View state is encrypted for every request to this page. This is set before any child
            ' control is created.
            __ctrl.ViewStateEncryptionMode = ViewStateEncryptionMode.Always
            ' The culture is initialized before the builders run, so it is already in effect while
            ' the controls are constructed.
            InitializeCulture()
            Dim parser As IParserAccessor = __ctrl
            ' The top-level sequence is doctype, html open, head, body open, form, body/html
            ' close, and the literals between them must stay balanced.
            parser.AddParsedSubObject(__BuildControl__control2())
            parser.AddParsedSubObject(__BuildControl__control3())
            parser.AddParsedSubObject(__BuildControlHead1())
            parser.AddParsedSubObject(__BuildControl__control9())
            parser.AddParsedSubObject(__BuildControlform1())
            parser.AddParsedSubObject(__BuildControl__control25())
        End Sub

        <DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            ' The base initialization runs first. The tree is then built, the shared dependency
            ' list attached, and finally input validation is turned on for the request.
            MyBase.FrameworkInitialize()
            __BuildControlTree(Me)
            AddWrappedFileDependencies(__fileDependencies)
            ' ValidateInput turns on validation of form, query string and cookie values. Each
            ' collection is checked when it is first read, and suspicious content raises
            ' HttpRequestValidationException at that point.
            Request.ValidateInput()
        End Sub

        <DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            ' Returns a fixed value that is the same for every instance of this page type.
            Return 289155990
        End Function

        <DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(context As System.Web.HttpContext)
            ' Delegates to the base Page implementation, which runs the page lifecycle, including
            ' FrameworkInitialize above.
            MyBase.ProcessRequest(context)
        End Sub

    End Class

End Namespace
