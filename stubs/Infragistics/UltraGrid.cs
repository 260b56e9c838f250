// Stand-in for the Infragistics grid: a data shell over a DataTable (layout, band columns, rows, cells); it draws nothing.
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinGrid
{
	public class UltraGrid : Control
	{
		private object m_dataSource;

		public UltraGrid()
		{
			DisplayLayout = new UltraGridLayout(null);
		}

		public UltraGridLayout DisplayLayout { get; private set; }

		/// <summary>
		/// Binding a DataTable gives one band with its columns, and one row for each of its rows.
		/// </summary>
		public object DataSource
		{
			get { return m_dataSource; }
			set
			{
				m_dataSource = value;
				// Any other source, such as a DataSet or a list, yields no bands and no rows in
				// this stub, whereas Infragistics also binds those sources.
				DisplayLayout = new UltraGridLayout(value as DataTable);
			}
		}
	}

	public class UltraGridLayout
	{
		internal UltraGridLayout(DataTable table)
		{
			List<UltraGridBand> bands = new List<UltraGridBand>();
			List<UltraGridRow> rows = new List<UltraGridRow>();
			Rows = new RowsCollection(rows);
			if(table != null)
			{
				List<UltraGridColumn> columns = new List<UltraGridColumn>();
				foreach(DataColumn dc in table.Columns)
				{
					// Columns here carry only Hidden and take nothing from the DataColumn, unlike
					// Infragistics, which keys each bound column by its data column's name.
					columns.Add(new UltraGridColumn());
				}
				bands.Add(new UltraGridBand(new ColumnsCollection(columns)));
				foreach(DataRow dr in table.Rows)
				{
					rows.Add(new UltraGridRow(Rows, dr));
				}
			}
			Bands = new ReadOnlyCollection<UltraGridBand>(bands);
		}

		public ReadOnlyCollection<UltraGridBand> Bands { get; private set; }
		public RowsCollection Rows { get; private set; }
	}

	public class UltraGridBand
	{
		internal UltraGridBand(ColumnsCollection columns)
		{
			Columns = columns;
		}

		public ColumnsCollection Columns { get; private set; }
	}

	public class UltraGridColumn
	{
		public bool Hidden { get; set; }
	}

	public class ColumnsCollection : ReadOnlyCollection<UltraGridColumn>
	{
		internal ColumnsCollection(IList<UltraGridColumn> columns) : base(columns)
		{
		}
	}

	public class RowsCollection : ReadOnlyCollection<UltraGridRow>
	{
		internal RowsCollection(IList<UltraGridRow> rows) : base(rows)
		{
		}
	}

	public class UltraGridRow
	{
		private readonly RowsCollection m_rows;

		internal UltraGridRow(RowsCollection rows, DataRow row)
		{
			m_rows = rows;
			Cells = new CellsCollection(row);
		}

		public CellsCollection Cells { get; private set; }
		public bool Hidden { get; set; }

		/// <summary>
		/// The row's place among the shown rows, or -1 while it is hidden.
		/// </summary>
		public int VisibleIndex
		{
			get
			{
				if(Hidden)
				{
					return -1;
				}
				int index = 0;
				foreach(UltraGridRow row in m_rows)
				{
					if(row == this)
					{
						break;
					}
					if(!row.Hidden)
					{
						index++;
					}
				}
				return index;
			}
		}
	}

	public class CellsCollection
	{
		private readonly DataRow m_row;

		internal CellsCollection(DataRow row)
		{
			m_row = row;
		}

		public UltraGridCell this[string key]
		{
			get { return new UltraGridCell(m_row, key); }
		}
	}

	public class UltraGridCell
	{
		private readonly DataRow m_row;
		private readonly string m_key;

		internal UltraGridCell(DataRow row, string key)
		{
			m_row = row;
			m_key = key;
		}

		public object Value
		{
			get { return m_row[m_key]; }
		}
	}
}
