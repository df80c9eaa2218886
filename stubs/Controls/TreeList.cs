// Stand-in for the DevExpress XtraTreeList (unbound mode) that the contexts' trees use: a System.Windows.Forms.TreeView
// that keeps per-column node values, ids, focus, a multi-node selection, expand/collapse, images and the events that
// the code handles. The text shown for a node is the value of its first visible column.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraTreeList.Columns;
using DevExpress.XtraTreeList.Nodes;
using DevExpress.XtraTreeList.Nodes.Operations;

namespace DevExpress.XtraTreeList
{
    /// <summary>
    /// Imitates the unbound XtraTreeList on a WinForms TreeView: each TreeListNode wraps a TreeNode
    /// view, keeps its column values and shows the value of a single column as its text. Focus
    /// changes come from SetFocus or from the TreeView's select events, and the suppress counter
    /// keeps the view's own selection moves from raising focus events. The multi-node selection is
    /// a separate list whose changes repaint node colours.
    /// </summary>
    public delegate void FocusedNodeChangedEventHandler(object sender, FocusedNodeChangedEventArgs e);
    public delegate void BeforeFocusNodeEventHandler(object sender, BeforeFocusNodeEventArgs e);
    public delegate void NodeEventHandler(object sender, NodeEventArgs e);
    public delegate void GetCustomNodeCellStyleEventHandler(object sender, GetCustomNodeCellStyleEventArgs e);

    public class NodeEventArgs : EventArgs
    {
        public NodeEventArgs(TreeListNode node)
        {
            Node = node;
        }

        public TreeListNode Node { get; }
    }

    public class FocusedNodeChangedEventArgs : NodeEventArgs
    {
        public FocusedNodeChangedEventArgs(TreeListNode oldNode, TreeListNode node) : base(node)
        {
            OldNode = oldNode;
        }

        public TreeListNode OldNode { get; }
    }

    public class BeforeFocusNodeEventArgs : FocusedNodeChangedEventArgs
    {
        public BeforeFocusNodeEventArgs(TreeListNode oldNode, TreeListNode node) : base(oldNode, node)
        {
        }

        public bool CanFocus { get; set; } = true;
    }

    public class GetCustomNodeCellStyleEventArgs : NodeEventArgs
    {
        public GetCustomNodeCellStyleEventArgs(TreeListNode node, TreeListColumn column, AppearanceObject appearance) : base(node)
        {
            Column = column;
            Appearance = appearance;
        }

        public TreeListColumn Column { get; }
        public AppearanceObject Appearance { get; }
    }

    public enum HitInfoType
    {
        None,
        Empty,
        Cell,
        Button,
        SelectImage,
        StateImage
    }

    public class TreeListHitInfo
    {
        public TreeListNode Node { get; internal set; }
        public TreeListColumn Column { get; internal set; }
        public HitInfoType HitInfoType { get; internal set; }
    }

    public class TreeListAppearance
    {
        public AppearanceObject FocusedCell { get; } = new AppearanceObject();
        /// <summary>
        /// The stub never reads FocusedCell, unlike XtraTreeList, which paints the focused cell
        /// with it.
        /// </summary>
        public AppearanceObject SelectedRow { get; } = new AppearanceObject();
    }

    public class TreeListLookAndFeel
    {
        public bool UseDefaultLookAndFeel { get; set; } = true;
        public bool UseWindowsXPTheme { get; set; }
    }

    /// <summary>
    /// Only AllowExpandOnDblClick has an effect in this stub. The other options are just stored,
    /// unlike XtraTreeList, which acts on them (Editable, for one, lets cells open an editor).
    /// </summary>
    public class TreeListOptionsBehavior
    {
        public bool AllowExpandOnDblClick { get; set; } = true;
        public bool AutoChangeParent { get; set; } = true;
        public bool Editable { get; set; } = true;
        public bool KeepSelectedOnClick { get; set; } = true;
        public bool PopulateServiceColumns { get; set; }
    }

    public class TreeListOptionsSelection
    {
        public bool MultiSelect { get; set; }
    }

    public class TreeListOptionsView
    {
        /// <summary>
        /// ShowColumns, ShowHorzLines, ShowIndicator and ShowVertLines are only stored in this
        /// stub, which draws no headers, grid lines or indicator. XtraTreeList shows or hides these
        /// parts.
        /// </summary>
        internal TreeList Owner;

