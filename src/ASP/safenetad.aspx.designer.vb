Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Telerik.Web.UI

Namespace ASP
    Public Class logins_safenetad_aspx
        Inherits Global.logins_safenetad
        Implements System.Web.SessionState.IRequiresSessionState

        Private Shared initialized As Boolean
        Private Shared stringResource As Object
        Private Shared wrappedFileDependencies As Object

        Public Sub New()
            Me.AppRelativeVirtualPath = "~/logins/safenetad.aspx"
            If Not initialized Then
                stringResource = Me.ReadStringResource()
                Dim dependencies(1) As String
                dependencies(0) = "~/logins/safenetad.aspx"
                dependencies(1) = "~/logins/safenetad.aspx.vb"
                wrappedFileDependencies = Me.GetWrappedFileDependencies(dependencies)
                initialized = True
            End If
            Server.ScriptTimeout = 30000000
        End Sub

        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        Private Function BuildControlDocType() As LiteralControl
            Dim ctrl As New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html>" & vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf)
            Return ctrl
        End Function

        Private Function BuildControlFaviconLink() As HtmlLink
            Dim ctrl As New HtmlLink()
            CType(ctrl, IAttributeAccessor).SetAttribute("rel", "shortcut icon")
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "image/x-icon")
            ctrl.Href = "~/images/favicon.ico"
            Return ctrl
        End Function

        Private Function BuildControlStylesheetLink() As HtmlLink
            Dim ctrl As New HtmlLink()
            ctrl.Href = "~/App_Themes/stylesheet-8000.css"
            CType(ctrl, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "text/css")
            Return ctrl
        End Function

        Private Function BuildControlScripts() As LiteralControl
            Dim ctrl As New LiteralControl(vbCrLf & "<script type=""text/javascript"" src=""/App_JScript/jquery-1.12.4.min.js""></script>" & vbCrLf & "<script type=""text/javascript"" src=""/App_JScript/cs_library-8692.min.js""></script>" & vbCrLf & "    ")
            Return ctrl
        End Function

        Private Function BuildControlTitle() As HtmlTitle
            Dim ctrl As New HtmlTitle()
            Return ctrl
        End Function

        Private Function BuildControlLitHead() As Literal
            Dim ctrl As New Literal()
            litHead = ctrl
            ctrl.ID = "litHead"
            Return ctrl
        End Function

        Private Function BuildControlStyle() As LiteralControl
            Dim ctrl As New LiteralControl(vbCrLf & "<style type=""text/css"">" & vbCrLf &
                "    html, body, form" & vbCrLf &
                "    {" & vbCrLf &
                "        height: 100%;" & vbCrLf &
                "        margin: 0;" & vbCrLf &
                "        padding: 0;" & vbCrLf &
                "        overflow: hidden;" & vbCrLf &
                "    }" & vbCrLf &
                "    " & vbCrLf &
                "    #centered" & vbCrLf &
                "    {" & vbCrLf &
                "        width: 530px;" & vbCrLf &
                "        position: absolute;" & vbCrLf &
                "        top: 50%;" & vbCrLf &
                "        left: 50%;" & vbCrLf &
                "        background-color: #cdcdcd;" & vbCrLf &
                "        padding: 1px;" & vbCrLf &
                "        margin: -210px auto auto -260px; /* text-align: center; */" & vbCrLf &
                "    }" & vbCrLf &
                vbCrLf &
                "    .titleHeader {" & vbCrLf &
                "        text-align: right; " & vbCrLf &
                "        vertical-align: top; " & vbCrLf &
                "        width: 500px; /* needs to be 30px less than the #centered width above so it displays right aligned, cross browser*/" & vbCrLf &
                "    }" & vbCrLf &
                vbCrLf &
                "    .RadSearchDisabled {" & vbCrLf &
                "        background-color: rgb(235, 235, 228) !important;" & vbCrLf &
                "    }" & vbCrLf &
                "</style>" & vbCrLf)
            Return ctrl
        End Function

        Private Function BuildControlRadCodeBlock1() As RadCodeBlock
            Dim ctrl As New RadCodeBlock()
            RadCodeBlock1 = ctrl
            ctrl.ID = "RadCodeBlock1"
            ctrl.SetRenderMethodDelegate(New RenderMethod(AddressOf RenderRadCodeBlock1))
            Return ctrl
        End Function

        Private Sub RenderRadCodeBlock1(writer As HtmlTextWriter, parameterContainer As Control)
            writer.Write(vbCrLf & "<script type=""text/javascript"">" & vbCrLf & "    function pageLoad(sender, args) {      " & vbCrLf & "        //Change the CSS if needed to make the RadSearchbox look disabled" & vbCrLf & "        var AutoPopManualUserID = '")
            writer.Write(System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(Session("AutoPopManualUserID"))))
            writer.Write("';" & vbCrLf & "        var AuthDisableADUserID = '")
            writer.Write(System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(Session("AuthDisableADUserID"))))
            Me.WriteUTF8ResourceString(writer, 0, 596, True)
        End Sub

        Private Function BuildControlHead1() As HtmlHead
            Dim ctrl As New HtmlHead("head")
            Head1 = ctrl
            ctrl.ID = "Head1"
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(BuildControlFaviconLink())
            parser.AddParsedSubObject(BuildControlStylesheetLink())
            parser.AddParsedSubObject(BuildControlScripts())
            parser.AddParsedSubObject(BuildControlTitle())
            parser.AddParsedSubObject(BuildControlLitHead())
            parser.AddParsedSubObject(BuildControlStyle())
            parser.AddParsedSubObject(BuildControlRadCodeBlock1())
            Return ctrl
        End Function

        Private Function BuildControlBodyStart() As LiteralControl
            Dim ctrl As New LiteralControl(vbCrLf & "<body class=""LoginBaseColor"">" & vbCrLf)
            Return ctrl
        End Function

        Private Function BuildControlFormStart() As LiteralControl
            Dim ctrl As New LiteralControl(vbCrLf)
            Return ctrl
        End Function

        Private Function BuildControlRadScriptManager1() As RadScriptManager
            Dim ctrl As New RadScriptManager()
            RadScriptManager1 = ctrl
            ctrl.ID = "RadScriptManager1"
            ctrl.AsyncPostBackTimeout = 3600
            Return ctrl
        End Function

        Private Function BuildControlAfterScriptManager() As LiteralControl
            Dim ctrl As New LiteralControl(vbCrLf & "    ")
            Return ctrl
        End Function

        Private Function BuildControlTimer1() As System.Web.UI.Timer
            Dim ctrl As New System.Web.UI.Timer()
            Timer1 = ctrl
            ctrl.ID = "Timer1"
            ctrl.Interval = 1000
            ctrl.Enabled = False
            Return ctrl
        End Function

        Private Function BuildControlAfterTimer() As LiteralControl
            Dim ctrl As New LiteralControl(vbCrLf & "    ")
            Return ctrl
        End Function

        Private Function BuildControlTimerStatusUpdate() As AjaxUpdatedControl
            Dim ctrl As New AjaxUpdatedControl()
            ctrl.ControlID = "StatusLabel"
            Return ctrl
        End Function

        Private Function BuildControlTimerLoadingUpdate() As AjaxUpdatedControl
            Dim ctrl As New AjaxUpdatedControl()
            ctrl.ControlID = "LoadingImage"
            Return ctrl
        End Function

        Private Sub BuildControlTimerUpdatedControls(updatedControls As AjaxUpdatedControlsCollection)
            updatedControls.Add(BuildControlTimerStatusUpdate())
            updatedControls.Add(BuildControlTimerLoadingUpdate())
        End Sub

        Private Function BuildControlTimerSetting() As AjaxSetting
            Dim setting As New AjaxSetting()
            setting.AjaxControlID = "Timer1"
            BuildControlTimerUpdatedControls(setting.UpdatedControls)
            Return setting
        End Function

        Private Function BuildControlLogonStatusUpdate() As AjaxUpdatedControl
            Dim ctrl As New AjaxUpdatedControl()
            ctrl.ControlID = "StatusLabel"
            Return ctrl
        End Function

        Private Function BuildControlLogonLoadingUpdate() As AjaxUpdatedControl
            Dim ctrl As New AjaxUpdatedControl()
            ctrl.ControlID = "LoadingImage"
            Return ctrl
        End Function

        Private Sub BuildControlLogonUpdatedControls(updatedControls As AjaxUpdatedControlsCollection)
            updatedControls.Add(BuildControlLogonStatusUpdate())
            updatedControls.Add(BuildControlLogonLoadingUpdate())
        End Sub

        Private Function BuildControlLogonSetting() As AjaxSetting
            Dim setting As New AjaxSetting()
            setting.AjaxControlID = "LogonButton"
            BuildControlLogonUpdatedControls(setting.UpdatedControls)
            Return setting
        End Function

        Private Sub BuildControlAjaxSettings(settings As AjaxSettingsCollection)
            settings.Add(BuildControlTimerSetting())
            settings.Add(BuildControlLogonSetting())
        End Sub

        Private Function BuildControlRadAjaxManager1() As RadAjaxManager
            Dim ctrl As New RadAjaxManager()
            RadAjaxManager1 = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "RadAjaxManager1"
            CType(ctrl, IAttributeAccessor).SetAttribute("AsyncPostBackTimeout", "3600")
            BuildControlAjaxSettings(ctrl.AjaxSettings)
            Return ctrl
        End Function

        Private Function BuildControlDialogStart() As LiteralControl
            Dim ctrl As New LiteralControl(vbCrLf & "<div id=""centered"">" & vbCrLf &
                "        <table cellspacing=""0"" cellpadding=""0"" style=""width: 100%; background-color: white; border-style: none;"">" & vbCrLf &
                "            <tr>" & vbCrLf &
                "                <td style=""vertical-align: top;"">" & vbCrLf &
                "                    <table cellspacing=""0"" cellpadding=""0"" style=""width: 100%;"">" & vbCrLf &
                "                        <tr>" & vbCrLf &
                "                            <td class=""LoginDialogTitleBaseColor"" style=""vertical-align: top; height: 30px; color: white; font-size: 14px; padding-top: 4px; padding-left: 8px;"">" & vbCrLf &
                "                                ")
            Return ctrl
        End Function

        Private Function BuildControlDialogTitleLabel() As Label
            Dim ctrl As New Label()
            DialogTitleLabel = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "DialogTitleLabel"
            Return ctrl
        End Function

        Private Function BuildControlTitleEnd() As LiteralControl
            Dim ctrl As New LiteralControl(vbCrLf & "                            </td>" & vbCrLf &
                "                        </tr>" & vbCrLf &
                "                     </table>" & vbCrLf &
                "                    <div style=""float: left; padding: 10px 15px 10px 15px;"">" & vbCrLf &
                "                         <table cellspacing=""0"" cellpadding=""0"" style=""width: 100%;"">" & vbCrLf &
                "                            <tr>" & vbCrLf &
                "                                <td class=""titleHeader"">" & vbCrLf &
                "                                    <div style=""float: right;"" class=""title2"">" & vbCrLf &
                "                                    ")
            Return ctrl
        End Function

        Private Function BuildControlLogo() As HtmlImage
            Dim ctrl As New HtmlImage()
            Logo = ctrl
            ctrl.ID = "Logo"
            ctrl.Src = "/images/logos/dialog_logo.png"
            ctrl.Alt = ""
            ctrl.Border = 0
            Return ctrl
        End Function

        Private Function BuildControlLoginHeader() As LiteralControl
            Dim ctrl As New LiteralControl("<br />" & vbCrLf &
                "                                    SafeNet Two-Factor Authentication</div>" & vbCrLf &
                "                                </td>" & vbCrLf &
                "                            </tr>" & vbCrLf &
                "                             <tr>" & vbCrLf &
                "                            <td valign=""top"" style=""height: 15px;"">" & vbCrLf &
                "                                <div class=""titleUnderline"" style=""width: 100%; margin-top: 20px;"">&nbsp;Login</div>" & vbCrLf &
                "                                <div style=""text-align: left; padding-top: 5px;"">" & vbCrLf &
                "                                    ")
            Return ctrl
        End Function

        Private Function BuildControlLoginLabel() As Label
            Dim ctrl As New Label()
            LoginLabel = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "LoginLabel"
            ctrl.Visible = True
            ctrl.Text = ""
            ctrl.Height = New Unit(15.0, UnitType.Pixel)
            Return ctrl
        End Function

        Private Function BuildControlUserIDRowStart() As LiteralControl
            Dim ctrl As New LiteralControl(vbCrLf & "                                    <br />" & vbCrLf &
                "                                    <br />" & vbCrLf &
                "                                    <table cellpadding=""0"" cellspacing=""0"" style=""padding-left: 10px;"">" & vbCrLf &
                "                                     <tr>" & vbCrLf &
                "                                        <td style=""vertical-align: top; width: 85px; height: 27px;""><strong>Username</strong>&nbsp;:&nbsp;</td>" & vbCrLf &
                "                                        <td style=""vertical-align: top;"">" & vbCrLf &
                "                                            ")
            Return ctrl
        End Function

        Private Function BuildControlShowDomainsStart() As LiteralControl
            Dim ctrl As New LiteralControl(vbCrLf & "                                                ")
            Return ctrl
        End Function

        Private Function BuildControlUserID() As RadSearchBox
            Dim ctrl As New RadSearchBox()
            UserID = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "UserID"
            ctrl.Skin = "Metro"
            ctrl.Width = New Unit(324.0, UnitType.Pixel)
            ctrl.DropDownSettings.Height = New Unit(314.0, UnitType.Pixel)
            ctrl.ShowSearchButton = False
            ctrl.SearchContext.ShowDefaultItem = False
            ctrl.ShowLoadingIcon = False
            ctrl.EnableAutoComplete = False
            CType(ctrl, IAttributeAccessor).SetAttribute("onkeydown", "if (event.keyCode == 13) { clickLogonButton(); return false; }")
            Return ctrl
        End Function

        Private Function BuildControlShowDomainsEnd() As LiteralControl
            Dim ctrl As New LiteralControl(vbCrLf & "                                            ")
            Return ctrl
        End Function

        Private Function BuildControlShowDomains() As HtmlGenericControl
            Dim ctrl As New HtmlGenericControl("div")
            ShowDomains = ctrl
            ctrl.ID = "ShowDomains"
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(BuildControlShowDomainsStart())
            parser.AddParsedSubObject(BuildControlUserID())
            parser.AddParsedSubObject(BuildControlShowDomainsEnd())
            Return ctrl
        End Function

        Private Function BuildControlBetweenDomains() As LiteralControl
            Dim ctrl As New LiteralControl(vbCrLf & "                                            ")
            Return ctrl
        End Function

        Private Function BuildControlHideDomainsStart() As LiteralControl
            Dim ctrl As New LiteralControl(vbCrLf & "                                                ")
            Return ctrl
        End Function

        Private Function BuildControlUserID2() As TextBox
            Dim ctrl As New TextBox()
            UserID2 = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "UserID2"
            ctrl.Width = New Unit(320.0, UnitType.Pixel)
            ctrl.TextMode = TextBoxMode.SingleLine
            CType(ctrl, IAttributeAccessor).SetAttribute("onkeydown", "if (event.keyCode == 13) { clickLogonButton(); return false; }")
            Return ctrl
        End Function

        Private Function BuildControlHideDomainsEnd() As LiteralControl
            Dim ctrl As New LiteralControl(vbCrLf & "                                            ")
            Return ctrl
        End Function

        Private Function BuildControlHideDomains() As HtmlGenericControl
            Dim ctrl As New HtmlGenericControl("div")
            HideDomains = ctrl
            ctrl.ID = "HideDomains"
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(BuildControlHideDomainsStart())
            parser.AddParsedSubObject(BuildControlUserID2())
            parser.AddParsedSubObject(BuildControlHideDomainsEnd())
            Return ctrl
        End Function

        Private Function BuildControlPasswordRowStart() As LiteralControl
            Dim ctrl As New LiteralControl(vbCrLf & "                                        </td>" & vbCrLf &
                "                                        <td>&nbsp;</td>" & vbCrLf &
                "                                    </tr>" & vbCrLf &
                "                                    <tr>" & vbCrLf &
                "                                        <td style=""vertical-align: top; width: 85px ;height: 27px;""><strong>Password</strong>&nbsp;:&nbsp;</td>" & vbCrLf &
                "                                        <td style=""vertical-align: top;"">")
            Return ctrl
        End Function

        Private Function BuildControlPassword() As TextBox
            Dim ctrl As New TextBox()
            Password = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "Password"
            ctrl.Width = New Unit(320.0, UnitType.Pixel)
            ctrl.TextMode = TextBoxMode.Password
            ctrl.AutoCompleteType = AutoCompleteType.Disabled
            CType(ctrl, IAttributeAccessor).SetAttribute("autocomplete", "off")
            CType(ctrl, IAttributeAccessor).SetAttribute("onkeydown", "if (event.keyCode == 13) { clickLogonButton(); return false; }")
            Return ctrl
        End Function

        Private Function BuildControlUsernameRowStart() As LiteralControl
            Dim ctrl As New LiteralControl("</td>" & vbCrLf &
                "                                        <td>&nbsp;</td>" & vbCrLf &
                "                                    </tr>" & vbCrLf &
                "                                    <tr>" & vbCrLf &
                "                                        <td style=""width: 85px; height: 27px;""><strong>Username</strong>&nbsp;:&nbsp;</td>" & vbCrLf &
                "                                        <td>")
            Return ctrl
        End Function

        Private Function BuildControlUsername() As TextBox
            Dim ctrl As New TextBox()
            Username = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "Username"
            ctrl.Width = New Unit(320.0, UnitType.Pixel)
            ctrl.TextMode = TextBoxMode.SingleLine
            Return ctrl
        End Function

        Private Function BuildControlPasscodeRowStart() As LiteralControl
            Dim ctrl As New LiteralControl("</td>" & vbCrLf &
                "                                        <td></td>" & vbCrLf &
                "                                    </tr>" & vbCrLf &
                "                                    <tr>" & vbCrLf &
                "                                        <td style=""width: 85px; height: 27px;""><strong>Passcode</strong>&nbsp;:&nbsp;</td>" & vbCrLf &
                "                                        <td>")
            Return ctrl
        End Function

        Private Function BuildControlPasscode() As TextBox
            Dim ctrl As New TextBox()
            Passcode = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "Passcode"
            ctrl.Width = New Unit(320.0, UnitType.Pixel)
            ctrl.TextMode = TextBoxMode.Password
            ctrl.AutoCompleteType = AutoCompleteType.Disabled
            CType(ctrl, IAttributeAccessor).SetAttribute("autocomplete", "off")
            CType(ctrl, IAttributeAccessor).SetAttribute("onkeydown", "if (event.keyCode == 13) { clickLogonButton(); return false; }")
            Return ctrl
        End Function

        Private Function BuildControlLogonRowStart() As LiteralControl
            Dim ctrl As New LiteralControl("&nbsp;" & vbCrLf & "                                        ")
            Return ctrl
        End Function

        Private Function BuildControlLogonButton() As LinkButton
            Dim ctrl As New LinkButton()
            LogonButton = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "LogonButton"
            ctrl.CssClass = "stLink2"
            ctrl.Text = "Logon"
            ctrl.OnClientClick = "showLoadingImage();"
            Return ctrl
        End Function

        Private Function BuildControlStatusRowStart() As LiteralControl
            Dim ctrl As New LiteralControl("&nbsp;" & vbCrLf &
                "                                        <img id=""LoadingImage"" src=""/images/loading2.gif"" style=""display: none;"" /></td>" & vbCrLf &
                "                                    </tr>" & vbCrLf &
                "                                    </table>" & vbCrLf &
                "                                </div>" & vbCrLf &
                "                            </td>" & vbCrLf &
                "                        </tr>" & vbCrLf &
                "                        <tr>" & vbCrLf &
                "                            <td valign=""top"" style=""text-align: center; padding-top: 15px;"">" & vbCrLf &
                "                                ")
            Return ctrl
        End Function

        Private Function BuildControlStatusText() As LiteralControl
            Dim ctrl As New LiteralControl("Status: Awaiting Login")
            Return ctrl
        End Function

        Private Function BuildControlStatusLabel() As Label
            Dim ctrl As New Label()
            StatusLabel = ctrl
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "StatusLabel"
            ctrl.Visible = True
            ctrl.Text = ""
            ctrl.Height = New Unit(15.0, UnitType.Pixel)
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(BuildControlStatusText())
            Return ctrl
        End Function

        Private Function BuildControlDialogEnd() As LiteralControl
            Dim ctrl As New LiteralControl(vbCrLf & "                                <br />" & vbCrLf &
                "                            </td>" & vbCrLf &
                "                        </tr>" & vbCrLf &
                "                        </table>" & vbCrLf &
                "                    </div>" & vbCrLf &
                "                </td>" & vbCrLf &
                "            </tr>" & vbCrLf &
                "        </table>" & vbCrLf &
                "    </div>" & vbCrLf)
            Return ctrl
        End Function

        Private Function BuildControlform1() As HtmlForm
            Dim ctrl As New HtmlForm()
            form1 = ctrl
            ctrl.ID = "form1"
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(BuildControlFormStart())
            parser.AddParsedSubObject(BuildControlRadScriptManager1())
            parser.AddParsedSubObject(BuildControlAfterScriptManager())
            parser.AddParsedSubObject(BuildControlTimer1())
            parser.AddParsedSubObject(BuildControlAfterTimer())
            parser.AddParsedSubObject(BuildControlRadAjaxManager1())
            parser.AddParsedSubObject(BuildControlDialogStart())
            parser.AddParsedSubObject(BuildControlDialogTitleLabel())
            parser.AddParsedSubObject(BuildControlTitleEnd())
            parser.AddParsedSubObject(BuildControlLogo())
            parser.AddParsedSubObject(BuildControlLoginHeader())
            parser.AddParsedSubObject(BuildControlLoginLabel())
            parser.AddParsedSubObject(BuildControlUserIDRowStart())
            parser.AddParsedSubObject(BuildControlShowDomains())
            parser.AddParsedSubObject(BuildControlBetweenDomains())
            parser.AddParsedSubObject(BuildControlHideDomains())
            parser.AddParsedSubObject(BuildControlPasswordRowStart())
            parser.AddParsedSubObject(BuildControlPassword())
            parser.AddParsedSubObject(BuildControlUsernameRowStart())
            parser.AddParsedSubObject(BuildControlUsername())
            parser.AddParsedSubObject(BuildControlPasscodeRowStart())
            parser.AddParsedSubObject(BuildControlPasscode())
            parser.AddParsedSubObject(BuildControlLogonRowStart())
            parser.AddParsedSubObject(BuildControlLogonButton())
            parser.AddParsedSubObject(BuildControlStatusRowStart())
            parser.AddParsedSubObject(BuildControlStatusLabel())
            parser.AddParsedSubObject(BuildControlDialogEnd())
            Return ctrl
        End Function

        Private Function BuildControlDocumentEnd() As LiteralControl
            Dim ctrl As New LiteralControl("            " & vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf)
            Return ctrl
        End Function

        Private Sub BuildControlTree(page As logins_safenetad_aspx)
            page.ViewStateEncryptionMode = System.Web.UI.ViewStateEncryptionMode.Always
            InitializeCulture()
            Dim parser As IParserAccessor = page
            parser.AddParsedSubObject(BuildControlDocType())
            parser.AddParsedSubObject(BuildControlHead1())
            parser.AddParsedSubObject(BuildControlBodyStart())
            parser.AddParsedSubObject(BuildControlform1())
            parser.AddParsedSubObject(BuildControlDocumentEnd())
        End Sub

        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            Me.SetStringResourcePointer(stringResource, 0)
            BuildControlTree(Me)
            AddWrappedFileDependencies(wrappedFileDependencies)
            ' Request validation is off for this page (ValidateRequestMode.Disabled): Mono lacks that member, and web.config's requestValidationMode 2.0 leaves it off
        End Sub

        Public Overrides Function GetTypeHashCode() As Integer
            Return -1757737455
        End Function

        Public Overrides Sub ProcessRequest(context As System.Web.HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
