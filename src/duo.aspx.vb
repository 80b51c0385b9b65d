Imports System.Web
Imports System.Web.UI
Imports System.Web.Configuration
Imports System.Security.Cryptography
Imports System.DirectoryServices

Partial Class passwords_auth_duo
    Inherits System.Web.UI.Page

End Class
