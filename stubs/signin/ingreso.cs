// Stand-in for the site's sign-in (its log-in page is not part of the given code). GET
// /ingreso.ashx?usuario=<seg_usuario.usuario> puts that user's id, role id and company (eid) in the
// Session, where samm_web.web reads them, and answers "ok"; an unknown user gets 403.
using System.Data;
using System.Web;
using System.Web.SessionState;
using capadatos.samm_datos;

namespace signin {
  public class ingreso : IHttpHandler, IRequiresSessionState {
    public bool IsReusable {
      get { return true; }
    }

    public void ProcessRequest(HttpContext context) {
      DataTable dtt = tablas.f_dtt_ejecutarcomando("select id, id_rol, eid from seg_usuario where usuario=@p0 and active=1 order by id", context.Request.QueryString["usuario"] ?? "");
      context.Response.ContentType = "text/plain";
      if (dtt.Rows.Count == 0) {
        context.Response.StatusCode = 403;
        context.Response.Write("usuario desconocido");
        return;
      }
      context.Session.Clear();
      context.Session["id_usuario"] = dtt.Rows[0]["id"];
      context.Session["id_rol"] = dtt.Rows[0]["id_rol"].ToString();
      context.Session["eid"] = dtt.Rows[0]["eid"].ToString();
      context.Response.Write("ok");
    }
  }
}