        public bool ShowColumns { get; set; } = true;
        public bool ShowHorzLines { get; set; } = true;
        public bool ShowIndicator { get; set; } = true;
        public bool ShowVertLines { get; set; } = true;

        public bool ShowRoot
        {
            get { return Owner.ShowRootLines; }
            set { Owner.ShowRootLines = value; }
        }
    }

    // The nodes that are selected, in the order of their selection.
    public class TreeListMultiSelection : IEnumerable
    {
        private readonly TreeList tree_;
        internal readonly List<TreeListNode> List = new List<TreeListNode>();

        internal TreeListMultiSelection(TreeList tree)
        {
            tree_ = tree;
        }

        public int Count => List.Count;

        public TreeListNode this[int index] => List[index];

        public bool Contains(TreeListNode node) => List.Contains(node);

        public void Add(TreeListNode node)
        {
            if (node != null && !List.Contains(node))
            {
                List.Add(node);
                tree_.SelectionChangedBy(node);
            }
        }

        public void Remove(TreeListNode node)
        {
            if (List.Remove(node))
                tree_.SelectionChangedBy(node);
        }

        public void Clear()
        {
            var old = List.ToArray();
            List.Clear();
            foreach (var node in old)
                tree_.RefreshNode(node);
            if (old.Length > 0)
                tree_.RaiseSelectionChanged();
        }

        public IEnumerator GetEnumerator() => List.GetEnumerator();
    }

    public class TreeListNodesIterator
    {
        private readonly TreeList tree_;

        internal TreeListNodesIterator(TreeList tree)
        {
            tree_ = tree;
        }

        // Runs the operation on every node, parents before their children.
        public void DoOperation(TreeListOperation operation)
        {
            Visit(tree_.Nodes, operation);
        }

        private static void Visit(TreeListNodes nodes, TreeListOperation operation)
        {
            foreach (var node in nodes.List.ToArray())
            {
                operation.Execute(node);
                if (operation.NeedsVisitChildren(node))
                    Visit(node.Nodes, operation);
            }
        }
    }

    public class TreeList : TreeView, ISupportInitialize
    {
        private TreeListNode focused_;
        private int nextId_;
        private int suppress_;
        private ImageList selectImageList_;

        public event FocusedNodeChangedEventHandler FocusedNodeChanged;
        public event BeforeFocusNodeEventHandler BeforeFocusNode;
        public event NodeEventHandler AfterCollapse;
        public event EventHandler SelectionChanged;
        public event GetCustomNodeCellStyleEventHandler NodeCellStyle;

        public TreeList()
        {
            Nodes = new TreeListNodes(this, null, base.Nodes);
            Columns = new TreeListColumnCollection(this);
            Selection = new TreeListMultiSelection(this);
            NodesIterator = new TreeListNodesIterator(this);
            OptionsView = new TreeListOptionsView { Owner = this };
            HideSelection = false;
        }

        public new TreeListNodes Nodes { get; }
        public TreeListColumnCollection Columns { get; }
        public TreeListMultiSelection Selection { get; }
        public TreeListNodesIterator NodesIterator { get; }
        public TreeListAppearance Appearance { get; } = new TreeListAppearance();
        public TreeListLookAndFeel LookAndFeel { get; } = new TreeListLookAndFeel();
        public TreeListOptionsBehavior OptionsBehavior { get; } = new TreeListOptionsBehavior();
        public TreeListOptionsSelection OptionsSelection { get; } = new TreeListOptionsSelection();
        public TreeListOptionsView OptionsView { get; }
        public ImageList ColumnsImageList { get; set; }
        public string ImageIndexFieldName { get; set; }

        // The images of the nodes (ImageIndex, and SelectImageIndex for the focused node).
        public ImageList SelectImageList
        {
            get { return selectImageList_; }
            set { selectImageList_ = value; ImageList = value; }
        }

        private ToolTipController toolTipController_;

        public ToolTipController ToolTipController
        {
            get { return toolTipController_; }
            set { toolTipController_ = value; value?.Attach(this); }
        }

        // A parent id that no node has (-1) appends a top-level node.
        public TreeListNode AppendNode(object nodeData, int parentNodeId, int imageIndex, int selectImageIndex, int stateImageIndex)
        {
            return AppendNode(nodeData, FindNodeByID(parentNodeId), imageIndex, selectImageIndex, stateImageIndex);
        }

