using System;
using System.Collections;
using System.Data;
using C1.Win.C1FlexGrid;
using WaterCost.Ixtator;

namespace Business.Function
{
	/// <summary>
	/// 树型表格的节点操作与汇总。
	/// A node's TreeCode (grid column ColFixed + colTreeCode) is its parent's code and four digits
	/// of its own ("0001", "00010002"); its row's Node.Level gives its depth. The edit operations
	/// keep the codes of the siblings in order and list in changedList every other node whose code
	/// they changed, so the caller can save it.
	/// </summary>
	public class TreeFunction
	{
		private const int SegLength = 4;

		#region 查询
		public static bool NodeIsLeaf(Node node)
		{
			return node == null || node.Children == 0;
		}

		public static Node GetTopMostParent(Node node)
		{
			if (node == null) return null;
			for (Node parent = node.GetNode(NodeTypeEnum.Parent); parent != null; parent = node.GetNode(NodeTypeEnum.Parent))
				node = parent;
			return node;
		}

		/// <summary>
		/// The rows of the nodes that have no parent, in grid order.
		/// </summary>
		public static ArrayList GetAllRootNode(BaseGrid grid)
		{
			ArrayList roots = new ArrayList();
			int minLevel = int.MaxValue;
			for (int i = grid.Rows.Fixed; i < grid.Rows.Count; i++)
			{
				Row row = grid.Rows[i];
				if (!row.IsNode || row.Node.Level > minLevel) continue;
				minLevel = row.Node.Level;
				roots.Add(row);
			}
			return roots;
		}
		#endregion

		#region 汇总
		/// <summary>
		/// Rolls col up the subtree of node, children first: each node with children gets
		/// func(its direct children, col, colPercent). Every node so set is appended to rows.
		/// </summary>
		public static void AggreteNode(BaseGrid grid, Node node, int col, int colPercent, bool save, AggreteFunction func, ref ArrayList rows)
		{
			ArrayList children = ChildNodes(grid, node.Row.Index);
			if (children.Count == 0) return;
			foreach (Node child in children)
				AggreteNode(grid, child, col, colPercent, save, func, ref rows);
			SetCell(grid, node.Row.Index, col, func(children, col, colPercent), save);
			if (rows != null) rows.Add(node);
		}

		/// <summary>
		/// As above for several columns at once; a node for which func answers null keeps its values.
		/// </summary>
		public static void AggreteNode(BaseGrid grid, Node node, int[] cols, int colPercent, bool save, AggreteMultiColsFunction func, ref ArrayList rows)
		{
			ArrayList children = ChildNodes(grid, node.Row.Index);
			if (children.Count == 0) return;
			foreach (Node child in children)
				AggreteNode(grid, child, cols, colPercent, save, func, ref rows);
			double[] values = func(children, cols, colPercent);
			if (values == null) return;
			for (int i = 0; i < cols.Length && i < values.Length; i++)
				SetCell(grid, node.Row.Index, cols[i], values[i], save);
			if (rows != null) rows.Add(node);
		}
		#endregion

		#region 节点操作
		/// <summary>
		/// Appends a root node after the last one, numbered after the highest root.
		/// </summary>
		public static Node NewRow(BaseGrid grid, int colTreeCode, ref IList changedList)
		{
			int col = grid.ColFixed + colTreeCode;
			string prefix = "";
			int seg = 0, level = 0;
			foreach (Row root in GetAllRootNode(grid))
			{
				string code = Code(grid, root.Index, col);
				prefix = Prefix(code);
				seg = Math.Max(seg, Seg(code));
				level = root.Node.Level;
			}
			Node node = AddNodeRow(grid, grid.Rows.Count, level);
			grid[node.Row.Index, col] = MakeCode(prefix, seg + 1);
			Notify(grid, node, EnumTreeOperate.NewRow);
			return node;
		}

		/// <summary>
		/// Inserts a sibling right after the subtree of the node in row; the siblings after it move up one number.
		/// </summary>
		public static Node InsertBrotherRow(BaseGrid grid, int row, int colTreeCode, ref IList changedList)
		{
			if (!IsNodeRow(grid, row)) return null;
			int col = grid.ColFixed + colTreeCode;
			string code = Code(grid, row, col);
			int level = grid.Rows[row].Node.Level;
			Node node = AddNodeRow(grid, SubtreeEnd(grid, row) + 1, level);
			grid[node.Row.Index, col] = MakeCode(Prefix(code), Seg(code) + 1);
			Renumber(grid, node.Row.Index + 1, level, col, Prefix(code), Seg(code) + 2, changedList);
			Notify(grid, node, EnumTreeOperate.InsertBrother);
			return node;
		}

