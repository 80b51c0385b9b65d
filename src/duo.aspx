<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="duo.aspx.vb" Inherits="passwords_auth_duo" EnableSessionState="True" ViewStateEncryptionMode="Always" %>

<!DOCTYPE html>

<%@ Register Assembly="Telerik.Web.UI" Namespace="Telerik.Web.UI" TagPrefix="telerik" %>
<%@ Import Namespace="System.Web.UI" %>

<html xmlns="http://www.w3.org/1999/xhtml">
<head id="Head1" runat="server"><link href="~/App_Themes/stylesheet-8000.css" rel="stylesheet" type="text/css" />
<script type="text/javascript" src="/App_JScript/jquery-1.9.1.min.js"></script>
<script type="text/javascript" src="/App_JScript/cs_library-8000.min.js"></script>
    <title></title>
    <asp:Literal ID="litHead" runat="server" />
    <telerik:RadCodeBlock ID="RadCodeBlock1" runat="server">
        <script type="text/javascript">
            //<![CDATA[
            function setDeviceName(deviceName, id, type) {
                document.getElementById('DeviceName').innerHTML = deviceName;
                document.getElementById('<%= btnUseDevice.ClientID %>').setAttribute("deviceid", id);

        var hiddenField = "";
        if (type == 'sms') {
            hiddenField = document.getElementById('<%= hfDeviceIdSms.ClientID %>');
        }
        else if (type == 'phone') {
            hiddenField = document.getElementById('<%= hfDeviceIdPhone.ClientID %>');
        }
        else {
            hiddenField = document.getElementById('<%= hfDeviceIdPush.ClientID %>');
        }

                hiddenField.value = id;
            }
            function SendPushButton_Click() { __doPostBack('<%= SendPushButton2.UniqueID %>', ''); }
            function PasscodeButton_Click() { __doPostBack('<%= btnLoginAfterPasscode.UniqueID %>', ''); }
            //]]>
        </script>
    </telerik:RadCodeBlock>
