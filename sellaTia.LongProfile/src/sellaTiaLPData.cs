using System;
using System.Windows.Forms;

namespace sellaTia.LongProfile
{
    /// <summary>
    /// Dock with a property grid over a sellaTiaPropertyBag: the profile's settings (MySettings) or
    /// the data of the node or link picked on the canvas (MyPropertyBag). An edit goes back to the
    /// bag's EditedObject, and then the matching event tells the profile to redraw.
    /// </summary>
    public class sellaTiaLPData : WeifenLuo.WinFormsUI.Docking.DockContent
    {
        private PropertyGrid propGrid;
        private cSettingsOfLP m_Settings;

        internal event EventType_Info OnEvent_SettingValueChanged;
        internal event EventType_Empty OnEvent_PropertyValueChanged;

        public sellaTiaLPData()
        {
            this.propGrid = new PropertyGrid();
            this.propGrid.Dock = DockStyle.Fill;
            this.propGrid.PropertySort = PropertySort.Categorized;
            this.propGrid.ToolbarVisible = false;
            this.propGrid.PropertyValueChanged += new PropertyValueChangedEventHandler(this.propGrid_PropertyValueChanged);
            this.ClientSize = new System.Drawing.Size(300, 500);
            this.Controls.Add(this.propGrid);
        }

        internal cSettingsOfLP MySettings
        {
            get { return this.m_Settings; }
            set
            {
                this.m_Settings = value;
                sellaTiaPropertyBag pb = null;
                this.m_Settings.FillPropertyBag(ref pb);
                this.MyPropertyBag = pb;
            }
        }

        internal sellaTiaPropertyBag MyPropertyBag
        {
            get { return (sellaTiaPropertyBag)this.propGrid.SelectedObject; }
            set { this.propGrid.SelectedObject = value; }
        }

        private void propGrid_PropertyValueChanged(object s, PropertyValueChangedEventArgs e)
        {
            object edited = this.MyPropertyBag.EditedObject;
            if (edited is cSettingsOfLP)
            {
                ((cSettingsOfLP)edited).UpdateProperty(e);
                if (this.OnEvent_SettingValueChanged != null)
                {
                    this.OnEvent_SettingValueChanged(e.ChangedItem.PropertyDescriptor.Name);
                }
                return;
            }
            if (edited is cNode)
            {
                ((cNode)edited).UpdateProperty(e);
            }
            else if (edited is cLink)
            {
                ((cLink)edited).UpdateProperty(e);
            }
            if (this.OnEvent_PropertyValueChanged != null)
            {
                this.OnEvent_PropertyValueChanged();
            }
        }
    }
}