        // nodeData gives the column values in column order (an array), or the first column's value.
        private TreeListNode AppendNode(object nodeData, TreeListNode parentNode, int imageIndex, int selectImageIndex, int stateImageIndex)
        {
            var node = new TreeListNode(this, nextId_++);
            if (nodeData is object[] values)
                for (int i = 0; i < values.Length; i++)
                    node.SetValue(i, values[i]);
            else if (nodeData != null)
                node.SetValue(0, nodeData);
            node.ImageIndex = imageIndex;
            node.SelectImageIndex = selectImageIndex;
            node.StateImageIndex = stateImageIndex;
            (parentNode == null ? Nodes : parentNode.Nodes).Append(node);
            if (focused_ == null)
                SetFocus(node, false);
            return node;
        }

        // Moves a node to the given position among its siblings; the focus stays where it was.
        public void SetNodeIndex(TreeListNode node, int index)
        {
            suppress_++;
            try
            {
                (node.ParentNode == null ? Nodes : node.ParentNode.Nodes).Move(node, index);
                SelectedNode = focused_?.View;
            }
            finally
            {
                suppress_--;
            }
        }

        public void BeginUnboundLoad()
        {
            BeginUpdate();
        }

        public void EndUnboundLoad()
        {
            EndUpdate();
        }

        public TreeListNode FindNodeByID(int id)
        {
            return Find(Nodes, n => n.Id == id);
        }

        private static TreeListNode Find(TreeListNodes nodes, Func<TreeListNode, bool> match)
        {
            foreach (var node in nodes.List)
            {
                var found = match(node) ? node : Find(node.Nodes, match);
                if (found != null)
                    return found;
            }
            return null;
        }

        public TreeListNode FocusedNode
        {
            get { return focused_; }
            set { SetFocus(value, true); }
        }

        public void SetFocusedNode(TreeListNode node)
        {
            FocusedNode = node;
        }

        public void MakeNodeVisible(TreeListNode node)
        {
            node?.View.EnsureVisible();
        }

        public TreeListHitInfo CalcHitInfo(Point point)
        {
            var hit = HitTest(point);
            var info = new TreeListHitInfo { Node = (hit.Node as TreeListNode.ViewNode)?.Owner, HitInfoType = HitInfoType.Empty };
            if (info.Node == null)
                return info;
            // The column given is always the shown one, wherever the point lies, unlike
            // XtraTreeList, which gives the column under the point.
            info.Column = Columns.Count > 0 ? Columns[Columns.DisplayIndex] : null;
            switch (hit.Location)
            {
                case TreeViewHitTestLocations.Label: info.HitInfoType = HitInfoType.Cell; break;
                case TreeViewHitTestLocations.Image: info.HitInfoType = HitInfoType.SelectImage; break;
                case TreeViewHitTestLocations.StateImage: info.HitInfoType = HitInfoType.StateImage; break;
                case TreeViewHitTestLocations.PlusMinus: info.HitInfoType = HitInfoType.Button; break;
            }
            return info;
        }

        public override void Refresh()
        {
            RefreshAll(Nodes);
            base.Refresh();
        }

        private void RefreshAll(TreeListNodes nodes)
        {
            foreach (var node in nodes.List)
            {
                RefreshNode(node);
                RefreshAll(node.Nodes);
            }
        }

        // Shows a node's text, images, selection colours and the style that the NodeCellStyle handlers give it.
        internal void RefreshNode(TreeListNode node)
        {
            var view = node.View;
            view.Text = Convert.ToString(node.GetValue(Columns.DisplayIndex));
            view.ImageIndex = node.ImageIndex;
            view.SelectedImageIndex = node.SelectImageIndex >= 0 ? node.SelectImageIndex : node.ImageIndex;
            view.StateImageIndex = node.StateImageIndex;
            var look = new AppearanceObject { Font = Font, ForeColor = ForeColor, BackColor = BackColor };
            if (node.Selected && OptionsSelection.MultiSelect)
            {
                if (Appearance.SelectedRow.Options.UseBackColor)
                    look.BackColor = Appearance.SelectedRow.BackColor;
                if (Appearance.SelectedRow.Options.UseForeColor)
                    look.ForeColor = Appearance.SelectedRow.ForeColor;
            }
            // The style event runs once per node, for the shown column only, and just Font,
            // ForeColor and BackColor are applied (BackColor2 is ignored). XtraTreeList raises it
            // for each cell it paints.
            NodeCellStyle?.Invoke(this, new GetCustomNodeCellStyleEventArgs(node, Columns.Count > 0 ? Columns[Columns.DisplayIndex] : null, look));
            view.NodeFont = look.Font;
            view.ForeColor = look.ForeColor;
            view.BackColor = look.BackColor;
        }

