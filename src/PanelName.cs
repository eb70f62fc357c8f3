/*
 * Names of the panels that MainForm.ShowPanel brings to the front.
 */
namespace DaldeTro
{
    public enum PanelName
    {
        Main,
        SetDate,
        Repeat,
        Categories,
        Alarm,
        Note,
        Options,
        Contacts,
        DialogSend,
        NumberSIP
    }

    /// <summary>
    /// Raised by the touch lists when a row is picked; sender carries the picked value.
    /// </summary>
    public delegate void PickerEventHandler(object sender);
}