		/// <summary>
		/// Adds a last child to the node in row, numbered after its highest child.
		/// </summary>
		public static Node InsertChildRow(BaseGrid grid, int row, int colTreeCode, ref IList changedList)
		{
			if (!IsNodeRow(grid, row)) return null;
			int col = grid.ColFixed + colTreeCode;
			string code = Code(grid, row, col);
			int seg = 0;
			foreach (Node child in ChildNodes(grid, row))
				seg = Math.Max(seg, Seg(Code(grid, child.Row.Index, col)));
			Node node = AddNodeRow(grid, SubtreeEnd(grid, row) + 1, grid.Rows[row].Node.Level + 1);
			grid[node.Row.Index, col] = MakeCode(code, seg + 1);
			Notify(grid, node, EnumTreeOperate.InsertChild);
			return node;
		}

		/// <summary>
		/// Makes the node in row (with its subtree) the sibling that follows its parent. Null when it has no parent.
		/// </summary>
		public static Node UpgradeRow(BaseGrid grid, int row, int colTreeCode, ref IList changedList)
		{
			if (!IsNodeRow(grid, row)) return null;
			int parent = ParentRow(grid, row);
			if (parent < 0) return null;
			int col = grid.ColFixed + colTreeCode;
			string code = Code(grid, row, col), parentCode = Code(grid, parent, col);
			int level = grid.Rows[row].Node.Level, parentLevel = grid.Rows[parent].Node.Level;
			int count = SubtreeEnd(grid, row) - row + 1;
			int parentEnd = SubtreeEnd(grid, parent);
			int at = parentEnd - count + 1;
			MoveRows(grid, row, count, at);
			ShiftLevels(grid, at, count, parentLevel - level);
			Recode(grid, at, col, MakeCode(Prefix(parentCode), Seg(parentCode) + 1), changedList);
			Renumber(grid, row, level, col, Prefix(code), Seg(code), changedList);
			Renumber(grid, at + count, parentLevel, col, Prefix(parentCode), Seg(parentCode) + 2, changedList);
			Node node = grid.Rows[at].Node;
			Notify(grid, node, EnumTreeOperate.Upgrade);
			return node;
		}

		/// <summary>
		/// Makes the node in row (with its subtree) the last child of its previous sibling. Null when
		/// there is none or the subtree would pass the grid's MaxTreeDepth.
		/// </summary>
		public static Node DegradeRow(BaseGrid grid, int row, int colTreeCode, ref IList changedList)
		{
			if (!IsNodeRow(grid, row)) return null;
			int previous = PreviousSibling(grid, row);
			if (previous < 0) return null;
			int end = SubtreeEnd(grid, row);
			for (int i = row; i <= end; i++)
				if (grid.Rows[i].IsNode && grid.Rows[i].Node.Level + 1 > grid.MaxTreeDepth) return null;
			int col = grid.ColFixed + colTreeCode;
			string code = Code(grid, row, col);
			int level = grid.Rows[row].Node.Level;
			int seg = 0;
			foreach (Node child in ChildNodes(grid, previous))
				seg = Math.Max(seg, Seg(Code(grid, child.Row.Index, col)));
			ShiftLevels(grid, row, end - row + 1, 1);
			Recode(grid, row, col, MakeCode(Code(grid, previous, col), seg + 1), changedList);
			Renumber(grid, end + 1, level, col, Prefix(code), Seg(code), changedList);
			Node node = grid.Rows[row].Node;
			Notify(grid, node, EnumTreeOperate.Degrade);
			return node;
		}

		/// <summary>
		/// Swaps the node in row with its previous sibling, subtrees and numbers included. Null when there is none.
		/// </summary>
		public static Node MoveUpRow(BaseGrid grid, int row, int colTreeCode, ref IList changedList)
		{
			if (!IsNodeRow(grid, row)) return null;
			int previous = PreviousSibling(grid, row);
			if (previous < 0) return null;
			Node node = grid.Rows[Swap(grid, previous, row, grid.ColFixed + colTreeCode, changedList)].Node;
			Notify(grid, node, EnumTreeOperate.MoveUp);
			return node;
		}