        internal void SelectionChangedBy(TreeListNode node)
        {
            RefreshNode(node);
            RaiseSelectionChanged();
        }

        internal void RaiseSelectionChanged()
        {
            SelectionChanged?.Invoke(this, EventArgs.Empty);
        }

        // Moves the focus; with events, BeforeFocusNode may refuse it and FocusedNodeChanged follows.
        private bool SetFocus(TreeListNode node, bool events)
        {
            if (node == focused_)
                return true;
            var old = focused_;
            if (events && BeforeFocusNode != null)
            {
                var before = new BeforeFocusNodeEventArgs(old, node);
                BeforeFocusNode(this, before);
                if (!before.CanFocus)
                    return false;
            }
            focused_ = node;
            suppress_++;
            try
            {
                SelectedNode = node?.View;
            }
            finally
            {
                suppress_--;
            }
            if (events)
                FocusedNodeChanged?.Invoke(this, new FocusedNodeChangedEventArgs(old, node));
            return true;
        }

        // A click or a key moves the focus as code does (BeforeFocusNode may refuse it); a plain click also makes the
        // node the selection, a click with Ctrl adds it to or takes it from the selection.
        protected override void OnBeforeSelect(TreeViewCancelEventArgs e)
        {
            base.OnBeforeSelect(e);
            var node = (e.Node as TreeListNode.ViewNode)?.Owner;
            if (suppress_ > 0 || BeforeFocusNode == null || node == focused_)
                return;
            var before = new BeforeFocusNodeEventArgs(focused_, node);
            BeforeFocusNode(this, before);
            e.Cancel = !before.CanFocus;
        }

        protected override void OnAfterSelect(TreeViewEventArgs e)
        {
            base.OnAfterSelect(e);
            var node = (e.Node as TreeListNode.ViewNode)?.Owner;
            if (suppress_ > 0 || node == null || node == focused_)
                return;
            var old = focused_;
            focused_ = node;
            FocusedNodeChanged?.Invoke(this, new FocusedNodeChangedEventArgs(old, node));
            if (!OptionsSelection.MultiSelect)
                return;
            if ((ModifierKeys & Keys.Control) != 0)
                node.Selected = !node.Selected;
            else
            {
                foreach (var other in Selection.List.ToArray())
                    if (other != node)
                    {
                        Selection.List.Remove(other);
                        RefreshNode(other);
                    }
                if (!node.Selected)
                    Selection.List.Add(node);
                RefreshNode(node);
                RaiseSelectionChanged();
            }
        }

        protected override void OnAfterCollapse(TreeViewEventArgs e)
        {
            base.OnAfterCollapse(e);
            var node = (e.Node as TreeListNode.ViewNode)?.Owner;
            if (node != null && suppress_ == 0)
                AfterCollapse?.Invoke(this, new NodeEventArgs(node));
        }

        // With AllowExpandOnDblClick off, a double click neither expands nor collapses a node.
        private bool doubleClick_;

        // After the MouseDown handlers, a right click focuses the node under the mouse.
        protected override void OnMouseDown(MouseEventArgs e)
        {
            doubleClick_ = e.Clicks > 1;
            try { base.OnMouseDown(e); } finally { doubleClick_ = false; }
            var node = e.Button == MouseButtons.Right ? (HitTest(e.Location).Node as TreeListNode.ViewNode)?.Owner : null;
            if (node != null)
                FocusedNode = node;
        }

        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            doubleClick_ = true;
            try { base.OnMouseDoubleClick(e); } finally { doubleClick_ = false; }
        }

        protected override void OnDoubleClick(EventArgs e)
        {
            doubleClick_ = true;
            try { base.OnDoubleClick(e); } finally { doubleClick_ = false; }
        }

        protected override void OnBeforeExpand(TreeViewCancelEventArgs e)
        {
            base.OnBeforeExpand(e);
            e.Cancel |= doubleClick_ && !OptionsBehavior.AllowExpandOnDblClick;
        }

        protected override void OnBeforeCollapse(TreeViewCancelEventArgs e)
        {
            base.OnBeforeCollapse(e);
            e.Cancel |= doubleClick_ && !OptionsBehavior.AllowExpandOnDblClick;
        }

