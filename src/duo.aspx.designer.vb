' The controls of duo.aspx that the code-behind uses.
Partial Public Class passwords_auth_duo
    Protected WithEvents TitleLabel, DescriptionLabel, StatusLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Username, txtPassCode, txid, DuoIntegrationKey, DuoSecretKey, DuoAPIHostName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents SendPushButton, SendPushButton2, SendSMSButton, SendPhoneCall, btnLoginAfterPasscode As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnUseDevice As Global.System.Web.UI.WebControls.Button
    Protected WithEvents hfDeviceIdSms, hfDeviceIdPhone, hfDeviceIdPush As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents Timer1, Timer2, Timer3 As Global.System.Web.UI.Timer
    Protected WithEvents devicesList As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
