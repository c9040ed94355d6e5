// Stand-in for the Vault client framework dialogs (Autodesk.DataManagement.Client.Framework.Forms and
// .Vault.Forms with their Settings and Results): the error box, the sign-in, which answers with the log-in
// the run configured (StandInVault.SetLogin), and a plain picker window listing the vault's entities.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections;
using Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities;
using Autodesk.DataManagement.Client.Framework.Vault.Forms.Results;
using Autodesk.DataManagement.Client.Framework.Vault.Forms.Settings;
using VaultStandIn;

namespace Autodesk.DataManagement.Client.Framework.Forms
{
    public static class Library
    {
        public static void ShowError(Exception exception, string caption) =>
            MessageBox.Show(exception.Message, caption, MessageBoxButtons.OK, MessageBoxIcon.Error);
    }
}

namespace Autodesk.DataManagement.Client.Framework.Vault.Forms.Settings
{
    public class LoginSettings
    {
        public enum AutoLoginModeValues { InteractiveLogin, RestoreAndExecute, SilentRestore }
        /// <summary>
        /// Login never reads this mode. It answers the run's configured log-in without showing a
        /// dialog, whereas the framework's InteractiveLogin mode shows its log-in dialog.
        /// </summary>
        public AutoLoginModeValues AutoLoginMode { get; set; }
    }

    public class SelectEntitySettings
    {
        /// <summary>
        /// SelectEntity never reads PersistenceKey, so the picker keeps no settings between calls,
        /// unlike the framework dialog, which stores its settings under this key.
        /// </summary>
        public string PersistenceKey { get; set; }
        public bool MultipleSelect { get; set; }
        public List<string> ActionableEntityClassIds { get; } = new List<string>();
    }
}

namespace Autodesk.DataManagement.Client.Framework.Vault.Forms.Results
{
    public class SelectEntityResults
    {
        internal SelectEntityResults(IEnumerable<IEntity> selected) { SelectedEntities = selected.ToList(); }
        public IEnumerable<IEntity> SelectedEntities { get; }
    }
}

namespace Autodesk.DataManagement.Client.Framework.Vault.Forms
{
    public static class Library
    {
        /// <summary>The connection of the run's configured log-in, or Nothing when none is set.</summary>
        public static Connection Login(LoginSettings settings) => StandInVault.LoginConnection();

        /// <summary>A window named "SelectEntity" with a list box "Entities" and OK/Cancel; Nothing when cancelled.</summary>
        public static SelectEntityResults SelectEntity(Connection connection, SelectEntitySettings settings)
        {
            var v = StandInVault.Of(connection);
            var ws = connection.WebServiceManager;
            var entries = new List<KeyValuePair<string, IEntity>>();
            foreach (var cls in settings.ActionableEntityClassIds.Select(c => c.ToUpperInvariant()).Distinct())
            {
                if (cls == "FILE")
                    foreach (var f in v.LatestFiles().Where(f => !f.Hidden).OrderBy(f => f.Id))
                        entries.Add(new KeyValuePair<string, IEntity>(v.FolderPath(v.FolderById(f.FolderId)) + "/" + f.Name, new FileIteration(connection, v.ToFile(f))));
                if (cls == "FLDR")
                    foreach (var f in v.Folders.Values.OrderBy(f => f.Id))
                        entries.Add(new KeyValuePair<string, IEntity>(v.FolderPath(f), new Currency.Entities.Folder(connection, v.ToFolder(f))));
                if (cls == "ITEM")
                    foreach (var id in v.Items.Values.Where(i => i.Committed).Select(i => i.MasterId).Distinct().Select(v.MaxCommitted))
                        entries.Add(new KeyValuePair<string, IEntity>(v.Items[id].Num, new ItemRevision(connection, v.ToItem(v.Items[id]))));
                if (cls == "CO")
                    foreach (var c in v.ChangeOrders.Values)
                        entries.Add(new KeyValuePair<string, IEntity>(c.Num, new Currency.Entities.ChangeOrder(connection, v.ToCo(c))));
                if (cls == "CUSTENT")
                    foreach (var c in v.CustEnts.Values)
                        entries.Add(new KeyValuePair<string, IEntity>(c.Name, new CustomObject(connection, v.ToCust(c))));
            }

            using (var form = new Form { Name = "SelectEntity", Text = "Select", Width = 420, Height = 360, StartPosition = FormStartPosition.CenterScreen })
            {
                var list = new ListBox { Name = "Entities", Dock = DockStyle.Fill, SelectionMode = settings.MultipleSelect ? SelectionMode.MultiExtended : SelectionMode.One };
                list.Items.AddRange(entries.Select(e => (object)e.Key).ToArray());
                var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
                var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Dock = DockStyle.Bottom };
                form.Controls.Add(list); form.Controls.Add(ok); form.Controls.Add(cancel);
                form.AcceptButton = ok; form.CancelButton = cancel;
                if (form.ShowDialog() != DialogResult.OK) return null;
                return new SelectEntityResults(list.SelectedIndices.Cast<int>().Select(i => entries[i].Value));
            }
        }
    }
}