        // Takes the node's view out of the tree (the view's own selection moves are not focus changes); the focus then
        // moves from a removed node to the removed node's parent.
        internal void Removed(TreeListNode node, Action removeView)
        {
            suppress_++;
            try
            {
                removeView();
            }
            finally
            {
                suppress_--;
            }
            if (Selection.List.RemoveAll(n => n == node || n.IsChildOf(node)) > 0)
                RaiseSelectionChanged();
            if (focused_ != null && (focused_ == node || focused_.IsChildOf(node)))
            {
                var next = node.ParentNode;
                if (!SetFocus(next, true))
                    SetFocus(next, false);
            }
        }

        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }
    }
}

namespace DevExpress.XtraTreeList.Columns
{
    public class TreeListColumn
    {
        /// <summary>
        /// Caption, MinWidth and Width have no effect in this stub, which draws no column headers
        /// or cells, only one column's value as node text.
        /// </summary>
        public string Caption { get; set; }
        public string FieldName { get; set; }
        public string Name { get; set; }
        public int MinWidth { get; set; }
        public int Width { get; set; }
        public bool Visible { get; set; }
        /// <summary>
        /// Visible and VisibleIndex are separate here, and a column is shown only when both are
        /// set. XtraTreeList keeps the two in step.
        /// </summary>
        public int VisibleIndex { get; set; } = -1;

        // The column's position in the tree's columns, which is also the index of its value in each node.
        public int AbsoluteIndex { get; internal set; } = -1;
    }

    public class TreeListColumnCollection : IEnumerable
    {
        private readonly List<TreeListColumn> list_ = new List<TreeListColumn>();

        internal TreeListColumnCollection(TreeList tree)
        {
        }

        public int Count => list_.Count;

        public TreeListColumn this[int index] => list_[index];

        public TreeListColumn this[string fieldName] => list_.FirstOrDefault(c => c.FieldName == fieldName);

        // The column whose values the tree shows: the first visible one, else the first.
        internal int DisplayIndex
        {
            get
            {
                var shown = list_.Where(c => c.Visible && c.VisibleIndex >= 0).OrderBy(c => c.VisibleIndex).FirstOrDefault();
                return shown?.AbsoluteIndex ?? 0;
            }
        }

        public void AddRange(TreeListColumn[] columns)
        {
            foreach (var column in columns)
            {
                column.AbsoluteIndex = list_.Count;
                list_.Add(column);
            }
        }

        public IEnumerator GetEnumerator() => list_.GetEnumerator();
    }
}

namespace DevExpress.XtraTreeList.Nodes
{
    public class TreeListNode
    {
        internal class ViewNode : TreeNode
        {
            internal TreeListNode Owner;
        }

        private readonly List<object> values_ = new List<object>();
        private object tag_;

        internal readonly ViewNode View;

        internal TreeListNode(TreeList tree, int id)
        {
            TreeList = tree;
            Id = id;
            View = new ViewNode { Owner = this };
            Nodes = new TreeListNodes(tree, this, View.Nodes);
        }

        internal bool Attached;

        public TreeList TreeList { get; }
        public int Id { get; }
        public TreeListNodes Nodes { get; }
        public TreeListNode ParentNode { get; internal set; }
        public int ImageIndex { get; set; } = -1;
        public int SelectImageIndex { get; set; } = -1;
        public int StateImageIndex { get; set; } = -1;

        public object Tag
        {
            get { return tag_; }
            set
            {
                tag_ = value;
                if (Attached)
                    TreeList.RefreshNode(this);
            }
        }

        // A column's value: the column itself, its index or its field name.
        public object this[object column]
        {
            get { return GetValue(column); }
            set { SetValue(column, value); }
        }

        public object GetValue(object column)
        {
            int i = IndexOf(column);
            return i >= 0 && i < values_.Count ? values_[i] : null;
        }

        public void SetValue(object column, object value)
        {
            int i = IndexOf(column);
            if (i < 0)
                throw new ArgumentException("No such column: " + column);
            while (values_.Count <= i)
                values_.Add(null);
            values_[i] = value;
            if (Attached)
                TreeList.RefreshNode(this);
        }

        private int IndexOf(object column)
        {
            if (column is TreeListColumn c)
                return c.AbsoluteIndex;
            if (column is string name)
                return TreeList.Columns[name]?.AbsoluteIndex ?? -1;
            return Convert.ToInt32(column);
        }

