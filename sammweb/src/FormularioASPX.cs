using System.Web.UI;

namespace samm_web {
  /// <summary>
  /// Base of the site's pages: the message box and the tabs that the page's markup holds (ids
  /// "popup" or as the page assigns it, and "Tabs").
  /// </summary>
  public class FormularioASPX : Page {
    public samm_controles.popup popup { get; set; }
    public samm_controles.tabs Tabs { get; set; }
  }
}