		/// <summary>
		/// Swaps the node in row with its next sibling, subtrees and numbers included. Null when there is none.
		/// </summary>
		public static Node MoveDownRow(BaseGrid grid, int row, int colTreeCode, ref IList changedList)
		{
			if (!IsNodeRow(grid, row)) return null;
			int next = SubtreeEnd(grid, row) + 1;
			if (next >= grid.Rows.Count || !grid.Rows[next].IsNode || grid.Rows[next].Node.Level != grid.Rows[row].Node.Level)
				return null;
			int first = Swap(grid, row, next, grid.ColFixed + colTreeCode, changedList);
			Node node = grid.Rows[SubtreeEnd(grid, first) + 1].Node;
			Notify(grid, node, EnumTreeOperate.MoveDown);
			return node;
		}

		/// <summary>
		/// Removes the node in row with its subtree and returns their DataRows (row.UserData with
		/// the row's cells mapped in, as a node inserted since the last load has its new ID only in
		/// the grid; null where a row has none); the siblings after it move down one number. Null
		/// for a row that is not a node.
		/// </summary>
		public static IList DeleteRow(BaseGrid grid, int row, int colTreeCode, ref IList changedList)
		{
			if (!IsNodeRow(grid, row)) return null;
			int col = grid.ColFixed + colTreeCode;
			string code = Code(grid, row, col);
			int level = grid.Rows[row].Node.Level;
			int parent = ParentRow(grid, row);
			int end = SubtreeEnd(grid, row);
			IList deleted = new ArrayList();
			for (int i = row; i <= end; i++)
			{
				DataRow data = grid.Rows[i].UserData as DataRow;
				if (data != null && grid.PrjDataAccess != null)
					grid.PrjDataAccess.MapC1Row2DataRow(grid.Rows[i], data, grid.ColFixed);
				deleted.Add(data);
			}
			grid.Rows.RemoveRange(row, end - row + 1);
			Renumber(grid, row, level, col, Prefix(code), Seg(code), changedList);
			Notify(grid, parent < 0 ? null : GetTopMostParent(grid.Rows[parent].Node), EnumTreeOperate.DeleteRow);
			return deleted;
		}
		#endregion

		#region 内部函数
		private static bool IsNodeRow(BaseGrid grid, int row)
		{
			return grid != null && row >= 0 && row < grid.Rows.Count && grid.Rows[row].IsNode;
		}

		/// <summary>
		/// The last row that belongs to the node in row: every row after it down to the next node of its level or above.
		/// </summary>
		private static int SubtreeEnd(BaseGrid grid, int row)
		{
			int level = grid.Rows[row].Node.Level;
			int i = row + 1;
			while (i < grid.Rows.Count && (!grid.Rows[i].IsNode || grid.Rows[i].Node.Level > level)) i++;
			return i - 1;
		}

		private static ArrayList ChildNodes(BaseGrid grid, int row)
		{
			ArrayList children = new ArrayList();
			int minLevel = int.MaxValue;
			int end = SubtreeEnd(grid, row);
			for (int i = row + 1; i <= end; i++)
			{
				Row r = grid.Rows[i];
				if (!r.IsNode || r.Node.Level > minLevel) continue;
				minLevel = r.Node.Level;
				children.Add(r.Node);
			}
			return children;
		}

		private static int ParentRow(BaseGrid grid, int row)
		{
			int level = grid.Rows[row].Node.Level;
			for (int i = row - 1; i >= 0; i--)
				if (grid.Rows[i].IsNode && grid.Rows[i].Node.Level < level) return i;
			return -1;
		}

		private static int PreviousSibling(BaseGrid grid, int row)
		{
			int level = grid.Rows[row].Node.Level;
			for (int i = row - 1; i >= 0; i--)
			{
				if (!grid.Rows[i].IsNode || grid.Rows[i].Node.Level > level) continue;
				return grid.Rows[i].Node.Level == level ? i : -1;
			}
			return -1;
		}

		private static string Code(BaseGrid grid, int row, int col)
		{
			object value = grid[row, col];
			return value == null ? "" : value.ToString().Trim();
		}

		private static string Prefix(string code)
		{
			return code.Length >= SegLength ? code.Substring(0, code.Length - SegLength) : "";
		}

		private static int Seg(string code)
		{
			int seg;
			if (code.Length >= SegLength && int.TryParse(code.Substring(code.Length - SegLength), out seg))
				return seg;
			return 0;
		}

		private static string MakeCode(string prefix, int seg)
		{
			return prefix + seg.ToString("0000");
		}

