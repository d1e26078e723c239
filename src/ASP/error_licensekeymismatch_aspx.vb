' Builds the license key mismatch error page at runtime as a fixed ASP.NET control tree under the
' code-behind class error_licensekeymismatch. FrameworkInitialize calls BuildControlTree, which
' appends the document start, head, body start, form and document end to the page in that order.
' The head and form builders in turn append children produced by smaller Build functions. Several
' pieces of markup are split across literal controls so that server controls such as the logo and
' the error icon sit between an opening tag in one literal and its closing tag in a later one,
' which makes the append order part of the page's correctness. Builders that create named controls
' also store them in the page's fields, so the code-behind can reach them; Page_Load relies on
' this to fill litHead.
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI

Namespace ASP

    ''' <summary>
    ''' Page class whose constructor records its file dependencies once per application domain and
    ''' whose FrameworkInitialize builds the whole control tree when a request is processed.
    ''' </summary>
    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class error_licensekeymismatch_aspx
        Inherits Global.error_licensekeymismatch

        ''' <summary>
        ''' Guards the one-time dependency setup in the constructor; because it is Shared, the first
        ''' instance sets it and every later instance sees it.
        ''' </summary>
        Private Shared s_initialized As Boolean
        ''' <summary>
        ''' Wrapped dependency list for the markup file and its code file, built once and passed to
        ''' AddWrappedFileDependencies in FrameworkInitialize on each request.
        ''' </summary>
        Private Shared s_fileDependencies As Object

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Sub New()
            ' Set on every construction so the page knows its own app-relative path, against which
            ' the ~ paths on the links and Image2 are resolved.
            Me.AppRelativeVirtualPath = "~/error/licensekeymismatch.aspx"
            If Not s_initialized Then
                ' Declaring the array with upper bound 1 gives two slots, index 0 for the markup
                ' file and index 1 for its VB code file.
                Dim dependencies(1) As String
                dependencies(0) = "~/error/licensekeymismatch.aspx"
                dependencies(1) = "~/error/licensekeymismatch.aspx.vb"
                s_fileDependencies = GetWrappedFileDependencies(dependencies)
                s_initialized = True
            End If
            ' Applied on each construction, outside the one-time block, so every instance of this
            ' page gets the same long script timeout in seconds.
            Server.ScriptTimeout = 30000000
        End Sub

        Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
            Get
                ' False means handlers are not bound by their names; Page_Load still runs because
                ' the code-behind attaches it with a Handles clause on Me.Load.
                Return False
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildDocumentStart() As LiteralControl
            ' Leading line breaks, the doctype and the opening html tag; the matching close comes
            ' from BuildDocumentEnd.
            Dim literal As New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html>" & vbCrLf & vbCrLf &
                "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf)
            Return literal
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildIconLink() As HtmlLink
            Dim link As New HtmlLink()
            ' rel and type are written as raw attributes through IAttributeAccessor, while Href is
            ' a property whose ~ prefix is resolved against the application root at render time.
            DirectCast(link, IAttributeAccessor).SetAttribute("rel", "shortcut icon")
            DirectCast(link, IAttributeAccessor).SetAttribute("type", "image/x-icon")
            link.Href = "~/images/favicon.ico"
            Return link
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildStylesheetLink() As HtmlLink
            Dim link As New HtmlLink()
            ' Follows the same pattern as the icon link, with an app-relative Href plus raw rel
            ' and type attributes.
            link.Href = "~/App_Themes/stylesheet-8000.css"
            DirectCast(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            DirectCast(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildTitle() As HtmlTitle
            ' Adds an empty title element; no title text is set anywhere in this class.
            Dim title As New HtmlTitle()
            Return title
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildLitHead() As Literal
            Dim literal As New Literal()
            ' Stored in the litHead field so Page_Load can write the styling markup into it after
            ' the tree is built.
            litHead = literal
            literal.ID = "litHead"
            Return literal
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildHeadStyle() As LiteralControl
            ' The fixed layout makes html, body and form fill the window without scrolling and
            ' gives the header a height of 72px. #content is placed absolutely from top 74px to
            ' bottom 40px. In an 800px window it therefore gets 800 - 74 - 40 = 686px, starting
            ' 2px below the header and ending at the top of the 40px footer area.
            Dim literal As New LiteralControl(vbCrLf &
                "<style type=""text/css"">" & vbCrLf &
                "html, body, form " & vbCrLf &
                "{" & vbCrLf &
                "height:100%;" & vbCrLf &
                "margin:0;" & vbCrLf &
                "padding:0;" & vbCrLf &
                "overflow:hidden;" & vbCrLf &
                "}" & vbCrLf &
                vbCrLf &
                "#wrapper {" & vbCrLf &
                "width: 100%;" & vbCrLf &
                "height: 100%;" & vbCrLf &
                "margin: auto;" & vbCrLf &
                "position: relative;" & vbCrLf &
                "}" & vbCrLf &
                vbCrLf &
                "#header {" & vbCrLf &
                "height: 72px !important;" & vbCrLf &
                "}" & vbCrLf &
                vbCrLf &
                "#headerTable {" & vbCrLf &
                "    height: 36px !important; /* 36 pixels less than #header  */" & vbCrLf &
                "}" & vbCrLf &
                vbCrLf &
                "#content {" & vbCrLf &
                "position:absolute;" & vbCrLf &
                "top: 74px !important;" & vbCrLf &
                "bottom: 40px !important;" & vbCrLf &
                "width:100%;" & vbCrLf &
                "overflow: none;" & vbCrLf &
                "}" & vbCrLf &
                vbCrLf &
                "#footer {" & vbCrLf &
                "height: 40px !important;" & vbCrLf &
                "width:100%;" & vbCrLf &
                "position:absolute;" & vbCrLf &
                "bottom:0;" & vbCrLf &
                "color: #fff;" & vbCrLf &
                "}       " & vbCrLf &
                "</style>" & vbCrLf)
            Return literal
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildHead1() As HtmlHead
            ' The "head" argument is the tag name. Children are appended in render order: icon,
            ' stylesheet, title, litHead, then the inline style block. This puts the inline rules
            ' after the linked stylesheet, so they win when specificity is equal.
            Dim head As New HtmlHead("head")
            Head1 = head
            head.ID = "Head1"
            Dim iconLink As HtmlLink = BuildIconLink()
            Dim parser As IParserAccessor = head
            parser.AddParsedSubObject(iconLink)
            Dim stylesheetLink As HtmlLink = BuildStylesheetLink()
            parser.AddParsedSubObject(stylesheetLink)
            Dim title As HtmlTitle = BuildTitle()
            parser.AddParsedSubObject(title)
            Dim headLiteral As Literal = BuildLitHead()
            parser.AddParsedSubObject(headLiteral)
            Dim style As LiteralControl = BuildHeadStyle()
            parser.AddParsedSubObject(style)
            Return head
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildBodyStart() As LiteralControl
            ' Opens the body, which is closed only in BuildDocumentEnd after the form.
            Dim literal As New LiteralControl(vbCrLf & "<body class=""PageBackground"">" & vbCrLf)
            Return literal
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildFormStart() As LiteralControl
            ' Contains only whitespace and is placed first inside the form.
            Dim literal As New LiteralControl(vbCrLf & "    ")
            Return literal
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildRadScriptManager1() As RadScriptManager
            ' Kept in RadScriptManager1 and given a fixed ID; BuildForm1 appends it ahead of all
            ' the header markup.
            Dim manager As New RadScriptManager()
            RadScriptManager1 = manager
            manager.ID = "RadScriptManager1"
            ' This value is in seconds, so partial postbacks on this page may run for up to one
            ' hour before they time out.
            manager.AsyncPostBackTimeout = 3600
            Return manager
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildHeaderStart() As LiteralControl
            ' Opens the outer page div, #wrapper, #header, a table row and an anchor to the site
            ' root, and leaves all of them unclosed. The logo is appended next so that it sits
            ' inside the anchor, and BuildHeaderEnd closes these tags.
            Dim literal As New LiteralControl(vbCrLf &
                "    <div style=""height: 100%;"" class=""PageBackground"">" & vbCrLf &
                "        <div id=""wrapper"">" & vbCrLf &
                "            <!-- Header -->" & vbCrLf &
                "            <div id=""header"" class=""BaseColor"">" & vbCrLf &
                "                <table style=""width: 100%; border-style: none;"">" & vbCrLf &
                "                    <tr>" & vbCrLf &
                "                        <td style=""padding-top: 3px; vertical-align: top;"">" & vbCrLf &
                "                            <a href=""/"" title=""Passwordstate Home Page"">" & vbCrLf &
                "                                ")
            Return literal
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildPasswordstateLogo() As HtmlImage
            Dim image As New HtmlImage()
            PasswordstateLogo = image
            image.ID = "PasswordstateLogo"
            ' Root-relative path used as written, unlike the ~ paths on the links and on Image2,
            ' which are resolved against the application root.
            image.Src = "/images/logos/passwordstate_logo.png"
            image.Alt = "Passwordstate Home Page"
            ' Inline style written as a raw attribute; the negative left margin and right padding
            ' position the logo within the header cell.
            DirectCast(image, IAttributeAccessor).SetAttribute("style", "float: left; border-style: none; margin-left: -3px; padding-right: 10px;")
            Return image
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildHeaderEnd() As LiteralControl
            ' Closes the anchor, cell, row and table opened by BuildHeaderStart and adds the grey
            ' title bar. It then opens #content, #pageContainer and a title div, which stays open
            ' for Image2 and is closed by the first tag in BuildContent.
            Dim literal As New LiteralControl(vbCrLf &
                "                            </a>" & vbCrLf &
                "                        </td>" & vbCrLf &
                "                    </tr>" & vbCrLf &
                "                </table>" & vbCrLf &
                "                <div style=""height: 35px; background-color: #f5f6f7; padding-top: 7px;"">" & vbCrLf &
                "                    <div id=""NavTitle"" class=""panelTitle"" style=""float: left; width: 270px; margin-left: 7px;"">License Key Mismatch</div>" & vbCrLf &
                "                </div>" & vbCrLf &
                "            </div>" & vbCrLf &
                vbCrLf &
                "            <!-- Content -->" & vbCrLf &
                "            <div id=""content"">" & vbCrLf &
                "                <div id=""pageContainer"" class=""pageContainer"" style=""height: 100%"">" & vbCrLf &
                "                    <div class=""title"">")
            Return literal
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildImage2() As Image
            Dim image As New Image()
            Image2 = image
            ' Called before the properties below are set, so any theme skin values are applied
            ' first and then overridden by the explicit ID, ImageUrl and alignment.
            image.ApplyStyleSheetSkin(Me)
            image.ID = "Image2"
            image.ImageUrl = "~/images/black-error-16.png"
            image.ImageAlign = ImageAlign.Baseline
            Return image
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildContent() As LiteralControl
            ' Finishes the title div left open by BuildHeaderEnd and holds the static explanation
            ' text with a link to the license administration page. It also closes the content,
            ' wrapper and outer divs, so it must remain the last child of the form.
            Dim literal As New LiteralControl("&nbsp;License Key Mismatch</div>  " & vbCrLf &
                "                    <div class=""line"" style=""width: 220px;""></div>" & vbCrLf &
                "                    <table border=""0"" cellpadding=""0"" cellspacing=""0"">" & vbCrLf &
                "                      <tr>" & vbCrLf &
                "                        <td>It appears either the License Count, or Registration Name, for your license keys do not match. This may have occurred if all required license keys were not updated when you purchased additional licenses from Northwind Software, or you did not update the Registration Name." & vbCrLf &
                "        " & vbCrLf &
                "                            <br /><br />" & vbCrLf &
                "                            Please refer to the latest email from Northwind Software with your new license keys, and update them as appropriate by clicking on the following button <a href=""/admin/licenses/default.aspx"" class=""stLink2"" type=""text/html"">Update License Keys</a>" & vbCrLf &
                "                            <br /><br />" & vbCrLf &
                "                            <strong>Note</strong>: After updating your license keys, please restart your browser so the new license keys can be read." & vbCrLf &
                "                            <br /><br />" & vbCrLf &
                vbCrLf &
                "                            " & vbCrLf &
                "                        </td>" & vbCrLf &
                "                      </tr>" & vbCrLf &
                "                      <tr>" & vbCrLf &
                "                        <td>&nbsp;</td>" & vbCrLf &
                "                      </tr>" & vbCrLf &
                "                      </table>" & vbCrLf &
                "                </div>" & vbCrLf &
                "            </div>" & vbCrLf &
                "        </div>" & vbCrLf &
                "    </div>" & vbCrLf)
            Return literal
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildForm1() As HtmlForm
            Dim form As New HtmlForm()
            ' Kept in form1. Children are appended in exactly the order their markup must appear,
            ' because the header literals open tags that later literals close around the logo and
            ' the error icon.
            form1 = form
            form.ID = "form1"
            Dim formStart As LiteralControl = BuildFormStart()
            Dim parser As IParserAccessor = form
            parser.AddParsedSubObject(formStart)
            Dim manager As RadScriptManager = BuildRadScriptManager1()
            parser.AddParsedSubObject(manager)
            Dim headerStart As LiteralControl = BuildHeaderStart()
            parser.AddParsedSubObject(headerStart)
            Dim logo As HtmlImage = BuildPasswordstateLogo()
            parser.AddParsedSubObject(logo)
            Dim headerEnd As LiteralControl = BuildHeaderEnd()
            parser.AddParsedSubObject(headerEnd)
            Dim errorImage As Image = BuildImage2()
            parser.AddParsedSubObject(errorImage)
            Dim content As LiteralControl = BuildContent()
            parser.AddParsedSubObject(content)
            Return form
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function BuildDocumentEnd() As LiteralControl
            ' Closes body and html; the HtmlForm control renders the form's own closing tag, so
            ' none appears here.
            Dim literal As New LiteralControl("            " & vbCrLf & "</body>" & vbCrLf & "</html>")
            Return literal
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub BuildControlTree(ByVal ctrl As error_licensekeymismatch_aspx)
            ' Set before any children are added, so this page's view state is always encrypted.
            ctrl.ViewStateEncryptionMode = ViewStateEncryptionMode.Always
            ' Runs before any control is built, so the culture settings apply to everything
            ' created afterwards.
            InitializeCulture()
            Dim documentStart As LiteralControl = BuildDocumentStart()
            Dim parser As IParserAccessor = ctrl
            ' The top-level order is document start, head, body start, form, document end; moving
            ' any of these breaks the tag nesting because the literals carry unbalanced tags.
            parser.AddParsedSubObject(documentStart)
            Dim head As HtmlHead = BuildHead1()
            parser.AddParsedSubObject(head)
            Dim bodyStart As LiteralControl = BuildBodyStart()
            parser.AddParsedSubObject(bodyStart)
            Dim form As HtmlForm = BuildForm1()
            parser.AddParsedSubObject(form)
            Dim documentEnd As LiteralControl = BuildDocumentEnd()
            parser.AddParsedSubObject(documentEnd)
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            ' Runs base setup first, then builds the control tree, then adds the shared file
            ' dependencies recorded by the constructor.
            MyBase.FrameworkInitialize()
            BuildControlTree(Me)
            AddWrappedFileDependencies(s_fileDependencies)
            ' Turns on request validation, so form, query string and cookie values are checked
            ' when they are read.
            Request.ValidateInput()
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            ' Returns a fixed constant for this page type instead of computing a hash.
            Return 54103275
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
            ' Passes straight through to the base page pipeline, which runs FrameworkInitialize
            ' and then the page events.
            MyBase.ProcessRequest(context)
        End Sub

    End Class

End Namespace
