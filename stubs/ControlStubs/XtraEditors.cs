// Stands in for DevExpress.XtraEditors, DevExpress.LookAndFeel and DevExpress.XtraWaitForm, which are
// commercial and not served: WinForms controls with the members the program sets and reads
// (CheckedComboBoxEdit = a drop-down list with check boxes, DateEdit = a date picker, SimpleButton,
// LabelControl, ProgressPanel).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.LookAndFeel
{
    public enum LookAndFeelStyle { Flat, UltraFlat, Style3D, Office2003, Skin }

    public class UserLookAndFeel
    {
        public string SkinName { get; set; } = "";
        public LookAndFeelStyle Style { get; set; } = LookAndFeelStyle.Skin;
        public bool UseDefaultLookAndFeel { get; set; } = true;
    }
}

namespace DevExpress.XtraEditors.Controls
{
    public enum ButtonPredefines { Glyph, Combo, DropDown, Ellipsis, Close, OK, Delete, Search, Clear, Plus, Minus, Left, Right, Up, Down }

    public class EditorButton
    {
        public EditorButton() { }
        public EditorButton(ButtonPredefines kind) { Kind = kind; }
        public ButtonPredefines Kind { get; set; }
    }

    public class EditorButtonCollection : List<EditorButton> { }

    public class CheckedListBoxItem
    {
        public CheckedListBoxItem(object value, string description = null, CheckState checkState = CheckState.Unchecked)
        { Value = value; Description = description; CheckState = checkState; }
        public object Value { get; set; }
        public string Description { get; set; }
        public CheckState CheckState { get; set; }
        public override string ToString() => Description ?? Convert.ToString(Value);
    }

    public class CheckedListBoxItemCollection : Collection<CheckedListBoxItem>
    {
        public new void Add(CheckedListBoxItem item) => base.Add(item);
        public CheckedListBoxItem Add(object value) => Add(value, null, false);
        public CheckedListBoxItem Add(object value, bool isChecked) => Add(value, null, isChecked);
        public CheckedListBoxItem Add(object value, string description) => Add(value, description, false);
        public CheckedListBoxItem Add(object value, string description, bool isChecked)
        {
            var item = new CheckedListBoxItem(value, description, isChecked ? CheckState.Checked : CheckState.Unchecked);
            base.Add(item);
            return item;
        }
        public void AddRange(object[] values) { foreach (var v in values) base.Add(v as CheckedListBoxItem ?? new CheckedListBoxItem(v)); }
        public List<object> GetCheckedValues() => this.Where(i => i.CheckState == CheckState.Checked).Select(i => i.Value).ToList();
    }
}

namespace DevExpress.XtraEditors.Repository
{
    public class RepositoryItem : ISupportInitialize
    {
        public EditorButtonCollection Buttons { get; } = new EditorButtonCollection();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class RepositoryItemDateEdit : RepositoryItem
    {
        public RepositoryItem CalendarTimeProperties { get; } = new RepositoryItem();
    }

    public class RepositoryItemCheckedComboBoxEdit : RepositoryItem
    {
        object dataSource;
        string valueMember = "", displayMember = "";
        internal event EventHandler ItemsReloaded;

        public CheckedListBoxItemCollection Items { get; } = new CheckedListBoxItemCollection();
        public CheckedListBoxItemCollection GetItems() => Items;
        public char SeparatorChar { get; set; } = ',';

        // A bound list fills Items: ValueMember gives each item's value, DisplayMember its text.
        public object DataSource { get => dataSource; set { dataSource = value; Reload(); } }
        public string ValueMember { get => valueMember; set { valueMember = value ?? ""; Reload(); } }
        public string DisplayMember { get => displayMember; set { displayMember = value ?? ""; Reload(); } }

        void Reload()
        {
            if (dataSource == null) return;
            Items.Clear();
            var list = ListBindingHelper.GetList(dataSource) as IEnumerable;
            var props = ListBindingHelper.GetListItemProperties(dataSource);
            PropertyDescriptor vp = valueMember == "" ? null : props.Find(valueMember, true), dp = displayMember == "" ? null : props.Find(displayMember, true);
            foreach (var o in list ?? new object[0])
                Items.Add(vp != null ? vp.GetValue(o) : o, dp != null ? Convert.ToString(dp.GetValue(o)) : null);
            ItemsReloaded?.Invoke(this, EventArgs.Empty);
        }
    }
}

namespace DevExpress.Utils
{
    // Font and colours from Appearance go to the control they belong to.
    internal static class AppearanceLink
    {
        public static AppearanceObject For(Control c)
        {
            var a = new AppearanceObject();
            a.Changed += (s, e) =>
            {
                if (a.Font != null) c.Font = a.Font;
                if (!a.ForeColor.IsEmpty) c.ForeColor = a.ForeColor;
                if (!a.BackColor.IsEmpty) c.BackColor = a.BackColor;
            };
            return a;
        }
    }
}

namespace DevExpress.XtraEditors
{
    // A read-only text showing the checked items, with a button that drops down the list of check boxes.
    public class CheckedComboBoxEdit : UserControl
    {
        readonly TextBox text = new TextBox { ReadOnly = true, BackColor = SystemColors.Window, Dock = DockStyle.Fill };
        readonly Panel arrow = new Panel { Dock = DockStyle.Right, Width = 18 };
        readonly CheckedListBox list = new CheckedListBox { CheckOnClick = true, BorderStyle = BorderStyle.FixedSingle, IntegralHeight = false };
        readonly Form popup = new Form { FormBorderStyle = FormBorderStyle.None, ShowInTaskbar = false, StartPosition = FormStartPosition.Manual, TopMost = true };

