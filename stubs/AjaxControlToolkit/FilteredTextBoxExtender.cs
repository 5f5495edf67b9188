// Stand-in for AjaxControlToolkit's FilteredTextBoxExtender (not served here). The real one adds
// browser script that drops keystrokes outside the filter; this one keeps the markup's settings
// and renders nothing, so the page's server side runs as with the real control.
using System;
using System.Web.UI;

namespace AjaxControlToolkit {
  [Flags]
  public enum FilterTypes { Custom = 1, Numbers = 2, UppercaseLetters = 4, LowercaseLetters = 8 }

  public class FilteredTextBoxExtender : Control {
    public string TargetControlID { get; set; }
    public FilterTypes FilterType { get; set; }
    public string ValidChars { get; set; }

    protected override void Render(HtmlTextWriter writer) {
    }
  }
}
