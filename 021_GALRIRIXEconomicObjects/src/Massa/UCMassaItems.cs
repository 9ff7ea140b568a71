/*
 * Editor panels for the money, VAT and receivable estate items. The abstract base lays out
 * labelled rows from top to bottom, with number and name first. Each subclass constructor then
 * adds its own rows and calls AddNotes, which creates the note box that the base DataLoad and
 * DataSave read and write. Loading and saving run the base part first, then the subclass part, and
 * each part returns quietly when the item is not of its interface. Pick rows call virtual getters
 * that return null here, so a host subclass must override them before the button does anything.
 */
using System;
using System.Windows.Forms;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Massa
{
    /// <summary>
    /// Editor panel built of labelled text boxes, one row per field, with the note at the bottom;
    /// number and name come first for every kind of estate item.
    /// </summary>
    public abstract class UCMassaFields : PanelItem
    {
        protected TextBox txtNumber;
        protected TextBox txtName;
        protected TextBox txtNotes;
        /// <summary>
        /// The y position of the next row; every AddRow adds 26 to it. For UCMassaCash the rows
        /// fall at 8 (number), 34 (name), 60 (amount), 86 (bank) and 112 (note).
        /// </summary>
        private int _top = 8;

        protected UCMassaFields()
        {
            txtNumber = AddRow("Номер:");
            txtName = AddRow("Наименование:");
        }

        /// <summary>
        /// A row whose "..." button calls pick; a host's subclass overrides the picker.
        /// </summary>
        protected TextBox AddPickRow(string title, EventHandler pick)
        {
            TextBox box = AddRow(title);
            // Narrows the box from 300 to 270, so the 26-wide button at Right+4 (160+270+4=434)
            // ends at 460, where the full box would have ended.
            box.Width -= 30;
            Button button = new Button() { Text = "...", Left = box.Right + 4, Top = box.Top, Width = 26, Height = box.Height };
            button.Click += pick;
            Controls.Add(button);
            return box;
        }

        protected TextBox AddRow(string title)
        {
            // The label sits 3 pixels below the row top so its text lines up with the text box
            // beside it.
            Controls.Add(new Label() { Text = title, Left = 8, Top = _top + 3, Width = 150 });
            TextBox box = new TextBox() { Left = 160, Top = _top, Width = 300, Anchor = AnchorStyles.Left | AnchorStyles.Top | AnchorStyles.Right };
            Controls.Add(box);
            _top += 26;
            return box;
        }

        protected void AddNotes()
        {
            // txtNotes exists only after this call. Every subclass must call it in its
            // constructor, because DataLoad and DataSave use the box without checking it.
            txtNotes = AddRow("Примечание:");
            txtNotes.Multiline = true;
            // The box is 60 high, but _top still advances by only 26. Controls placed after the
            // note must be positioned from txtNotes.Bottom, as UCMassaDeptorsDebt does, not with
            // AddRow.
            txtNotes.Height = 60;
        }

        public override void DataLoad(IEconomicItem item)
        {
            IMassa massa = item as IMassa;
            // Items that are not estate items leave every field untouched.
            if (massa == null) return;
            txtNumber.Text = GetText(massa.Number);
            txtName.Text = GetText(massa.Name);
            txtNotes.Text = GetText(massa.Note);
        }

        public override void DataSave(IEconomicItem item)
        {
            IMassa massa = item as IMassa;
            if (massa == null) return;
            massa.Number = ParseInt(txtNumber.Text);
            massa.Name = txtName.Text;
            massa.Note = txtNotes.Text;
        }
    }

    /// <summary>
    /// Editor panel for money of the estate (IMassaCash).
    /// </summary>
    public class UCMassaCash : UCMassaFields
    {
        private TextBox txtAmount;
        private TextBox txtBank;
        /// <summary>
        /// Keeps the bank object between load and save, since the read-only box shows only its
        /// text. If nothing is picked, DataSave writes back the same object that was loaded.
        /// </summary>
        private object _bank;

        public override Type CurrentType { get { return typeof(MassaCash); } }

        public UCMassaCash()
        {
            txtAmount = AddRow("Сумма:");
            txtBank = AddPickRow("Банк:", delegate
            {
                UIParameter bank = GetBank();
                if (bank == null) return;
                _bank = bank;
                txtBank.Text = bank.Name;
            });
            // Read-only so the displayed text can change only through the picker and stays in step
            // with _bank.
            txtBank.ReadOnly = true;
            AddNotes();
        }

        /// <summary>
        /// Picks the bank of the cash; null leaves the current one. Without a host there is nothing to pick from.
        /// </summary>
        protected virtual UIParameter GetBank()
        {
            return null;
        }

        public override void DataLoad(IEconomicItem item)
        {
            base.DataLoad(item);
            if (!(item is IMassaCash)) return;
            txtAmount.Text = GetText(((IMassaCash)item).Amount);
            _bank = ((IMassaCash)item).Bank;
            txtBank.Text = GetText(_bank);
        }

        public override void DataSave(IEconomicItem item)
        {
            base.DataSave(item);
            // The base already saved number, name and note, so a non-cash item gets only those.
            if (!(item is IMassaCash)) return;
            ((IMassaCash)item).Amount = ParseDouble(txtAmount.Text);
            ((IMassaCash)item).Bank = _bank;
        }
    }

    /// <summary>
    /// Editor panel for VAT of the estate (IMassaNDS).
    /// </summary>
    public class UCMassaNDS : UCMassaFields
    {
        private TextBox txtAmount;

        public override Type CurrentType { get { return typeof(MassaNDS); } }

        public UCMassaNDS()
        {
            txtAmount = AddRow("Сумма:");
            AddNotes();
        }

        public override void DataLoad(IEconomicItem item)
        {
            base.DataLoad(item);
            if (item is IMassaNDS) txtAmount.Text = GetText(((IMassaNDS)item).Amount);
        }

        public override void DataSave(IEconomicItem item)
        {
            base.DataSave(item);
            if (item is IMassaNDS) ((IMassaNDS)item).Amount = ParseDouble(txtAmount.Text);
        }
    }

    /// <summary>
    /// Editor panel for a receivable of the estate (IMassaDeptorsDebt).
    /// </summary>
    public class UCMassaDeptorsDebt : UCMassaFields
    {
        private TextBox txtDebitor;
        private TextBox txtDebitorAddress;
        private TextBox txtINN;
        private TextBox txtAmount;
        private TextBox txtDate;
        private TextBox txtAssessedValue;
        private CheckBox chIsExclude;

        public override Type CurrentType { get { return typeof(MassaDeptorsDebt); } }

        public UCMassaDeptorsDebt()
        {
            txtDebitor = AddPickRow("Дебитор:", delegate
            {
                UIParameterDebitor debitor = GetDebitor();
                if (debitor == null) return;
                txtDebitor.Text = debitor.Name;
                // The picker fills only the name and address boxes; INN and the other fields keep
                // whatever was typed. It can safely use txtDebitorAddress, assigned below, because
                // the handler runs only on a click after the constructor has finished.
                txtDebitorAddress.Text = debitor.Address;
            });
            txtDebitorAddress = AddRow("Адрес дебитора:");
            txtINN = AddRow("ИНН:");
            txtAmount = AddRow("Сумма:");
            txtDate = AddRow("Дата возникновения:");
            txtAssessedValue = AddRow("Оценочная стоимость:");
            AddNotes();
            // Placed from the note's bottom edge. The note row starts at 216 (nine rows at 26 from
            // 8), so its bottom is 276 and the check box lands at 282.
            chIsExclude = new CheckBox() { Text = "Исключено из конкурсной массы", Left = 160, Top = txtNotes.Bottom + 6, Width = 300 };
            Controls.Add(chIsExclude);
        }

        /// <summary>
        /// Picks the debitor (name and address); null leaves the typed ones. Without a host there is nothing to pick from.
        /// </summary>
        protected virtual UIParameterDebitor GetDebitor()
        {
            return null;
        }

        public override void DataLoad(IEconomicItem item)
        {
            base.DataLoad(item);
            IMassaDeptorsDebt debt = item as IMassaDeptorsDebt;
            if (debt == null) return;
            txtDebitor.Text = GetText(debt.Debitor);
            txtDebitorAddress.Text = GetText(debt.DebitorAddress);
            txtINN.Text = GetText(debt.INN);
            txtAmount.Text = GetText(debt.Amount);
            // A null date shows as an empty box; on save, ParseDateOrNull turns the box text back
            // into a nullable date.
            txtDate.Text = debt.Date == null ? string.Empty : GetText(debt.Date.Value);
            txtAssessedValue.Text = GetText(debt.AssessedValue);
            chIsExclude.Checked = debt.IsExclude;
        }

        public override void DataSave(IEconomicItem item)
        {
            base.DataSave(item);
            IMassaDeptorsDebt debt = item as IMassaDeptorsDebt;
            if (debt == null) return;
            debt.Debitor = txtDebitor.Text;
            debt.DebitorAddress = txtDebitorAddress.Text;
            debt.INN = txtINN.Text;
            debt.Amount = ParseDouble(txtAmount.Text);
            debt.Date = ParseDateOrNull(txtDate.Text);
            debt.AssessedValue = ParseDouble(txtAssessedValue.Text);
            debt.IsExclude = chIsExclude.Checked;
        }
    }

    /// <summary>
    /// A debitor picked for a receivable: its name and address.
    /// </summary>
    public class UIParameterDebitor : UIParameter
    {
        /// <summary>
        /// The key under which Address is kept among the parameter's values.
        /// </summary>
        public const string PARAM_ADDRESS = "address";

        public string Address
        {
            // "as string" gives null when the stored value is not a string.
            get { return this.GetValue(PARAM_ADDRESS) as string; }
            set { this.AddValue(PARAM_ADDRESS, value); }
        }

        public UIParameterDebitor(string name) : base(name)
        {
        }
    }
}