        public event EventHandler EditValueChanged;

        public CheckedComboBoxEdit()
        {
            Height = 20;
            Controls.Add(text);
            Controls.Add(arrow);
            list.Dock = DockStyle.Fill;
            popup.Controls.Add(list);
            popup.Deactivate += (s, e) => popup.Hide();
            arrow.Paint += (s, e) => ControlPaint.DrawComboButton(e.Graphics, arrow.ClientRectangle, ButtonState.Normal);
            arrow.Click += (s, e) => ShowPopup();
            text.Click += (s, e) => ShowPopup();
            list.ItemCheck += (s, e) =>
            {
                ((CheckedListBoxItem)list.Items[e.Index]).CheckState = e.NewValue;
                ShowChecked();
                EditValueChanged?.Invoke(this, EventArgs.Empty);
            };
            Properties.ItemsReloaded += (s, e) => ShowChecked();
        }

        public RepositoryItemCheckedComboBoxEdit Properties { get; } = new RepositoryItemCheckedComboBoxEdit();

        // The checked values joined by the separator, e.g. "A, B"; setting it checks those values.
        public object EditValue
        {
            get => string.Join(Properties.SeparatorChar + " ", Properties.Items.GetCheckedValues());
            set
            {
                var wanted = Convert.ToString(value).Split(Properties.SeparatorChar).Select(v => v.Trim()).ToList();
                foreach (var i in Properties.Items) i.CheckState = wanted.Contains(Convert.ToString(i.Value)) ? CheckState.Checked : CheckState.Unchecked;
                ShowChecked();
                EditValueChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        public override string Text { get => text.Text; set => text.Text = value; }

        public void ShowPopup()
        {
            list.Items.Clear();
            foreach (var i in Properties.Items) list.Items.Add(i, i.CheckState == CheckState.Checked);
            popup.Bounds = new Rectangle(PointToScreen(new Point(0, Height)), new Size(Math.Max(Width, 120), Math.Min(Math.Max(list.ItemHeight * Properties.Items.Count + 6, 20), 300)));
            popup.Show(FindForm());
        }

        void ShowChecked() =>
            text.Text = string.Join(Properties.SeparatorChar + " ", Properties.Items.Where(i => i.CheckState == CheckState.Checked));
    }

    public class DateEdit : DateTimePicker
    {
        public DateEdit() { Format = DateTimePickerFormat.Short; }
        public RepositoryItemDateEdit Properties { get; } = new RepositoryItemDateEdit();
        public DateTime DateTime { get => Value; set => Value = value; }
        public object EditValue { get => Value; set { if (value is DateTime d) Value = d; } }
    }

    public class SimpleButtonImageOptions
    {
        readonly Button button;
        internal SimpleButtonImageOptions(Button button) { this.button = button; }
        public Image Image { get => button.Image; set => button.Image = value; }
    }

    public class SimpleButton : Button
    {
        public SimpleButton() { Appearance = AppearanceLink.For(this); ImageOptions = new SimpleButtonImageOptions(this); }
        public AppearanceObject Appearance { get; }
        public SimpleButtonImageOptions ImageOptions { get; }
    }

    public class LabelControl : Label
    {
        public LabelControl() { AutoSize = true; Appearance = AppearanceLink.For(this); }
        public AppearanceObject Appearance { get; }
    }
}

namespace DevExpress.XtraWaitForm
{
    // A caption, a description and a running bar, shown while a long job works.
    public class ProgressPanel : UserControl
    {
        readonly Label caption = new Label { Dock = DockStyle.Top, Height = 18, Font = new Font(SystemFonts.DefaultFont, FontStyle.Bold), Text = "Please Wait" };
        readonly Label description = new Label { Dock = DockStyle.Top, Height = 18, Text = "Loading ..." };
        readonly ProgressBar bar = new ProgressBar { Dock = DockStyle.Top, Height = 12, Style = ProgressBarStyle.Marquee };

        public ProgressPanel()
        {
            Size = new Size(246, 66);
            Controls.Add(bar);
            Controls.Add(description);
            Controls.Add(caption);
            Appearance = AppearanceLink.For(this);
        }

        public AppearanceObject Appearance { get; }
        public string Caption { get => caption.Text; set => caption.Text = value; }
        public string Description { get => description.Text; set => description.Text = value; }
    }
}
