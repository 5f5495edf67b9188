''' <summary>
''' Host page of inc_detalle, in the place of the system's document pages: shows the items of
''' the document given as id= in the query string.
''' </summary>
Public Class forms_doc_detalle
    Inherits samm_web.FormularioASPX

    Protected WithEvents ctl_detalle As controles_doc_inc_detalle

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        If Not IsPostBack Then ctl_detalle.s_enlazar(CInt(Request.QueryString("id")))
    End Sub
End Class
