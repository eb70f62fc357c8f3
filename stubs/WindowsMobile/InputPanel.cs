/*
 * Stand-in for the phone's soft keyboard (Microsoft.WindowsCE.Forms.InputPanel): a component that
 * only keeps its Enabled state, as this machine has a real keyboard.
 */
using System.ComponentModel;

namespace Microsoft.WindowsCE.Forms
{
    public class InputPanel : Component
    {
        public bool Enabled { get; set; }
    }
}
