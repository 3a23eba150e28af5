/*
 * A modal dialog that edits an ordered list of chart objects. A list box shows the items, a
 * property grid edits the selected one, and buttons add, delete and reorder them. The Value
 * collection and listBox.Items hold the same items in the same order, so every change applies to
 * both at the same index. The add combo is filled with chart types found by reflection. Confirm
 * and Cancel set DialogResult, which ends the dialog.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace iMESChart.Design
{
    public class frmChartCollectionEditor : Form
    {
        private ListBox listBox;
        private PropertyGrid pg;
        private Button btnAdd;
        private Button btnDelete;
        private Button btnConfirm;
        private Button btnCancel;
        private Button btnTop;
        private Button btnBottom;
        private ComboBox cboChart;
        private IContainer components = null;

        /// <summary>
        /// Starts empty. The list constructor fills it, and the property editor reads it back after
        /// OK.
        /// </summary>
        public ChartCollection Value { get; private set; } = new ChartCollection();
        public frmChartCollectionEditor()
        {
            InitializeComponent();
            Init_cboChart();
        }

        public frmChartCollectionEditor(object list) : this()
        {
            // Each item goes into both the list box and Value, so their indexes match from the
            // start.
            foreach(var item in list as ChartCollection)
            {
                listBox.Items.Add(item as IChart);
                Value.Add(item as IChart);
            }
        }

        
        private void Init_cboChart() { 
            // Lists every type in this assembly that implements an interface named IChart. The
            // combo holds Type objects, and Add creates an instance of the selected one.
            cboChart.Items.AddRange(
                    Assembly.GetExecutingAssembly().GetTypes().Where(a => a.GetInterface("IChart") != null).ToArray()
                );

            if (cboChart.Items.Count > 0)
                cboChart.SelectedIndex = 0;
        }

        private void listBox_SelectedValueChanged(object sender, EventArgs e)
        {
            pg.SelectedObject = listBox.SelectedItem;
        }

        private void btnAdd_Click(object sender, EventArgs e)
        {
            if (cboChart.SelectedIndex < 0)
                return;

            // The selected type must have a public parameterless constructor.
            var chart = ((cboChart.SelectedItem as Type).GetConstructor(Type.EmptyTypes).Invoke(new object[] { }) as IChart);

            Value.Add(chart);
            listBox.Items.Add(chart);
            // Selecting the new entry raises SelectedValueChanged, which shows it in the property
            // grid.
            listBox.SelectedIndex = listBox.Items.Count - 1;
        }

        private void btnConfirm_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.OK;
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
        }

        private void btnTop_Click(object sender, EventArgs e)
        {
            if (listBox.SelectedIndex <= 0)
                return;

            Move(listBox.SelectedIndex, listBox.SelectedIndex - 1);
        }

        private void btnBottom_Click(object sender, EventArgs e)
        {
            if (listBox.SelectedIndex < 0)
                return;

            // The last item cannot move further down.
            if (listBox.SelectedIndex >= listBox.Items.Count - 1)
                return;

            Move(listBox.SelectedIndex, listBox.SelectedIndex + 1);
        }

        /// <summary>
        /// Removes the item and reinserts it in both lists. For example, moving index 2 up puts the
        /// item in slot 1 and shifts the former slot-1 item to 2.
        /// </summary>
        private void Move(int oldIndex, int newIndex)
        {
            var item = Value[oldIndex];
            Value.RemoveAt(oldIndex);
            Value.Insert(newIndex, item);
            listBox.Items.RemoveAt(oldIndex);
            listBox.Items.Insert(newIndex, item);
            listBox.SelectedIndex = newIndex;
        }

        private void btnDelete_Click(object sender, EventArgs e)
        {
            if (listBox.SelectedIndex < 0)
                return;

            // Value is updated first, so SelectedIndex still points at the same slot when the list
            // box entry is removed.
            Value.RemoveAt(listBox.SelectedIndex);
            listBox.Items.RemoveAt(listBox.SelectedIndex);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.listBox = new ListBox();
            this.pg = new PropertyGrid();
            this.btnAdd = new Button();
            this.btnDelete = new Button();
            this.btnConfirm = new Button();
            this.btnCancel = new Button();
            this.btnTop = new Button();
            this.btnBottom = new Button();
            this.cboChart = new ComboBox();
            this.SuspendLayout();
            // 
            // listBox
            // 
            this.listBox.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            this.listBox.FormattingEnabled = true;
            this.listBox.ItemHeight = 12;
            this.listBox.Location = new Point(12, 12);
            this.listBox.Name = "listBox";
            this.listBox.Size = new Size(156, 220);
            this.listBox.TabIndex = 0;
            this.listBox.SelectedValueChanged += new EventHandler(this.listBox_SelectedValueChanged);
            // 
            // pg
            // 
            this.pg.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.pg.Location = new Point(220, 12);
            this.pg.Name = "pg";
            this.pg.Size = new Size(233, 257);
            this.pg.TabIndex = 1;
            // 
            // btnAdd
            // 
            this.btnAdd.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.btnAdd.Location = new Point(12, 246);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new Size(75, 23);
            this.btnAdd.TabIndex = 2;
            this.btnAdd.Text = "Add";
            this.btnAdd.UseVisualStyleBackColor = true;
            this.btnAdd.Click += new EventHandler(this.btnAdd_Click);
            // 
            // btnDelete
            // 
            this.btnDelete.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.btnDelete.Location = new Point(93, 246);
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Size = new Size(75, 23);
            this.btnDelete.TabIndex = 3;
            this.btnDelete.Text = "Delete";
            this.btnDelete.UseVisualStyleBackColor = true;
            this.btnDelete.Click += new EventHandler(this.btnDelete_Click);
            // 
            // btnConfirm
            // 
            this.btnConfirm.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.btnConfirm.Location = new Point(297, 275);
            this.btnConfirm.Name = "btnConfirm";
            this.btnConfirm.Size = new Size(75, 23);
            this.btnConfirm.TabIndex = 6;
            this.btnConfirm.Text = "Confirm";
            this.btnConfirm.UseVisualStyleBackColor = true;
            this.btnConfirm.Click += new EventHandler(this.btnConfirm_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.btnCancel.Location = new Point(378, 275);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new Size(75, 23);
            this.btnCancel.TabIndex = 7;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new EventHandler(this.btnCancel_Click);
            // 
            // btnTop
            // 
            this.btnTop.Location = new Point(174, 12);
            this.btnTop.Name = "btnTop";
            this.btnTop.Size = new Size(27, 33);
            this.btnTop.TabIndex = 8;
            this.btnTop.Text = "↑";
            this.btnTop.UseVisualStyleBackColor = true;
            this.btnTop.Click += new EventHandler(this.btnTop_Click);
            // 
            // btnBottom
            // 
            this.btnBottom.Location = new Point(174, 51);
            this.btnBottom.Name = "btnBottom";
            this.btnBottom.Size = new Size(27, 33);
            this.btnBottom.TabIndex = 10;
            this.btnBottom.Text = "↓";
            this.btnBottom.UseVisualStyleBackColor = true;
            this.btnBottom.Click += new EventHandler(this.btnBottom_Click);
            // 
            // cboChart
            // 
            this.cboChart.BackColor = SystemColors.Window;
            this.cboChart.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboChart.FormattingEnabled = true;
            this.cboChart.Location = new Point(12, 278);
            this.cboChart.Name = "cboChart";
            this.cboChart.Size = new Size(156, 20);
            this.cboChart.TabIndex = 11;
            // 
            // frmChartCollectionEditor
            // 
            this.AutoScaleDimensions = new SizeF(6F, 12F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(467, 314);
            this.Controls.Add(this.cboChart);
            this.Controls.Add(this.btnBottom);
            this.Controls.Add(this.btnTop);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnConfirm);
            this.Controls.Add(this.btnDelete);
            this.Controls.Add(this.btnAdd);
            this.Controls.Add(this.pg);
            this.Controls.Add(this.listBox);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmChartCollectionEditor";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "frmChartCollectionEditor";
            this.ResumeLayout(false);
        }
    }
}
