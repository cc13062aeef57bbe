// Stands in for DevExpress.XtraEditors, DevExpress.LookAndFeel and DevExpress.XtraWaitForm, which are
// commercial and not served: WinForms controls with the members the program sets and reads
// (CheckedComboBoxEdit = a drop-down list with check boxes, DateEdit = a date picker, SimpleButton,
// LabelControl, ProgressPanel).
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.LookAndFeel
{
    public enum LookAndFeelStyle { Flat, Skin }

    /// <summary>
    /// SkinName and Style are stored only, and nothing here applies them, while DevExpress paints
    /// its editors with the named skin and style.
    /// </summary>
    public class UserLookAndFeel
    {
        public string SkinName { get; set; } = "";
        public LookAndFeelStyle Style { get; set; } = LookAndFeelStyle.Skin;
    }
}

namespace DevExpress.XtraEditors.Controls
{
    public enum ButtonPredefines { Combo }

    public class EditorButton
    {
        public EditorButton(ButtonPredefines kind) { Kind = kind; }
        public ButtonPredefines Kind { get; }
    }

    public class EditorButtonCollection : List<EditorButton> { }

    public class CheckedListBoxItem
    {
        internal CheckedListBoxItem(object value) { Value = value; }
        public object Value { get; }
        public CheckState CheckState { get; set; }
        public override string ToString() => Convert.ToString(Value);
    }

    public class CheckedListBoxItemCollection : Collection<CheckedListBoxItem>
    {
        public CheckedListBoxItem Add(object value)
        {
            var item = new CheckedListBoxItem(value);
            base.Add(item);
            return item;
        }
        public List<object> GetCheckedValues() => this.Where(i => i.CheckState == CheckState.Checked).Select(i => i.Value).ToList();
    }
}

namespace DevExpress.XtraEditors.Repository
{
    public class RepositoryItemCheckedComboBoxEdit : ISupportInitialize
    {
        /// <summary>
        /// Nothing in CheckedComboBoxEdit reads Buttons: its drop-down arrow is always drawn,
        /// unlike DevExpress, where this collection decides which buttons the editor shows.
        /// </summary>
        public EditorButtonCollection Buttons { get; } = new EditorButtonCollection();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public CheckedListBoxItemCollection Items { get; } = new CheckedListBoxItemCollection();
        public CheckedListBoxItemCollection GetItems() => Items;
        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace DevExpress.XtraEditors
{
    // A read-only text showing the checked items, with a button that drops down the list of check boxes.
    public class CheckedComboBoxEdit : UserControl
    {
        readonly TextBox text = new TextBox { ReadOnly = true, BackColor = SystemColors.Window, Dock = DockStyle.Fill };
        readonly Panel arrow = new Panel { Dock = DockStyle.Right, Width = 18 };
        readonly CheckedListBox list = new CheckedListBox { CheckOnClick = true, BorderStyle = BorderStyle.FixedSingle, IntegralHeight = false, Dock = DockStyle.Fill };
        readonly Form popup = new Form { FormBorderStyle = FormBorderStyle.None, ShowInTaskbar = false, StartPosition = FormStartPosition.Manual, TopMost = true };

        public CheckedComboBoxEdit()
        {
            Height = 20;
            Controls.Add(text);
            Controls.Add(arrow);
            popup.Controls.Add(list);
            popup.Deactivate += (s, e) => popup.Hide();
            arrow.Paint += (s, e) => ControlPaint.DrawComboButton(e.Graphics, arrow.ClientRectangle, ButtonState.Normal);
            arrow.Click += (s, e) => ShowPopup();
            text.Click += (s, e) => ShowPopup();
            list.ItemCheck += (s, e) =>
            {
                ((CheckedListBoxItem)list.Items[e.Index]).CheckState = e.NewValue;
                text.Text = string.Join(", ", Properties.Items.Where(i => i.CheckState == CheckState.Checked));
            };
        }

        public RepositoryItemCheckedComboBoxEdit Properties { get; } = new RepositoryItemCheckedComboBoxEdit();

        void ShowPopup()
        {
            list.Items.Clear();
            foreach (var i in Properties.Items) list.Items.Add(i, i.CheckState == CheckState.Checked);
            popup.Bounds = new Rectangle(PointToScreen(new Point(0, Height)),
                new Size(Math.Max(Width, 120), Math.Min(Math.Max(list.ItemHeight * Properties.Items.Count + 6, 20), 300)));
            popup.Show(FindForm());
        }
    }

    public class DateEdit : DateTimePicker
    {
        public DateEdit() { Format = DateTimePickerFormat.Short; }
        public DateTime DateTime { get => Value; set => Value = value; }
    }

    public class SimpleButton : Button { }

    public class LabelControl : Label
    {
        public LabelControl() { AutoSize = true; }
    }
}

namespace DevExpress.XtraWaitForm
{
    // A caption, a description and a running bar, shown while a long job works.
    public class ProgressPanel : UserControl
    {
        readonly Label caption = new Label { Dock = DockStyle.Top, Height = 18, Font = new Font(SystemFonts.DefaultFont, FontStyle.Bold) };
        readonly Label description = new Label { Dock = DockStyle.Top, Height = 18 };

        public ProgressPanel()
        {
            Size = new Size(246, 66);
            Controls.Add(new ProgressBar { Dock = DockStyle.Top, Height = 12, Style = ProgressBarStyle.Marquee });
            Controls.Add(description);
            Controls.Add(caption);
        }

        public string Caption { get => caption.Text; set => caption.Text = value; }
        public string Description { get => description.Text; set => description.Text = value; }
    }
}
