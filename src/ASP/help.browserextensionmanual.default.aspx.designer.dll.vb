' Builds the browser-extension help page's control tree. The tree holds a doctype literal, a head
' with favicon, stylesheet, jQuery, title and an inline style-and-script block, a body literal,
' and a form holding header markup, a logo image and an iframe that loads indexhome.html.
' FrameworkInitialize starts the build through __BuildControlTree, and each builder returns a
' control that its parent adds in markup order through IParserAccessor. The head, form and logo
' builders also assign their controls to Head1, form1 and PasswordstateLogo, so the inherited
' Page_Load can change the logo source. The file dependency list is computed by the first instance
' and kept in shared fields, and each builder reports its control to a tracing helper that is
' found by reflection and skipped when absent.
Imports System.Reflection
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls

Namespace ASP

    ''' <summary>
    ''' Inherits the user-manual page type, so this page reuses that type's Page_Load while
    ''' supplying its own markup and dependency list.
    ''' </summary>
    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class help_browserextensionmanual_default_aspx
        Inherits Global.help_usermanual_Default

        ''' <summary>
        ''' Shared by every instance of the page, so only the first constructor builds the
        ''' dependency list.
        ''' </summary>
        Private Shared __initialized As Boolean
        ''' <summary>
        ''' Holds the wrapped dependency list built by the first constructor, and
        ''' FrameworkInitialize attaches it to each instance.
        ''' </summary>
        Private Shared __fileDependencies As Object
        ''' <summary>
        ''' Resolved once, when the type is initialised. It stays Nothing when the tracing helper
        ''' type cannot be loaded, and then every trace call does nothing.
        ''' </summary>
        Private Shared __PageInspector_SetTraceDataMethod As MethodInfo = __PageInspector_LoadHelper("SetTraceData")

        <DebuggerNonUserCode()>
        Public Sub New()
            ' Tells the framework which virtual file this instance represents, before any
            ' dependency or control work.
            Me.AppRelativeVirtualPath = "~/help/browserextensionmanual/Default.aspx"
            ' Only the first instance builds the list, and later instances reuse
            ' __fileDependencies.
            If Not __initialized Then
                ' dependencies(1) declares two slots, indexes 0 and 1, one for the markup file and
                ' one for its code file, so a change to either one is tracked.
                Dim dependencies(1) As String
                dependencies(0) = "~/help/browserextensionmanual/Default.aspx"
                dependencies(1) = "~/help/browserextensionmanual/Default.aspx.vb"
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' ScriptTimeout is measured in seconds, and 30000000 seconds is about 347 days, so in
            ' practice the timeout never cuts off a request.
            Me.Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' Returning False stops the framework from wiring handlers by method name. The base
        ''' Page_Load still runs because it is bound with Handles Me.Load.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Emits the doctype and the opening html tag as plain text. Like every LiteralControl
        ''' builder here, it passes True as the last trace value, while the HtmlControl builders
        ''' pass False.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControl__control2() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html>" & vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf)
            Me.__PageInspector_SetTraceData(New Object() {literal, Nothing, 111, 68, True})
            Return literal
        End Function

        ''' <summary>
        ''' Calls Type.GetType with throwOnError set to False, so a missing assembly returns Nothing
        ''' instead of throwing. The function then also returns Nothing.
        ''' </summary>
        Private Shared Function __PageInspector_LoadHelper(ByVal helperName As String) As MethodInfo
            Dim helperType As Type = Type.GetType("Microsoft.VisualStudio.Web.PageInspector.Runtime.WebForms.TraceHelpers, Microsoft.VisualStudio.Web.PageInspector.Tracing, Version=15.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", False, False)
            If helperType IsNot Nothing Then
                Return helperType.GetMethod(helperName)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Invokes the static helper, with Nothing as its target, only when the helper was found.
        ''' Page building therefore works whether or not the tracing assembly is present.
        ''' </summary>
        Private Sub __PageInspector_SetTraceData(ByVal parameters As Object())
            If __PageInspector_SetTraceDataMethod IsNot Nothing Then
                __PageInspector_SetTraceDataMethod.Invoke(Nothing, parameters)
            End If
        End Sub

        ''' <summary>
        ''' Builds the favicon link. The rel and type values are set through IAttributeAccessor
        ''' because HtmlLink exposes only Href as a property, and the ~ in Href is resolved against
        ''' the application root when the link renders.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControl__control3() As HtmlLink
            Dim link As New HtmlLink()
            DirectCast(link, IAttributeAccessor).SetAttribute("rel", "shortcut icon")
            DirectCast(link, IAttributeAccessor).SetAttribute("type", "image/x-icon")
            link.Href = "~/images/favicon.ico"
            Me.__PageInspector_SetTraceData(New Object() {link, Nothing, 213, 76, False})
            Return link
        End Function

        ''' <summary>
        ''' Builds the theme stylesheet link the same way as the favicon link.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControl__control4() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "~/App_Themes/stylesheet7.css"
            DirectCast(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            DirectCast(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Me.__PageInspector_SetTraceData(New Object() {link, Nothing, 291, 77, False})
            Return link
        End Function

        ''' <summary>
        ''' Loads jQuery ahead of the inline script from __BuildControl__control8, which calls
        ''' $(document).ready and so needs jQuery to be defined already.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControl__control5() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "<script type=""text/javascript"" src=""/App_JScript/jquery-1.9.1.min.js""></script>" & vbCrLf & "    ")
            Me.__PageInspector_SetTraceData(New Object() {literal, Nothing, 368, 87, True})
            Return literal
        End Function

        ''' <summary>
        ''' Supplies the default title text, which the base Page_Load replaces with a session value
        ''' on first load.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControl__control7() As LiteralControl
            Dim literal As New LiteralControl("Passwordstate User Manual")
            Me.__PageInspector_SetTraceData(New Object() {literal, Nothing, 462, 25, True})
            Return literal
        End Function

        ''' <summary>
        ''' Adds the text literal as the only child of the title through AddParsedSubObject, the
        ''' same path that parsed markup children take.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControl__control6() As HtmlTitle
            Dim title As New HtmlTitle()
            Dim titleText As LiteralControl = Me.__BuildControl__control7()
            Dim parser As IParserAccessor = title
            parser.AddParsedSubObject(titleText)
            Me.__PageInspector_SetTraceData(New Object() {title, Nothing, 455, 40, False})
            Return title
        End Function

        ''' <summary>
        ''' The CSS sets html, body and form to full height with hidden overflow, and places
        ''' #content above a 10px footer. The ready handler sets #content's top to the rendered
        ''' #header height, so a 60px header gives top 60, and it sizes #logoTD to the logo image's
        ''' width.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControl__control8() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf &
                "<style type=""text/css"">" & vbCrLf &
                "html, body, form " & vbCrLf &
                "    {" & vbCrLf &
                "    height:100%;" & vbCrLf &
                "    margin:0;" & vbCrLf &
                "    padding:0;" & vbCrLf &
                "    overflow:hidden;" & vbCrLf &
                "    }" & vbCrLf &
                vbCrLf &
                "    #wrapper {" & vbCrLf &
                "    width: 100%;" & vbCrLf &
                "    height: 100%;" & vbCrLf &
                "    margin: auto;" & vbCrLf &
                "    position: relative;" & vbCrLf &
                "    }" & vbCrLf &
                vbCrLf &
                "    #header {" & vbCrLf &
                "    color: #fff;" & vbCrLf &
                "    }" & vbCrLf &
                vbCrLf &
                "    #content {" & vbCrLf &
                "    position:absolute;" & vbCrLf &
                "    bottom:10px;" & vbCrLf &
                "    width:100%;" & vbCrLf &
                "    overflow: none;" & vbCrLf &
                "    background-color: #fff;" & vbCrLf &
                "    }" & vbCrLf &
                vbCrLf &
                "    #footer {" & vbCrLf &
                "    height: 10px;" & vbCrLf &
                "    width:100%;" & vbCrLf &
                "    position:absolute;" & vbCrLf &
                "    bottom:0;" & vbCrLf &
                "    background-color: #0080af;" & vbCrLf &
                "    color: #fff;" & vbCrLf &
                "    }       " & vbCrLf &
                "  " & vbCrLf &
                "</style>" & vbCrLf &
                vbCrLf &
                "<script type=""text/javascript"">" & vbCrLf &
                vbCrLf &
                "    $(document).ready(function () {" & vbCrLf &
                "        //Resize the header based on logo size" & vbCrLf &
                "        resizeHeader();" & vbCrLf &
                "    });" & vbCrLf &
                vbCrLf &
                "    //The following function will resize the height of the header based on the logo size, and also position the various text items at the bottom of the logo" & vbCrLf &
                "    function resizeHeader() {" & vbCrLf &
                vbCrLf &
                "        //Set the css top property for Content to be the same as the header height" & vbCrLf &
                "        var contentTop = parseInt($(""#header"").css(""height""));" & vbCrLf &
                "        $(""#content"").css(""top"", contentTop);" & vbCrLf &
                vbCrLf &
                "        //Set the width of the TD the logo sits in, so that the following TD is left aligned to it" & vbCrLf &
                "        $(""#logoTD"").css(""width"", $(""#PasswordstateLogo"").width());" & vbCrLf &
                "    }" & vbCrLf &
                "</script>" & vbCrLf)
            Me.__PageInspector_SetTraceData(New Object() {literal, Nothing, 495, 1316, True})
            Return literal
        End Function

        ''' <summary>
        ''' Adds the head's children in document order: favicon, stylesheet, jQuery, title, then the
        ''' style-and-script block. The inline script must come after jQuery. Assigning Me.Head1
        ''' lets page code reach the head.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlHead1() As HtmlHead
            Dim head As New HtmlHead("head")
            Me.Head1 = head
            head.ID = "Head1"
            Dim favicon As HtmlLink = Me.__BuildControl__control3()
            Dim stylesheet As HtmlLink
            Dim jQueryLiteral As LiteralControl
            Dim title As HtmlTitle
            Dim styleAndScriptLiteral As LiteralControl
            Dim parser As IParserAccessor = head
            parser.AddParsedSubObject(favicon)
            stylesheet = Me.__BuildControl__control4()
            parser.AddParsedSubObject(stylesheet)
            jQueryLiteral = Me.__BuildControl__control5()
            parser.AddParsedSubObject(jQueryLiteral)
            title = Me.__BuildControl__control6()
            parser.AddParsedSubObject(title)
            styleAndScriptLiteral = Me.__BuildControl__control8()
            parser.AddParsedSubObject(styleAndScriptLiteral)
            Me.__PageInspector_SetTraceData(New Object() {head, Nothing, 179, 1639, False})
            Return head
        End Function

        ''' <summary>
        ''' The opening body tag is plain text rather than a server control, so code can reach only
        ''' the head and the form.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControl__control9() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "<body style=""background-color: #0080af;"">" & vbCrLf)
            Me.__PageInspector_SetTraceData(New Object() {literal, Nothing, 1818, 45, True})
            Return literal
        End Function

        ''' <summary>
        ''' Leaves the wrapper, header div, table and #logoTD cell open, so the logo image added
        ''' next renders inside the cell. __BuildControl__control11 closes them.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControl__control10() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf &
                "    <div style=""padding-left: 10px; padding-right: 10px; height: 100%;"">" & vbCrLf &
                "        <div id=""wrapper"">" & vbCrLf &
                "            <!-- Header -->" & vbCrLf &
                "            <div id=""header"">" & vbCrLf &
                "                <table style=""width: 100%; border-style: none;"">" & vbCrLf &
                "                    <tr>" & vbCrLf &
                "                        <td id=""logoTD"" style=""padding-top: 3px; vertical-align: bottom; width: 192px;"">" & vbCrLf &
                "                            ")
            Me.__PageInspector_SetTraceData(New Object() {literal, Nothing, 1895, 390, True})
            Return literal
        End Function

        ''' <summary>
        ''' Sets the default logo path and stores the image in PasswordstateLogo. On first load,
        ''' Page_Load overwrites src with either the session's custom file name or this same default
        ''' path.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlPasswordstateLogo() As HtmlImage
            Dim logo As New HtmlImage()
            Me.PasswordstateLogo = logo
            logo.ID = "PasswordstateLogo"
            logo.Src = "/images/logos/passwordstate_logo.png"
            logo.Alt = "Passwordstate Home Page"
            DirectCast(logo, IAttributeAccessor).SetAttribute("style", "float: left; border-style: none; margin-left: -3px; padding-right: 10px;")
            Me.__PageInspector_SetTraceData(New Object() {logo, Nothing, 2285, 199, False})
            Return logo
        End Function

        ''' <summary>
        ''' Closes the tags opened by __BuildControl__control10, then adds #content with an iframe
        ''' that loads indexhome.html relative to the page's URL. The iframe's height attribute is
        ''' 0, but its inline height: 100% style sets its size.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControl__control11() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf &
                "                        </td>" & vbCrLf &
                "                     </tr>" & vbCrLf &
                "                </table>" & vbCrLf &
                "            </div>" & vbCrLf &
                vbCrLf &
                "            <!-- Content -->" & vbCrLf &
                "            <div id=""content"">" & vbCrLf &
                "                <div id=""pageContainer"" class=""pageContainer"" style=""margin: 0px !important;height: 100%"">" & vbCrLf &
                "                    <iframe id=""help_frame"" name=""help_frame"" src=""indexhome.html"" width=""100%"" height=""0"" frameborder=""0"" scrolling=""no"" style=""BACKGROUND-COLOR: transparent; height: 100%;""></iframe>" & vbCrLf &
                "                </div>" & vbCrLf &
                "            </div>" & vbCrLf &
                vbCrLf &
                "       </div> " & vbCrLf &
                "    </div>" & vbCrLf)
            Me.__PageInspector_SetTraceData(New Object() {literal, Nothing, 2484, 555, True})
            Return literal
        End Function

        ''' <summary>
        ''' The literals before and after the logo each carry unbalanced tags, so the three children
        ''' must be added in this order or the HTML nesting breaks. Assigning Me.form1 exposes the
        ''' form to page code.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlform1() As HtmlForm
            Dim form As New HtmlForm()
            Me.form1 = form
            form.ID = "form1"
            Dim headerLiteral As LiteralControl = Me.__BuildControl__control10()
            Dim logo As HtmlImage
            Dim contentLiteral As LiteralControl
            Dim parser As IParserAccessor = form
            parser.AddParsedSubObject(headerLiteral)
            logo = Me.__BuildControlPasswordstateLogo()
            parser.AddParsedSubObject(logo)
            contentLiteral = Me.__BuildControl__control11()
            parser.AddParsedSubObject(contentLiteral)
            Me.__PageInspector_SetTraceData(New Object() {form, Nothing, 1863, 1183, False})
            Return form
        End Function

        ''' <summary>
        ''' Closes body and html after the form.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControl__control12() As LiteralControl
            Dim literal As New LiteralControl("            " & vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf)
            Me.__PageInspector_SetTraceData(New Object() {literal, Nothing, 3046, 32, True})
            Return literal
        End Function

        ''' <summary>
        ''' Called from FrameworkInitialize with Me as __ctrl. It sets view state to always be
        ''' encrypted and runs InitializeCulture before any child control is built. It then adds the
        ''' top-level children in rendered order.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As help_browserextensionmanual_default_aspx)
            __ctrl.ViewStateEncryptionMode = ViewStateEncryptionMode.Always
            Me.InitializeCulture()
            Dim docTypeLiteral As LiteralControl = Me.__BuildControl__control2()
            Dim head As HtmlHead
            Dim bodyLiteral As LiteralControl
            Dim form As HtmlForm
            Dim closingLiteral As LiteralControl
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(docTypeLiteral)
            head = Me.__BuildControlHead1()
            parser.AddParsedSubObject(head)
            bodyLiteral = Me.__BuildControl__control9()
            parser.AddParsedSubObject(bodyLiteral)
            form = Me.__BuildControlform1()
            parser.AddParsedSubObject(form)
            closingLiteral = Me.__BuildControl__control12()
            parser.AddParsedSubObject(closingLiteral)
        End Sub

        ''' <summary>
        ''' The base FrameworkInitialize runs first, then the tree is built and the shared
        ''' dependencies are attached. ValidateInput turns on request validation, so form, query
        ''' string and cookie values are checked when they are read.
        ''' </summary>
        <DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            Me.__BuildControlTree(Me)
            Me.AddWrappedFileDependencies(__fileDependencies)
            Me.Request.ValidateInput()
        End Sub

        ''' <summary>
        ''' Returns a fixed value per page type, which the framework uses when it validates view
        ''' state.
        ''' </summary>
        <DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return -1188600696
        End Function

        ''' <summary>
        ''' Delegates request processing to the base page without any change.
        ''' </summary>
        <DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
            MyBase.ProcessRequest(context)
        End Sub

    End Class

End Namespace
