Imports System.Web.UI.HtmlControls

Partial Public Class EMR_Doctor
    Inherits System.Web.UI.MasterPage

    Protected WithEvents hdnDocCode As HtmlInputHidden

    ' In Init, because the content page's Load, which reads it, runs before the master's.
    Private Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
        hdnDocCode.Value = Session("DoCode")
    End Sub
End Class
