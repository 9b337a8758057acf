Imports System.Data.SqlClient
Imports System.Object
Imports System.Security.Cryptography
Imports System.Web.UI.WebControls
Imports BQTimeLock2016Netx64

Partial Public Class Time1
    Inherits System.Web.UI.Page

End Class
