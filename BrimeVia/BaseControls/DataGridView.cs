/*
 * Grid that keeps its own list of selected rows, separate from the built-in selection, and can
 * copy that list into the built-in selection or tint a row's cells.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;

namespace BrimeVia.BaseControls
{

    public class DataGridView : System.Windows.Forms.DataGridView
    {

        private List<DataGridViewRow> f_CustomSelectedRows;


        /// <summary>
        /// Hidden keeps the designer from writing the list into form code.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public List<DataGridViewRow> CustomSelectedRows
        {
            get { return f_CustomSelectedRows; }
            set { f_CustomSelectedRows = value; }
        }






        public void HighlightSelectedRows()
        {

            // Every row is set, so rows not in the list lose their selection; the list must not be
            // null.
            foreach (DataGridViewRow row in this.Rows)
            {
                if (CustomSelectedRows.Contains(row))
                {
                    row.Selected = true;
                }
                else
                {
                    row.Selected = false;
                }
            }
        }


        public void HighlightRow(DataGridViewRow gvr)
        {
            // Starts at index 1, leaving the first column alone; with four columns, cells 1 to 3
            // turn lavender.
            for (int i = 1; i <= this.Columns.Count - 1; i++)
            {
                gvr.Cells[i].Style.BackColor = Color.Lavender;
            }

        }

        public void UnHighlightRow(DataGridViewRow gvr)
        {
            for (int i = 1; i <= this.Columns.Count - 1; i++)
            {
                // Sets white rather than restoring the cell's earlier colour.
                gvr.Cells[i].Style.BackColor = Color.White;
            }

        }



        public DataGridView()
            : base()
        {
            f_CustomSelectedRows = new List<DataGridViewRow>();
        }

    }

}