		private static Node AddNodeRow(BaseGrid grid, int index, int level)
		{
			Row row = grid.Rows.Insert(index);
			row.IsNode = true;
			row.Node.Level = level;
			return row.Node;
		}

		private static void ShiftLevels(BaseGrid grid, int row, int count, int delta)
		{
			for (int i = row; i < row + count; i++)
				if (grid.Rows[i].IsNode) grid.Rows[i].Node.Level += delta;
		}

		/// <summary>
		/// Moves count rows from row from so that the first lands at index to, counted after their removal.
		/// </summary>
		private static void MoveRows(BaseGrid grid, int from, int count, int to)
		{
			if (from == to) return;
			int cols = grid.Cols.Count;
			object[][] cells = new object[count][];
			object[] userData = new object[count];
			int[] levels = new int[count];
			for (int k = 0; k < count; k++)
			{
				Row r = grid.Rows[from + k];
				cells[k] = new object[cols];
				for (int c = 0; c < cols; c++) cells[k][c] = grid[from + k, c];
				userData[k] = r.UserData;
				levels[k] = r.IsNode ? r.Node.Level : -1;
			}
			grid.Rows.RemoveRange(from, count);
			for (int k = 0; k < count; k++)
			{
				Row r = grid.Rows.Insert(to + k);
				for (int c = 0; c < cols; c++) grid[to + k, c] = cells[k][c];
				r.UserData = userData[k];
				if (levels[k] < 0) continue;
				r.IsNode = true;
				r.Node.Level = levels[k];
			}
		}

		/// <summary>
		/// Puts the subtree of second (a next sibling of first) before that of first and swaps their
		/// numbers; returns the row where second now starts.
		/// </summary>
		private static int Swap(BaseGrid grid, int first, int second, int col, IList changedList)
		{
			string firstCode = Code(grid, first, col), secondCode = Code(grid, second, col);
			MoveRows(grid, second, SubtreeEnd(grid, second) - second + 1, first);
			int moved = SubtreeEnd(grid, first) + 1;
			Recode(grid, first, col, firstCode, changedList);
			Recode(grid, moved, col, secondCode, changedList);
			return first;
		}

		/// <summary>
		/// Gives the node in row the code, and its descendants the same prefix in place of its old code.
		/// </summary>
		private static void Recode(BaseGrid grid, int row, int col, string code, IList changedList)
		{
			string old = Code(grid, row, col);
			int end = SubtreeEnd(grid, row);
			for (int i = row; i <= end; i++)
			{
				string current = Code(grid, i, col);
				string changed = i == row ? code
					: current.StartsWith(old) ? code + current.Substring(old.Length) : current;
				if (changed == current) continue;
				grid[i, col] = changed;
				if (changedList != null && grid.Rows[i].IsNode && !changedList.Contains(grid.Rows[i].Node))
					changedList.Add(grid.Rows[i].Node);
			}
		}

		/// <summary>
		/// Numbers prefix+seg, prefix+seg+1, ... the nodes of the level from row on, until the parent's subtree ends.
		/// </summary>
		private static void Renumber(BaseGrid grid, int row, int level, int col, string prefix, int seg, IList changedList)
		{
			int i = row;
			while (i < grid.Rows.Count)
			{
				Row r = grid.Rows[i];
				if (r.IsNode && r.Node.Level < level) break;
				if (r.IsNode && r.Node.Level == level)
				{
					Recode(grid, i, col, MakeCode(prefix, seg++), changedList);
					i = SubtreeEnd(grid, i) + 1;
				}
				else
					i++;
			}
		}

		private static void SetCell(BaseGrid grid, int row, int col, double value, bool save)
		{
			if (save)
				grid[row, col, true] = value;
			else
				grid[row, col] = value;
		}

		private static void Notify(BaseGrid grid, Node node, EnumTreeOperate op)
		{
			// A new row is shown and selected, ready for typing (the trial limit removes the selected row).
			if (op == EnumTreeOperate.NewRow || op == EnumTreeOperate.InsertBrother || op == EnumTreeOperate.InsertChild)
			{
				for (Node parent = node.Parent; parent != null; parent = parent.Parent)
					parent.Expanded = true;
				grid.Row = node.Row.Index;
			}
			BaseTree tree = grid as BaseTree;
			if (tree != null)
				tree.OnAfterTreeStructChanged(GetTopMostParent(node), op);
		}
		#endregion
	}
}
