/*
 * Builds the grid layout for a schedule of connect and disconnect times: a row number, an enabled
 * checkbox, four time drop-downs and a status text column, added in this order so column indexes
 * follow it. The time drop-downs are bound by DataPropertyName to members of the bound data and
 * filled with zero-padded strings from CreateNumRange. Calling CreateView again on the same grid
 * appends a second set of columns.
 */
using System.Collections.Generic;
using System.Windows.Forms;

namespace ConnectionManager
{
    /// <summary>
    /// DataGridViewにRuleデータを表示するためのビルダークラス
    /// </summary>
    class ViewBuilder
    {
        /// <summary>
        /// DataGridViewを作成、表示設定する
        /// </summary>
        /// <param name="dataGridView"></param>
        public void CreateView(DataGridView dataGridView)
        {

            // 各列を作成
            dataGridView.Columns.Add(this.CreateNumberColumn());
            dataGridView.Columns.Add(this.CreateCheckBoxColumn());
            dataGridView.Columns.Add(this.CreateConHourColumn());
            dataGridView.Columns.Add(this.CreateConMinColumn());
            dataGridView.Columns.Add(this.CreateDisConHourColumn());
            dataGridView.Columns.Add(this.CreateDisConMinColumn());
            dataGridView.Columns.Add(this.CreateStatusColumn());

            // テーブルの幅を設定 
            dataGridView.Width = 504;
            dataGridView.Height = 85 ;
        }
        private DataGridViewTextBoxColumn CreateNumberColumn()
        {
            DataGridViewTextBoxColumn column;
            column = new DataGridViewTextBoxColumn();

            // No DataPropertyName is set, so this column is not bound to a member of the data
            // source.
            column.HeaderText = "番号";
            column.Width = 40;
            // Sorting is turned off so clicking the header leaves the row order as it is.
            column.SortMode = DataGridViewColumnSortMode.NotSortable;
            return column;
        }
        private DataGridViewCheckBoxColumn CreateCheckBoxColumn()
        {
            DataGridViewCheckBoxColumn column;
            column = new DataGridViewCheckBoxColumn();

            column.HeaderText = "有効";
            column.Width = 40;
            column.FlatStyle = FlatStyle.Standard;
            
            // The template is replaced first so that the Beige back colour applies to each new
            // cell in this column.
            column.CellTemplate = new DataGridViewCheckBoxCell();
            column.CellTemplate.Style.BackColor = System.Drawing.Color.Beige;

            return column;
        }
        private DataGridViewComboBoxColumn CreateConHourColumn()
        {
            DataGridViewComboBoxColumn column;
            column = new DataGridViewComboBoxColumn();

            // Binds to conHour; a bound value must match one of the Items strings, such as "07",
            // or the grid raises DataError.
            column.DataPropertyName = "conHour";
            column.HeaderText = "接続(時)";
            column.DropDownWidth = 50;
            column.Width = 55;
            // 100 exceeds the 24 hour entries, so the whole list shows without scrolling.
            column.MaxDropDownItems = 100;
            column.FlatStyle = FlatStyle.Flat;
            column.Items.AddRange(this.CreateNumRange(0, 23, 1));

            return column;
        }
        private DataGridViewComboBoxColumn CreateConMinColumn()
        {
            DataGridViewComboBoxColumn column;
            column = new DataGridViewComboBoxColumn();

            column.DataPropertyName = "conMin";
            column.HeaderText = "接続(分)";
            column.DropDownWidth = 50;
            column.Width = 55;
            column.MaxDropDownItems = 100;
            column.FlatStyle = FlatStyle.Flat;
            // Minutes run 0 to 59, giving 60 entries from "00" to "59".
            column.Items.AddRange(this.CreateNumRange(0, 59, 1));

            return column;
        }
        private DataGridViewComboBoxColumn CreateDisConHourColumn()
        {
            DataGridViewComboBoxColumn column;
            column = new DataGridViewComboBoxColumn();

            // Same settings as the connect hour column, but bound to disConHour.
            column.DataPropertyName = "disConHour";
            column.HeaderText = "切断(時)";
            column.DropDownWidth = 50;
            column.Width = 55;
            column.MaxDropDownItems = 100;
            column.FlatStyle = FlatStyle.Flat;
            column.Items.AddRange(this.CreateNumRange(0, 23, 1));

            return column;
        }
        private DataGridViewComboBoxColumn CreateDisConMinColumn()
        {
            DataGridViewComboBoxColumn column;
            column = new DataGridViewComboBoxColumn();

            column.DataPropertyName = "disConMin";
            column.HeaderText = "切断(分)";
            column.DropDownWidth = 50;
            column.Width = 55;
            column.MaxDropDownItems = 100;
            column.FlatStyle = FlatStyle.Flat;
            column.Items.AddRange(this.CreateNumRange(0, 59, 1));

            return column;
        }
        private DataGridViewTextBoxColumn CreateStatusColumn()
        {
            DataGridViewTextBoxColumn column;
            column = new DataGridViewTextBoxColumn();

            column.HeaderText = "状態";
            // The widest column at 200, with no DataPropertyName, so its text is not read from
            // bound data.
            column.Width = 200;
            return column;
        }

        /// <summary>
        /// Counts the values from 'from' to 'to' in steps of inc; for example (0, 23, 1) gives (23
        /// - 0) / 1 + 1 = 24 entries. Integer division drops a partial last step, so (0, 10, 3)
        /// yields 0, 3, 6, 9. An inc of zero throws DivideByZeroException.
        /// </summary>
        private string[] CreateNumRange(int from, int to, int inc)
        {
            int size = (to - from) / inc + 1;
            string[] numArray = new string[size];
            for (int i = 0; i < size; i++)
            {
                // "{0:00}" pads the number to two digits, so 5 comes out as "05".
                numArray[i] = string.Format("{0:00}", from + i * inc);
            }
            return numArray;
        }
    }
}