        // The node's text: the value of the column that the tree shows.
        public override string ToString() => Convert.ToString(GetValue(TreeList.Columns.DisplayIndex));

        public int Level => ParentNode == null ? 0 : ParentNode.Level + 1;

        private TreeListNodes Owner => ParentNode == null ? TreeList.Nodes : ParentNode.Nodes;

        public TreeListNode NextNode => Sibling(1);
        public TreeListNode PrevNode => Sibling(-1);
        public TreeListNode FirstNode => Nodes.FirstNode;
        public TreeListNode RootNode => ParentNode == null ? this : ParentNode.RootNode;

        private TreeListNode Sibling(int step)
        {
            int i = Owner.List.IndexOf(this) + step;
            return i >= 0 && i < Owner.List.Count ? Owner.List[i] : null;
        }

        internal bool IsChildOf(TreeListNode node)
        {
            return ParentNode != null && (ParentNode == node || ParentNode.IsChildOf(node));
        }

        public bool Expanded
        {
            get { return View.IsExpanded; }
            set { if (value) View.Expand(); else View.Collapse(true); }
        }

        public void ExpandAll()
        {
            View.ExpandAll();
        }

        public bool Focused => TreeList.FocusedNode == this;

        // Setting True brings the node into view: its parents are expanded and the tree scrolls to it.
        public bool Visible
        {
            // The getter always gives true and setting false does nothing in this stub, unlike
            // XtraTreeList, where a node can be hidden.
            get { return true; }
            set
            {
                if (value && Attached)
                    View.EnsureVisible();
            }
        }

        public bool Selected
        {
            get { return TreeList.Selection.Contains(this); }
            set
            {
                if (value)
                    TreeList.Selection.Add(this);
                else
                    TreeList.Selection.Remove(this);
            }
        }
    }

    public class TreeListNodes : IEnumerable
    {
        private readonly TreeList tree_;
        private readonly TreeNodeCollection views_;
        internal readonly List<TreeListNode> List = new List<TreeListNode>();

        internal TreeListNodes(TreeList tree, TreeListNode parent, TreeNodeCollection views)
        {
            tree_ = tree;
            ParentNode = parent;
            views_ = views;
        }

        public TreeListNode ParentNode { get; }
        public int Count => List.Count;
        public TreeListNode this[int index] => List[index];
        public TreeListNode FirstNode => List.FirstOrDefault();

        internal void Append(TreeListNode node)
        {
            node.ParentNode = ParentNode;
            List.Add(node);
            node.Attached = true;
            views_.Add(node.View);
            tree_.RefreshNode(node);
        }

        internal void Move(TreeListNode node, int index)
        {
            List.Remove(node);
            List.Insert(index, node);
            views_.Remove(node.View);
            views_.Insert(index, node.View);
        }

        // Removes the node (with its children) from the tree, from whichever collection holds it.
        public void Remove(TreeListNode node)
        {
            if (node == null || !node.Attached || node.TreeList != tree_)
                return;
            var owner = node.ParentNode == null ? tree_.Nodes : node.ParentNode.Nodes;
            if (owner != this)
            {
                owner.Remove(node);
                return;
            }
            List.Remove(node);
            node.Attached = false;
            tree_.Removed(node, () => views_.Remove(node.View));
        }

        public void Clear()
        {
            foreach (var node in List.ToArray())
                Remove(node);
        }

        public IEnumerator GetEnumerator() => List.GetEnumerator();
    }
}

namespace DevExpress.XtraTreeList.ViewInfo
{
    // Identifies the cell under the mouse for the tool-tip controller: the same node and column are the same object.
    public class TreeListCellToolTipInfo
    {
        public TreeListCellToolTipInfo(TreeListNode node, TreeListColumn column, object obj)
        {
            Node = node;
            Column = column;
        }

        public TreeListNode Node { get; }
        public TreeListColumn Column { get; }

        public override bool Equals(object obj)
        {
            return obj is TreeListCellToolTipInfo other && other.Node == Node && other.Column == Column;
        }

        public override int GetHashCode()
        {
            return Node?.GetHashCode() ?? 0;
        }
    }
}

namespace DevExpress.XtraTreeList.Nodes.Operations
{
    // An action run on each node by TreeList.NodesIterator.DoOperation.
    public abstract class TreeListOperation
    {
        public abstract void Execute(TreeListNode node);

        public virtual bool NeedsVisitChildren(TreeListNode node)
        {
            return true;
        }
    }
}
