/*
 * Declares how dynamic controls are handled (DontPersist 0, Persist 1, ThrowException 2), the
 * event delegate that carries DynamicControlEventArgs, and a contact name view mode.
 */
using System.Runtime.CompilerServices;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace LandaRen.Core.UI.Web.Controls
{
    public enum HandleDynamicControls
    {
        DontPersist,
        Persist,
        ThrowException
    }

    public delegate void DynamicControlEventHandler(object sender, DynamicControlEventArgs e);
}

namespace LandaRen.Core.UI.Web.Controls.Contact
{
    public enum NameViewMode
    {
        Controls,
        StaticText
    }
}
