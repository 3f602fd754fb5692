/*
 * Captures one dragged row, from a grid or a ListView, as tab-separated text plus a ListViewItem.
 * The constructor used fixes ControlType, and Remove branches on it to delete the row from its
 * source.
 */
using System;using System.Collections.Generic;using System.ComponentModel;using System.Data;using System.Drawing;using System.Runtime.InteropServices;using System.Windows.Forms;
namespace CSDemo
{
	internal class DraggedItem
	{
		public enum ControlTypeEnum:byte
		{
			Grid,
			ListView
		}

		private SelraVex.Grid m_Grid;
		private ListViewItem m_ListItem;
		private int m_Index;
		private string m_Text;
		private ControlTypeEnum m_ControlType;

		/// <summary>
		/// Reads row Index from column 1 to Cols - 1, skipping column 0: with Cols = 4 and cells a,
		/// b, c, Text is "a\tb\tc" and the item has subitems b and c.
		/// </summary>
		public DraggedItem(SelraVex.Grid Grid, int Index)
		{
			m_Grid = Grid;
			m_Index = Index;
			m_ControlType = ControlTypeEnum.Grid;
			m_Text = Grid.Cell(Index, 1).Text;
			m_ListItem = new ListViewItem();
			m_ListItem.Text = Grid.Cell(Index, 1).Text;
			for(int i = 2; i <= Grid.Cols - 1; i++)
			{
				m_Text = m_Text + "\t" + Grid.Cell(Index, i).Text;
				m_ListItem.SubItems.Add(Grid.Cell(Index, i).Text);
			}
		}

		public DraggedItem(ListViewItem ListItem)
		{
			// The item itself is kept, so Remove can reach its ListView.
			m_ListItem = ListItem;
			m_ControlType = ControlTypeEnum.ListView;
			m_Text = ListItem.SubItems[0].Text;
			for(int i = 1; i <= ListItem.SubItems.Count - 1; i++)
			{
				m_Text = m_Text + "\t" + ListItem.SubItems[i].Text;
			}
		}

		public ControlTypeEnum ControlType
		{
			get
			{
				return m_ControlType;
			}
		}

		public string Text
		{
			get
			{
				return m_Text;
			}
		}

		public ListViewItem ListItem
		{
			get
			{
				return m_ListItem;
			}
		}

		public void Remove()
		{
			if(m_ControlType == ControlTypeEnum.Grid)
			{
				m_Grid.RemoveItem(m_Index);
				m_Grid.Cell(0, 0).SetFocus();
				m_ListItem = null;
			}
			else
			{
				m_ListItem.ListView.Items.Remove(m_ListItem);
			}
		}
	}
} 
