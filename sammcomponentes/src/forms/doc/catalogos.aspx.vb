''' <summary>
''' Host page of gas_pop_documentoCatalogos, in the place of the system's document pages: lists
''' the catalogue ids given as c= for the document given as d=, which comes last in the URL.
''' </summary>
Public Class forms_doc_catalogos
    Inherits samm_web.FormularioASPX

    Protected WithEvents ctl_catalogos As controles_gas_pop_documentoCatalogos
    Protected lbl_error As Label

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        If IsPostBack Then Return
        Try
            ctl_catalogos.s_establecerParametro(Request.QueryString("d") & "|" & Request.QueryString("c"))
        Catch ex As ArgumentException
            lbl_error.Text = ex.Message
        End Try
    End Sub
End Class
