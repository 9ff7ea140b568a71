/*
 * A fixed-size dialog shows the comment and the title of the current group, and lists the
 * available groups by Title in a drop-down that accepts no typed text. The caller shows it modally
 * and, after OK, reads NewProjectGroup, which is null when nothing is selected.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using GARTARO.Domain;

namespace GARTARO.Data.CS.UserPermission.Forms
{
    /// <summary>Chooses the project group a procedure moves into, among the groups available to the user.</summary>
    public class FormChangeManagerProcedureProjectGroup : Form
    {
        private readonly ComboBox _groups = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, DisplayMember = "Title", Left = 12, Top = 60, Width = 380 };

        public FormChangeManagerProcedureProjectGroup(User user, List<ProjectGroup> available, string currentTitle, string comment)
        {
            Text = "Изменить рабочую группу";
            Width = 420;
            Height = 160;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            Controls.Add(new Label { Text = comment, Left = 12, Top = 10, Width = 380 });
            Controls.Add(new Label { Text = "Текущая рабочая группа: " + currentTitle, Left = 12, Top = 34, Width = 380 });
            _groups.DataSource = available;
            Controls.Add(_groups);
            // Each button's DialogResult closes the modal dialog with OK or Cancel, and
            // AcceptButton and CancelButton map Enter and Escape to them.
            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Left = 236, Top = 90 };
            var cancel = new Button { Text = "Отмена", DialogResult = DialogResult.Cancel, Left = 317, Top = 90 };
            Controls.Add(ok);
            Controls.Add(cancel);
            AcceptButton = ok;
            CancelButton = cancel;
        }

        /// <summary>The group chosen.</summary>
        public ProjectGroup NewProjectGroup => _groups.SelectedItem as ProjectGroup;
    }
}