</head>
<body>
    <form id="form1" runat="server">
    <telerik:RadScriptManager runat="server" ID="RadScriptManager1" AsyncPostBackTimeout="3600">
    </telerik:RadScriptManager>
    <asp:Timer ID="Timer1" runat="server" Interval="1000" Enabled="false"></asp:Timer>
    <asp:Timer ID="Timer2" runat="server" Interval="5000" Enabled="false"></asp:Timer>
    <asp:Timer ID="Timer3" runat="server" Interval="5000" Enabled="false"></asp:Timer>
       <telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" AsyncPostBackTimeout="3600">
        <AjaxSettings>
            <telerik:AjaxSetting AjaxControlID="Timer1">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="txid" />
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="SendPushButton" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="SendSMSButton" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="SendPhoneCall" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="Username" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="DeviceName" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="devicesList" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="txtPassCode" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="btnLoginAfterPasscode" UpdatePanelRenderMode="Inline" />
                </UpdatedControls>
            </telerik:AjaxSetting>
            <telerik:AjaxSetting AjaxControlID="Timer2">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="txid" />
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="SendPushButton" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="SendSMSButton" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="SendPhoneCall" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="Username" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="DeviceName" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="devicesList" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="txtPassCode" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="btnLoginAfterPasscode" UpdatePanelRenderMode="Inline" />
                </UpdatedControls>
            </telerik:AjaxSetting>
            <telerik:AjaxSetting AjaxControlID="Timer3">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="txid" />
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="SendPushButton" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="SendSMSButton" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="SendPhoneCall" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="Username" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="DeviceName" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="devicesList" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="txtPassCode" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="btnLoginAfterPasscode" UpdatePanelRenderMode="Inline" />
                </UpdatedControls>
            </telerik:AjaxSetting>
            <telerik:AjaxSetting AjaxControlID="SendPushButton">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="txid" />
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="SendPushButton" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="SendSMSButton" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="SendPhoneCall" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="Username" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="DeviceName" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="devicesList" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="txtPassCode" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="btnLoginAfterPasscode" UpdatePanelRenderMode="Inline" />
                </UpdatedControls>
            </telerik:AjaxSetting>
               <telerik:AjaxSetting AjaxControlID="SendSMSButton">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="txid" />
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="SendPushButton" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="SendSMSButton" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="SendPhoneCall" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="Username" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="DeviceName" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="devicesList" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="txtPassCode" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="btnLoginAfterPasscode" UpdatePanelRenderMode="Inline" />
                </UpdatedControls>
            </telerik:AjaxSetting>
              <telerik:AjaxSetting AjaxControlID="SendPhoneCall">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="txid" />
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="SendPushButton" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="SendSMSButton" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="SendPhoneCall" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="Username" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="DeviceName" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="devicesList" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="txtPassCode" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="btnLoginAfterPasscode" UpdatePanelRenderMode="Inline" />
                </UpdatedControls>
            </telerik:AjaxSetting>
                  <telerik:AjaxSetting AjaxControlID="btnUseDevice">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="txid" />
                    <telerik:AjaxUpdatedControl ControlID="StatusLabel" />
                    <telerik:AjaxUpdatedControl ControlID="SendPushButton" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="SendSMSButton" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="SendPhoneCall" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="Username" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="DeviceName" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="devicesList" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="txtPassCode" UpdatePanelRenderMode="Inline" />
                    <telerik:AjaxUpdatedControl ControlID="btnLoginAfterPasscode" UpdatePanelRenderMode="Inline" />
                </UpdatedControls>
            </telerik:AjaxSetting>
        </AjaxSettings>
    </telerik:RadAjaxManager>
    <br />
    <br />
        <div id="ScreenOptions" runat="server" style="margin-left: 20px; width: 550px; height: 360px;">
            <!-- Left column -->
            <img id="Logo" runat="server" src="/images/logos/dialog_logo.png" alt="" border="0" />
            <br /><br /><br /><br /><br />
            <telerik:RadCodeBlock ID="RadCodeBlock3" runat="server">
                                                <div class="title">
                                                    <asp:Image ID="TitleImage" runat="server" ImageAlign="Baseline" />&nbsp;&nbsp;<asp:Label ID="TitleLabel" runat="server"></asp:Label></div>
                                            </telerik:RadCodeBlock>
            <asp:Label ID="DescriptionLabel" runat="server" />
            <br /><br /><br />
            <asp:TextBox ID="Username" runat="server" Width="372px" TextMode="SingleLine" onkeydown="if (event.keyCode == 13) { SendPushButton_Click(); return false; }"></asp:TextBox>
            &nbsp;<br /><br />
            <asp:TextBox ID="txtPassCode" runat="server" Width="372px" TextMode="SingleLine" onkeydown="if (event.keyCode == 13) { PasscodeButton_Click(); return false; }"></asp:TextBox>
            &nbsp;<br /><br /><asp:LinkButton ID="btnLoginAfterPasscode" runat="server" CssClass="stLink2" Text="Passcode Login" />&nbsp;
                                                    <asp:LinkButton ID="SendPushButton" runat="server" CssClass="stLink2" Text="Send Push" />&nbsp;
                                                    <asp:LinkButton ID="SendSMSButton" runat="server" CssClass="stLink2" Text="Send SMS" />&nbsp;
                                                    <asp:LinkButton ID="SendPhoneCall" runat="server" CssClass="stLink2" Text="Call Phone" />
            <br /><br /><br />
            <asp:Label ID="DeviceName" runat="server" />
            <div id="devicesList" runat="server" style="padding-left: 20px;">
                                                        </div>
            <br /><br /><br />
            <asp:Label ID="StatusLabel" runat="server" Visible="True" Text="" Height="15px">Status: Awaiting Login</asp:Label><br />
            <br /><br />
            <!-- FIN Left column -->
        </div>
    <!-- Hidden Fields -->
    <asp:TextBox ID="DuoIntegrationKey" runat="server" Style="display: none;"></asp:TextBox>
    <asp:TextBox ID="DuoSecretKey" runat="server" Style="display: none;"></asp:TextBox>
    <asp:TextBox ID="DuoAPIHostName" runat="server" Style="display: none;"></asp:TextBox>
    <asp:TextBox ID="txid" runat="server" Style="display: none;"></asp:TextBox>
    <asp:LinkButton ID="SendPushButton2" runat="server" CssClass="stLink2" Style="display: none;" Text="Send Push" />
    <asp:Button ID="btnUseDevice" runat="server" CssClass="stLink2" Style="display: none;" Text="Send" />
    <asp:HiddenField ID="hfDeviceIdSms" runat="server" />
    <asp:HiddenField ID="hfDeviceIdPhone" runat="server" />
    <asp:HiddenField ID="hfDeviceIdPush" runat="server" />

    </form>
</body>
</html>
