Option Strict On
Option Explicit On

Imports System.Web.UI
Imports System.Web.UI.HtmlControls

Namespace ASP
<System.Runtime.CompilerServices.CompilerGlobalScope>
Public Class hosts_launchfrompasswordstab_aspx
    Inherits Global.hosts_launchfrompasswordstab

    Private Shared initialized As Boolean
    Private Shared fileDependencies As Object

    Public Sub New()
        Me.AppRelativeVirtualPath = "~/hosts/launchfrompasswordstab.aspx"
        If Not initialized Then
            Dim dependencies(1) As String
            dependencies(0) = "~/hosts/launchfrompasswordstab.aspx"
            dependencies(1) = "~/hosts/launchfrompasswordstab.aspx.vb"
            fileDependencies = GetWrappedFileDependencies(dependencies)
            initialized = True
        End If
        Server.ScriptTimeout = 30000000
    End Sub

    Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
        Get
            Return False
        End Get
    End Property

    Private Function BuildDocumentStartLiteral() As LiteralControl
        Return New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html>" & vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf)
    End Function

    Private Function BuildStyleLiteral() As LiteralControl
        Return New LiteralControl(vbCrLf & vbCrLf & "<style type=""text/css"">" & vbCrLf &
            "html,body,form " & vbCrLf &
            "    { " & vbCrLf &
            "    /* We need to change the autoflow here compare to stylesheet-7000.css as we are using a table to wrap all content so the Password Strength image will scroll with the page. " & vbCrLf &
            "        To ensure the image scrolls we need 'position: absolute' on the wrapping table */" & vbCrLf &
            "    overflow: auto; " & vbCrLf &
            "    padding: 0;" & vbCrLf &
            "    margin: 0;" & vbCrLf &
            "    height: 100%; " & vbCrLf &
            "} " & vbCrLf &
            vbCrLf &
            ".loadingImage" & vbCrLf &
            "{" & vbCrLf &
            vbTab & "float: left;" & vbCrLf &
            vbTab & "padding-top: 5px;" & vbCrLf &
            vbTab & "padding-left: 5px;" & vbCrLf &
            "}" & vbCrLf &
            ".style1" & vbCrLf &
            vbTab & "{" & vbCrLf &
            vbTab & vbTab & "height: 25px;" & vbCrLf &
            vbTab & vbTab & "width: 25px;" & vbCrLf &
            vbTab & "}" & vbCrLf &
            "</style>" & vbCrLf &
            " " & vbCrLf &
            vbTab)
    End Function

    Private Function BuildStylesheetLink() As HtmlLink
        Dim link As New HtmlLink()
        link.Href = "~/App_Themes/stylesheet-8000.css"
        CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
        CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
        Return link
    End Function

    Private Function BuildMenuStylesheetLink() As HtmlLink
        Dim link As New HtmlLink()
        link.Href = "~/App_Themes/Menu.Metro.css"
        CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
        CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
        Return link
    End Function

    Private Function BuildScriptIncludesLiteral() As LiteralControl
        Return New LiteralControl(vbCrLf &
            "<script type=""text/javascript"" src=""/App_JScript/jquery-1.12.4.min.js""></script>" & vbCrLf &
            "<script type=""text/javascript"" src=""/App_JScript/cs_library-8680.min.js""></script>" & vbCrLf)
    End Function

    Private Function BuildTitle() As HtmlTitle
        Return New HtmlTitle()
    End Function

    Private Function BuildLaunchScriptLiteral() As LiteralControl
        Return New LiteralControl(vbCrLf &
            "<script type=""text/javascript"">" & vbCrLf &
            "    " & vbCrLf &
            "    function openRSLTab(p1, p2, SessionType, HostName, sleepPeriod, SessionRecordingID, FileTransfer) {" & vbCrLf &
            vbCrLf &
            "        var URL = '';" & vbCrLf &
            vbCrLf &
            "        switch(SessionType) {" & vbCrLf &
            "            case 'RDP':" & vbCrLf &
            "                URL = '/hosts/gateway/html/rdp.html?p1=' + p1 + '&p2=' + p2 + '&p3=' + SessionRecordingID + '&p4=' + FileTransfer;" & vbCrLf &
            "                break;" & vbCrLf &
            "            case 'SSH':" & vbCrLf &
            "                URL = '/hosts/gateway/html/ssh.html?p1=' + p1 + '&p2=' + p2 + '&p3=' + SessionRecordingID + '&p4=' + FileTransfer;" & vbCrLf &
            "                break;" & vbCrLf &
            "        }" & vbCrLf &
            vbCrLf &
            "        //alert(URL);" & vbCrLf &
            vbCrLf &
            "        if (URL == '')" & vbCrLf &
            "            $('.outerPageContainer').show();" & vbCrLf &
            "        else" & vbCrLf &
            "            document.location.href = URL;        " & vbCrLf &
            "    }" & vbCrLf &
            "    </script>" & vbCrLf)
    End Function

    Private Function BuildRadCodeBlock1() As Telerik.Web.UI.RadCodeBlock
        Dim codeBlock As New Telerik.Web.UI.RadCodeBlock()
        RadCodeBlock1 = codeBlock
        codeBlock.ID = "RadCodeBlock1"
        Dim script As LiteralControl = BuildLaunchScriptLiteral()
        Dim parser As IParserAccessor = codeBlock
        parser.AddParsedSubObject(script)
        Return codeBlock
    End Function

    Private Function BuildHead1() As HtmlHead
        Dim head As New HtmlHead("head")
        Head1 = head
        head.ID = "Head1"
        Dim style As LiteralControl = BuildStyleLiteral()
        Dim stylesheet, menuStylesheet As HtmlLink
        Dim scripts As LiteralControl
        Dim title As HtmlTitle
        Dim codeBlock As Telerik.Web.UI.RadCodeBlock
        Dim parser As IParserAccessor = head
        parser.AddParsedSubObject(style)
        stylesheet = BuildStylesheetLink()
        parser.AddParsedSubObject(stylesheet)
        menuStylesheet = BuildMenuStylesheetLink()
        parser.AddParsedSubObject(menuStylesheet)
        scripts = BuildScriptIncludesLiteral()
        parser.AddParsedSubObject(scripts)
        title = BuildTitle()
        parser.AddParsedSubObject(title)
        codeBlock = BuildRadCodeBlock1()
        parser.AddParsedSubObject(codeBlock)
        Return head
    End Function

    Private Function BuildBodyStartLiteral() As LiteralControl
        Return New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    ")
    End Function

    Private Function BuildFormStartLiteral() As LiteralControl
        Return New LiteralControl(vbCrLf & "        " & vbTab)
    End Function

    Private Function BuildRadScriptManager1() As Telerik.Web.UI.RadScriptManager
        Dim scriptManager As New Telerik.Web.UI.RadScriptManager()
        RadScriptManager1 = scriptManager
        scriptManager.ID = "RadScriptManager1"
        scriptManager.AsyncPostBackTimeout = 3600
        Return scriptManager
    End Function

    Private Function BuildManagerSeparatorLiteral() As LiteralControl
        Return New LiteralControl(vbCrLf & vbTab)
    End Function

    Private Function BuildRadAjaxManager1() As Telerik.Web.UI.RadAjaxManager
        Dim ajaxManager As New Telerik.Web.UI.RadAjaxManager()
        RadAjaxManager1 = ajaxManager
        ajaxManager.ApplyStyleSheetSkin(Me)
        ajaxManager.ID = "RadAjaxManager1"
        CType(ajaxManager, IAttributeAccessor).SetAttribute("AsyncPostBackTimeout", "3600")
        Return ajaxManager
    End Function

    Private Function BuildOuterContainerStartLiteral() As LiteralControl
        Return New LiteralControl(vbCrLf & vbCrLf & "         <div id=""outerPageContainer"" class=""outerPageContainer"" style=""display: none;"">" & vbCrLf & vbTab & vbTab)
    End Function

    Private Function BuildInnerContainerStartLiteral() As LiteralControl
        Return New LiteralControl(vbCrLf & vbTab & vbTab & "<div id=""innerPageContainer"" class=""innerPageContainer"">" & vbCrLf &
            "            <div id=""paddingContainer"" class=""paddingContainer"" style=""overflow: auto !important; margin-bottom: 8px !important;"">" & vbCrLf &
            vbTab & "<div class=""title"">")
    End Function

    Private Function BuildImage2() As System.Web.UI.WebControls.Image
        Dim titleImage As New System.Web.UI.WebControls.Image()
        Image2 = titleImage
        titleImage.ApplyStyleSheetSkin(Me)
        titleImage.ID = "Image2"
        titleImage.ImageUrl = "~/images/black-hosts-16.png"
        titleImage.ImageAlign = System.Web.UI.WebControls.ImageAlign.Baseline
        Return titleImage
    End Function

    Private Function BuildUnsupportedMessageLiteral() As LiteralControl
        Return New LiteralControl("&nbsp;&nbsp;Unsupported Remote Session Type</div> " & vbCrLf &
            vbTab & "<div class=""line"" style=""width: 360px;""></div>  " & vbCrLf &
            vbCrLf &
            vbTab & "Please note the Host you are trying to connect to is configured as an unsupported Remote Connection Type - only SSH and RDP are supported with the Browser Based Launcher.<br /><br />" & vbCrLf &
            "                </div>" & vbCrLf &
            "            </div>" & vbCrLf &
            "            ")
    End Function

    Private Function BuildMainPanel() As Telerik.Web.UI.RadAjaxPanel
        Dim panel As New Telerik.Web.UI.RadAjaxPanel()
        MainPanel = panel
        panel.ApplyStyleSheetSkin(Me)
        panel.ID = "MainPanel"
        Dim containerStart As LiteralControl
        Dim titleImage As System.Web.UI.WebControls.Image
        Dim message As LiteralControl
        Dim parser As IParserAccessor
        panel.Width = New System.Web.UI.WebControls.Unit(100.0R, System.Web.UI.WebControls.UnitType.Percentage)
        panel.Height = New System.Web.UI.WebControls.Unit(100.0R, System.Web.UI.WebControls.UnitType.Percentage)
        panel.CssClass = "mainPanel"
        containerStart = BuildInnerContainerStartLiteral()
        parser = panel
        parser.AddParsedSubObject(containerStart)
        titleImage = BuildImage2()
        parser.AddParsedSubObject(titleImage)
        message = BuildUnsupportedMessageLiteral()
        parser.AddParsedSubObject(message)
        Return panel
    End Function

    Private Function BuildOuterContainerEndLiteral() As LiteralControl
        Return New LiteralControl(vbCrLf & "            </div>" & vbCrLf & "    ")
    End Function

    Private Function BuildForm1() As HtmlForm
        Dim form As New HtmlForm()
        form1 = form
        form.ID = "form1"
        Dim formStart As LiteralControl = BuildFormStartLiteral()
        Dim scriptManager As Telerik.Web.UI.RadScriptManager
        Dim separator As LiteralControl
        Dim ajaxManager As Telerik.Web.UI.RadAjaxManager
        Dim containerStart As LiteralControl
        Dim panel As Telerik.Web.UI.RadAjaxPanel
        Dim containerEnd As LiteralControl
        Dim parser As IParserAccessor = form
        parser.AddParsedSubObject(formStart)
        scriptManager = BuildRadScriptManager1()
        parser.AddParsedSubObject(scriptManager)
        separator = BuildManagerSeparatorLiteral()
        parser.AddParsedSubObject(separator)
        ajaxManager = BuildRadAjaxManager1()
        parser.AddParsedSubObject(ajaxManager)
        containerStart = BuildOuterContainerStartLiteral()
        parser.AddParsedSubObject(containerStart)
        panel = BuildMainPanel()
        parser.AddParsedSubObject(panel)
        containerEnd = BuildOuterContainerEndLiteral()
        parser.AddParsedSubObject(containerEnd)
        Return form
    End Function

    Private Function BuildDocumentEndLiteral() As LiteralControl
        Return New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf)
    End Function

    Private Sub BuildControlTree(page As hosts_launchfrompasswordstab_aspx)
        page.ViewStateEncryptionMode = ViewStateEncryptionMode.Always
        InitializeCulture()
        Dim documentStart As LiteralControl = BuildDocumentStartLiteral()
        Dim head As HtmlHead
        Dim bodyStart As LiteralControl
        Dim form As HtmlForm
        Dim documentEnd As LiteralControl
        Dim parser As IParserAccessor = page
        parser.AddParsedSubObject(documentStart)
        head = BuildHead1()
        parser.AddParsedSubObject(head)
        bodyStart = BuildBodyStartLiteral()
        parser.AddParsedSubObject(bodyStart)
        form = BuildForm1()
        parser.AddParsedSubObject(form)
        documentEnd = BuildDocumentEndLiteral()
        parser.AddParsedSubObject(documentEnd)
    End Sub

    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        BuildControlTree(Me)
        AddWrappedFileDependencies(fileDependencies)
        Request.ValidateInput()
    End Sub

    Public Overrides Function GetTypeHashCode() As Integer
        Return -1666113660
    End Function

    Public Overrides Sub ProcessRequest(context As System.Web.HttpContext)
        MyBase.ProcessRequest(context)
    End Sub
End Class
End Namespace
