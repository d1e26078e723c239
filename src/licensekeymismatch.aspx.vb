' On a first, non-postback load, fills the head placeholder with shared styling and sets a session
' flag.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Web
Imports Telerik.Web.UI
Imports Telerik.Web.UI.Editor
Imports System.Web.UI.WebControls.WebParts

Partial Public Class error_licensekeymismatch    
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
    
#Region "Page Load"  
    
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        
        If Not Page.IsPostBack Then
            
            ' litHead is created by the head builder, so it already exists when Page_Load runs.
            litHead.Text = Environment.NewLine & Passwordstate.Common.ReturnCSSStyling()

            ' Stores the string "True", not a Boolean.
            Session("HideElements") = "True"
            
        End If
        
    End Sub

#End Region
    
End Class
