// Stand-in for ComponentOne C1FlexGrid written for this project (not the vendor's code):
// outline tree (nodes are rows with a level; collapsing a node hides the rows below it).
using System;
using System.Collections.Generic;
using System.Drawing.Drawing2D;

namespace C1.Win.C1FlexGrid
{
    public class Node
    {
        internal Node(Row row) { Row = row; }

        public Row Row { get; }
        private C1FlexGridBase Grid => Row.Grid;
        private int Index => Row.Index;

        public int Level
        {
            get => Row._level;
            set { Row._level = value; Grid?.LayoutChanged(); }
        }

        /// <summary>
        /// Collapsed is internal in this stub and there is no Expanded property, while C1FlexGrid's
        /// Node exposes both publicly.
        /// </summary>
        internal bool Collapsed
        {
            get => Row._collapsed;
            set { if (Row._collapsed != value) { Row._collapsed = value; Grid?.LayoutChanged(); } }
        }

        internal Node Parent => GetNode(NodeTypeEnum.Parent);

        private Node NodeAt(int i) => Grid.Rows[i]._node;

        /// <summary>Index of the first row after this node's subtree.</summary>
        internal int SubtreeEnd()
        {
            int n = Grid.Rows.Count;
            int i = Index + 1;
            for (; i < n; i++)
            {
                var nd = NodeAt(i);
                if (nd != null && nd.Level <= Level) break;
            }
            return i;
        }

        internal List<Node> DirectChildren()
        {
            var list = new List<Node>();
            int end = SubtreeEnd();
            int min = int.MaxValue;
            for (int i = Index + 1; i < end; i++)
            {
                var nd = NodeAt(i);
                if (nd == null) continue;
                if (nd.Level <= min) { list.Add(nd); min = nd.Level; }
            }
            return list;
        }

        private List<Node> Siblings()
        {
            var p = Parent;
            if (p != null) return p.DirectChildren();
            var list = new List<Node>();
            int min = int.MaxValue;
            for (int i = Grid.Rows.Fixed; i < Grid.Rows.Count; i++)
            {
                var nd = NodeAt(i);
                if (nd == null) continue;
                if (nd.Level <= min) { list.Add(nd); min = nd.Level; }
            }
            return list;
        }

        public Node GetNode(NodeTypeEnum type)
        {
            switch (type)
            {
                case NodeTypeEnum.Parent:
                    for (int i = Index - 1; i >= Grid.Rows.Fixed; i--)
                    {
                        var nd = NodeAt(i);
                        if (nd != null && nd.Level < Level) return nd;
                    }
                    return null;
                case NodeTypeEnum.Root:
                    {
                        Node cur = this, p;
                        while ((p = cur.GetNode(NodeTypeEnum.Parent)) != null) cur = p;
                        return cur;
                    }
                case NodeTypeEnum.FirstChild:
                    {
                        var c = DirectChildren();
                        return c.Count > 0 ? c[0] : null;
                    }
                case NodeTypeEnum.LastChild:
                case NodeTypeEnum.Child:
                    {
                        var c = DirectChildren();
                        return c.Count > 0 ? c[c.Count - 1] : null;
                    }
                case NodeTypeEnum.NextSibling:
                    for (int i = Index + 1; i < Grid.Rows.Count; i++)
                    {
                        var nd = NodeAt(i);
                        if (nd == null || nd.Level > Level) continue;
                        return nd.Level == Level ? nd : null;
                    }
                    return null;
                case NodeTypeEnum.PreviousSibling:
                    for (int i = Index - 1; i >= Grid.Rows.Fixed; i--)
                    {
                        var nd = NodeAt(i);
                        if (nd == null || nd.Level > Level) continue;
                        return nd.Level == Level ? nd : null;
                    }
                    return null;
                case NodeTypeEnum.FirstSibling:
                    {
                        var s = Siblings();
                        return s.Count > 0 ? s[0] : this;
                    }
                case NodeTypeEnum.LastSibling:
                    {
                        var s = Siblings();
                        return s.Count > 0 ? s[s.Count - 1] : this;
                    }
            }
            return null;
        }

        /// <summary>Adds a node row relative to this node and puts <paramref name="data"/> in its tree cell.</summary>
        public Node AddNode(NodeTypeEnum type, object data)
        {
            int index, level;
            switch (type)
            {
                case NodeTypeEnum.FirstChild:
                    index = Index + 1; level = Level + 1; break;
                case NodeTypeEnum.LastChild:
                case NodeTypeEnum.Child:
                    index = SubtreeEnd(); level = Level + 1; break;
                case NodeTypeEnum.PreviousSibling:
                    index = Index; level = Level; break;
                case NodeTypeEnum.FirstSibling:
                    index = GetNode(NodeTypeEnum.FirstSibling).Index; level = Level; break;
                case NodeTypeEnum.LastSibling:
                    index = GetNode(NodeTypeEnum.LastSibling).SubtreeEnd(); level = Level; break;
                case NodeTypeEnum.Root:
                    index = Grid.Rows.Count; level = 0; break;
                case NodeTypeEnum.Parent:
                    index = Index; level = Math.Max(0, Level - 1); break;
                default: // NextSibling
                    index = SubtreeEnd(); level = Level; break;
            }
            var row = Grid.Rows.Insert(index);
            row.IsNode = true;
            row.Node.Level = level;
            if (data != null) Grid[index, Grid.Tree.Column] = data;
            return row.Node;
        }
    }

    /// <summary>Tree settings of a grid.</summary>
    public class GridTree
    {
        private readonly C1FlexGridBase _grid;
        private int _column = -1;
        internal GridTree(C1FlexGridBase grid) { _grid = grid; }

        /// <summary>The column that shows the outline (indent, +/- glyphs); -1 for none.</summary>
        public int Column { get => _column; set { _column = value; _grid.InvalidateGrid(); } }
        public DashStyle LineStyle { get; set; } = DashStyle.Dot;
        /// <summary>
        /// Indent is a fixed, read-only 12 in this stub, while C1FlexGrid lets callers set
        /// Tree.Indent.
        /// </summary>
        internal int Indent { get; } = 12;

        /// <summary>Expands the nodes above <paramref name="level"/> and collapses the others.</summary>
        public void Show(int level)
        {
            for (int i = _grid.Rows.Fixed; i < _grid.Rows.Count; i++)
            {
                var r = _grid.Rows[i];
                if (r._node != null) r._collapsed = r._level >= level;
            }
            _grid.LayoutChanged();
        }
    }
}
