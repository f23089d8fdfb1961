// Stand-in for SMcMaster's TabOrderManager and TabSchemeProvider (tab order of a container's controls),
// written from the calls of 024 (ApplyTabOrder) and 014 (ArrayContainerControl designer).
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;

namespace SMcMaster
{
    /// <summary>Sets the TabIndex of every control under a container in the scheme asked for.</summary>
    public class TabOrderManager
    {
        public enum TabScheme
        {
            /// <summary>Row by row: top to bottom, left to right within a row.</summary>
            AcrossFirst
        }

        private readonly Control container;

        public TabOrderManager(Control container)
        {
            this.container = container;
        }

        public void SetTabOrder(TabScheme scheme)
        {
            SetTabOrder(container, scheme);
        }

        private static void SetTabOrder(Control parent, TabScheme scheme)
        {
            List<Control> children = parent.Controls.Cast<Control>().OrderBy(c => c.Top).ThenBy(c => c.Left).ToList();
            for (int i = 0; i < children.Count; i++)
            {
                children[i].TabIndex = i;
                SetTabOrder(children[i], scheme);
            }
        }
    }

    /// <summary>The designer component of 014's array editor; it sets no order of its own.</summary>
    public class TabSchemeProvider : Component
    {
    }
}
