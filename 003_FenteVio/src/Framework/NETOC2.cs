/*
 * Mounts a control in a panel, docked (fill by default) and raised above its siblings, or removes
 * the panel's child that carries the control's Name.
 */
using System;
using System.Windows.Forms;

namespace FenteVio.Framework
{
    public class NETOC2
    {
        public class USERCONTROLFP
        {
            public static void AddUserControl(Control UserControl, Panel ParentPanel, Boolean Add, DockStyle Dock = DockStyle.Fill)
            {

                if (Add == true)
                {
                    ParentPanel.Controls.Add(UserControl);
                    UserControl.Dock = Dock;
                    UserControl.BringToFront();
                }
                else
                    ParentPanel.Controls.RemoveByKey(UserControl.Name);
            }
        }
    }
}
