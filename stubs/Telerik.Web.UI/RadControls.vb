' Stand-in for the commercial Telerik.Web.UI: only what duo.aspx uses. No partial rendering.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class RadCodeBlock
    Inherits PlaceHolder
End Class

Public Class RadScriptManager
    Inherits ScriptManager
End Class

<ParseChildren(True), PersistChildren(False)>
Public Class RadAjaxManager
    Inherits Control
    Public Property AsyncPostBackTimeout As Integer
    ''' <summary>
    ''' Parsed from markup but never read, whereas Telerik's ajaxify each listed control.
    ''' </summary>
    <PersistenceMode(PersistenceMode.InnerProperty)>
    Public ReadOnly Property AjaxSettings As New List(Of AjaxSetting)
End Class

<ParseChildren(True)>
Public Class AjaxSetting
    Public Property AjaxControlID As String
    <PersistenceMode(PersistenceMode.InnerProperty)>
    Public ReadOnly Property UpdatedControls As New List(Of AjaxUpdatedControl)
End Class

Public Class AjaxUpdatedControl
    Public Property ControlID As String
    Public Property UpdatePanelRenderMode As String
End Class
