/*
 * Adapts the MinimumPEPro editor to PanelItem for the import steps: the panel is filled with the
 * editor and takes its size, and CurrentType, DataLoad and DataSave are passed straight through,
 * with each item cast to ISubject.
 */
using System;
using System.Windows.Forms;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.UI
{
    /// <summary>
    /// Панель правки контрагента на шаге разбора строк: минимальный редактор MinimumPEPro.
    /// </summary>
    public class MinimumPEProPanel : PanelItem
    {
        private MinimumPEPro minimumPEPro;

        public MinimumPEProPanel()
        {
            minimumPEPro = new MinimumPEPro();
            minimumPEPro.Dock = DockStyle.Fill;
            // The panel takes the editor's size as it was created, so the editor, docked to fill,
            // starts at that size.
            Size = minimumPEPro.Size;
            Controls.Add(minimumPEPro);
        }

        public override Type CurrentType
        {
            get { return minimumPEPro.CurrentType; }
        }

        public override void DataLoad(IEconomicItem item)
        {
            // The cast throws InvalidCastException if the item is not an ISubject.
            minimumPEPro.DataLoad((ISubject)item);
        }

        public override void DataSave(IEconomicItem item)
        {
            minimumPEPro.DataSave((ISubject)item);
        }
    }
}
