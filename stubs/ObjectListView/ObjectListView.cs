// Stand-in for the BrightIdeasSoftware ObjectListView control library: a ListView that shows model
// objects through columns bound by aspect name or getter, with check state, text filtering and
// highlighting, sorting, F2 editing and a saved layout. Only the members that the applets use.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Windows.Forms.VisualStyles;

namespace BrightIdeasSoftware
{
    public delegate object AspectGetterDelegate(object rowObject);
    public delegate bool BooleanCheckStateGetterDelegate(object rowObject);
    public delegate bool BooleanCheckStatePutterDelegate(object rowObject, bool newValue);

    public interface IModelFilter
    {
        bool Filter(object modelObject);
    }

    public class ObjectListView : ListView, ISupportInitialize
    {
        public enum CellEditActivateMode { None, SingleClick, DoubleClick, F2Only }

        static readonly BaseRenderer PlainRenderer = new BaseRenderer();
        readonly List<object> objects = new List<object>();
        IModelFilter modelFilter;
        BaseRenderer defaultRenderer;
        bool useFiltering, building, initializing, filling;
        OLVColumn sortColumn;
        SortOrder sortOrder = SortOrder.None;

        public ObjectListView()
        {
            OwnerDraw = true;
            View = View.Details;
        }

        /// <summary>
        /// This stub raises SelectionChanged on every selection change the ListView reports, and
        /// once after each rebuild of the rows even when the selection is unchanged. The real
        /// control gathers a burst of selection changes and raises the event once, when the
        /// application goes idle.
        /// </summary>
        public event EventHandler SelectionChanged;

        /// <summary>Every column the list knows, shown or hidden; SaveState and RestoreState work on these.</summary>
        public List<OLVColumn> AllColumns { get; } = new List<OLVColumn>();
        public CellEditActivateMode CellEditActivation { get; set; }
        /// <summary>Boolean property of the model that holds its check state.</summary>
        public string CheckedAspectName { get; set; }
        public BooleanCheckStateGetterDelegate BooleanCheckStateGetter { get; set; }
        public BooleanCheckStatePutterDelegate BooleanCheckStatePutter { get; set; }
        public bool RenderNonEditableCheckboxesAsDisabled { get; set; }
        // Options of the real control's Windows theme, menus, hyperlinks and data transfer; kept, not acted on.
        public bool IncludeHiddenColumnsInDataTransfer { get; set; }
        public bool SelectColumnsMenuStaysOpen { get; set; }
        public bool SelectColumnsOnRightClick { get; set; }
        public bool ShowCommandMenuOnRightClick { get; set; }
        public bool TriStateCheckBoxes { get; set; }
        public bool UseExplorerTheme { get; set; }
        public bool UseHyperlinks { get; set; }
        public string MenuLabelGroupBy { get; set; }
        public string MenuLabelLockGroupingOn { get; set; }
        public string MenuLabelSortAscending { get; set; }
        public string MenuLabelSortDescending { get; set; }
        public string MenuLabelTurnOffGroups { get; set; }
        public string MenuLabelUnlockGroupingOn { get; set; }
        public string MenuLabelUnsort { get; set; }

        public bool UseFiltering
        {
            get { return useFiltering; }
            set { useFiltering = value; BuildList(); }
        }

        /// <summary>Only the models it accepts are shown while UseFiltering is on; Nothing shows all.</summary>
        public IModelFilter ModelFilter
        {
            get { return modelFilter; }
            set { modelFilter = value; BuildList(); }
        }

        /// <summary>Draws the cells of every column that has no Renderer of its own.</summary>
        public BaseRenderer DefaultRenderer
        {
            get { return defaultRenderer; }
            set { defaultRenderer = value; Invalidate(); }
        }

        /// <summary>All models, filtered out or not.</summary>
        public IEnumerable Objects
        {
            get { return objects; }
            set { SetObjects(value); }
        }

        public object SelectedObject => SelectedItems.Count > 0 ? SelectedItems[0].Tag : null;

        public IList SelectedObjects => SelectedItems.Cast<ListViewItem>().Select(i => i.Tag).ToList();

        public void SetObjects(IEnumerable models)
        {
            objects.Clear();
            if (models != null) objects.AddRange(models.Cast<object>());
            BuildList();
        }

        public void AddObject(object model)
        {
            objects.Add(model);
            BuildList();
        }

        public void RemoveObjects(ICollection models)
        {
            foreach (object model in models.Cast<object>().ToList()) objects.Remove(model);
            BuildList();
        }

        /// <summary>Shows the model's current values; it may move or vanish under the sort and filter.</summary>
        public void RefreshObject(object model) => BuildList();

        public void SelectObject(object model)
        {
            ListViewItem item = ItemOf(model);
            SelectedItems.Clear();
            if (item == null) return;
            item.Selected = true;
            item.Focused = true;
        }

        public void EnsureModelVisible(object model) => ItemOf(model)?.EnsureVisible();

        public OLVColumn GetColumn(int index) => (OLVColumn)Columns[index];

        ListViewItem ItemOf(object model) => Items.Cast<ListViewItem>().FirstOrDefault(i => Equals(i.Tag, model));

        List<OLVColumn> KnownColumns() => AllColumns.Count > 0 ? AllColumns.ToList() : Columns.OfType<OLVColumn>().ToList();

        bool IsChecked(object model)
        {
            if (BooleanCheckStateGetter != null) return BooleanCheckStateGetter(model);
            if (string.IsNullOrEmpty(CheckedAspectName)) return false;
            return Convert.ToBoolean(Munger.Get(model, CheckedAspectName) ?? false);
        }

        /// <summary>Fills the rows from the models: filter, then sort, keeping the selection.</summary>
        void BuildList()
        {
            IList selected = SelectedObjects;
            IEnumerable<object> shown = objects;
            if (useFiltering && modelFilter != null) shown = shown.Where(modelFilter.Filter);
            if (sortColumn != null && sortOrder != SortOrder.None)
                shown = sortOrder == SortOrder.Ascending ? shown.OrderBy(sortColumn.GetValue, AspectComparer.Instance)
                                                         : shown.OrderByDescending(sortColumn.GetValue, AspectComparer.Instance);
            building = true;
            BeginUpdate();
            try
            {
                Items.Clear();
                Items.AddRange(shown.Select(MakeItem).ToArray());
                foreach (ListViewItem item in Items) item.Selected = selected.Contains(item.Tag);
            }
            finally
            {
                EndUpdate();
                building = false;
            }
            SelectionChanged?.Invoke(this, EventArgs.Empty);
        }

        ListViewItem MakeItem(object model)
        {
            string[] texts = Columns.Count == 0 ? new[] { Convert.ToString(model) }
                : Enumerable.Range(0, Columns.Count).Select(i => GetColumn(i).GetStringValue(model)).ToArray();
            return new ListViewItem(texts) { Tag = model, Checked = CheckBoxes && IsChecked(model) };
        }

        void SortBy(OLVColumn column, SortOrder order)
        {
            sortColumn = column;
            sortOrder = order;
            BuildList();
        }

        /// <summary>Column visibility, order and widths and the sort, for RestoreState.</summary>
        public byte[] SaveState()
        {
            // The bytes are this stub's own layout of counts, column indexes, display indexes,
            // widths and sort. The real control writes a serialized state object, so state saved
            // by one cannot be read back by the other.
            List<OLVColumn> all = KnownColumns();
            var stream = new MemoryStream();
            var w = new BinaryWriter(stream);
            w.Write(all.Count);
            w.Write(Columns.Count);
            foreach (OLVColumn c in Columns)
            {
                w.Write(all.IndexOf(c));
                w.Write(c.DisplayIndex);
                w.Write(c.Width);
            }
            w.Write(all.IndexOf(sortColumn));
            w.Write((int)sortOrder);
            return stream.ToArray();
        }

        /// <summary>Applies what SaveState gave; False when it was saved for another set of columns.</summary>
        public bool RestoreState(byte[] state)
        {
            List<OLVColumn> all = KnownColumns();
            var r = new BinaryReader(new MemoryStream(state));
            if (r.ReadInt32() != all.Count) return false;
            int count = r.ReadInt32();
            var shown = new OLVColumn[count];
            var order = new int[count];
            var widths = new int[count];
            for (int i = 0; i < count; i++)
            {
                shown[i] = all[r.ReadInt32()];
                order[i] = r.ReadInt32();
                widths[i] = r.ReadInt32();
            }
            int sort = r.ReadInt32();
            sortColumn = sort >= 0 ? all[sort] : null;
            sortOrder = (SortOrder)r.ReadInt32();
            BeginUpdate();
            Columns.Clear();
            foreach (OLVColumn c in all) c.IsVisible = shown.Contains(c);
            Columns.AddRange(shown);
            for (int i = 0; i < count; i++) shown[i].Width = shown[i].Clamp(widths[i]);
            foreach (int i in Enumerable.Range(0, count).OrderBy(i => order[i])) shown[i].DisplayIndex = order[i];
            EndUpdate();
            BuildList();
            return true;
        }

        protected override void OnItemCheck(ItemCheckEventArgs ice)
        {
            if (!building && ice.Index >= 0 && ice.Index < Items.Count)
            {
                object model = Items[ice.Index].Tag;
                bool value = ice.NewValue != CheckState.Unchecked;
                if (BooleanCheckStatePutter != null) value = BooleanCheckStatePutter(model, value);
                else if (!string.IsNullOrEmpty(CheckedAspectName)) Munger.Put(model, CheckedAspectName, value);
                ice.NewValue = value ? CheckState.Checked : CheckState.Unchecked;
            }
            base.OnItemCheck(ice);
        }

        protected override void OnItemChecked(ItemCheckedEventArgs e)
        {
            if (!building) base.OnItemChecked(e);
        }

        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            base.OnSelectedIndexChanged(e);
            if (!building) SelectionChanged?.Invoke(this, e);
        }

        /// <summary>A click on a header sorts by it, ascending first, then toggles.</summary>
        protected override void OnColumnClick(ColumnClickEventArgs e)
        {
            base.OnColumnClick(e);
            OLVColumn column = GetColumn(e.Column);
            SortBy(column, column == sortColumn && sortOrder == SortOrder.Ascending ? SortOrder.Descending : SortOrder.Ascending);
        }

        protected override void OnColumnWidthChanged(ColumnWidthChangedEventArgs e)
        {
            var column = Columns[e.ColumnIndex] as OLVColumn;
            if (column != null && column.Clamp(column.Width) != column.Width)
            {
                column.Width = column.Clamp(column.Width);
                return;
            }
            base.OnColumnWidthChanged(e);
            if (column != null && !column.FillsFreeSpace) FillFreeSpace();
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            FillFreeSpace();
        }

        /// <summary>Columns that fill free space share what the other columns leave of the width.</summary>
        void FillFreeSpace()
        {
            if (initializing || filling) return;
            List<OLVColumn> fill = Columns.OfType<OLVColumn>().Where(c => c.FillsFreeSpace).ToList();
            if (fill.Count == 0) return;
            int free = ClientSize.Width - Columns.Cast<ColumnHeader>().Where(c => !fill.Contains(c)).Sum(c => c.Width);
            filling = true;
            foreach (OLVColumn c in fill) c.Width = c.Clamp(Math.Max(free / fill.Count, 20));
            filling = false;
        }

        /// <summary>F2 edits the first column's value of the focused row, when that column is editable.</summary>
        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            ListViewItem item = FocusedItem ?? (SelectedItems.Count > 0 ? SelectedItems[0] : null);
            // In this stub a click never starts an edit, whatever CellEditActivation holds. Any
            // mode but None only lets F2 edit the first column. The real control starts an edit on
            // a single or double click in those modes, and can edit cells in other columns too.
            if (e.KeyCode != Keys.F2 || CellEditActivation == CellEditActivateMode.None || item == null
                || Columns.Count == 0 || !GetColumn(0).IsEditable) return;
            LabelEdit = true;
            item.BeginEdit();
            e.Handled = true;
        }

        protected override void OnAfterLabelEdit(LabelEditEventArgs e)
        {
            LabelEdit = false;
            if (e.Label != null)
            {
                // A text that the aspect cannot take is refused.
                try { Munger.Put(Items[e.Item].Tag, GetColumn(0).AspectName, e.Label); }
                catch (Exception) { e.CancelEdit = true; }
            }
            base.OnAfterLabelEdit(e);
        }

        protected override void OnDrawColumnHeader(DrawListViewColumnHeaderEventArgs e)
        {
            e.DrawDefault = true;
            base.OnDrawColumnHeader(e);
        }

        protected override void OnDrawItem(DrawListViewItemEventArgs e)
        {
            e.DrawDefault = View != View.Details;
            base.OnDrawItem(e);
        }

        protected override void OnDrawSubItem(DrawListViewSubItemEventArgs e)
        {
            OLVColumn column = GetColumn(e.ColumnIndex);
            (column.Renderer ?? defaultRenderer ?? PlainRenderer).Render(e, this, column);
            base.OnDrawSubItem(e);
        }

        public void BeginInit() => initializing = true;

        public void EndInit()
        {
            initializing = false;
            foreach (OLVColumn c in Columns.OfType<OLVColumn>()) c.Width = c.Clamp(c.Width);
            FillFreeSpace();
        }

        sealed class AspectComparer : IComparer<object>
        {
            public static readonly AspectComparer Instance = new AspectComparer();

            public int Compare(object a, object b)
            {
                if (a == null || b == null) return (a == null ? 0 : 1) - (b == null ? 0 : 1);
                if (a is IComparable && a.GetType() == b.GetType()) return ((IComparable)a).CompareTo(b);
                return string.Compare(Convert.ToString(a), Convert.ToString(b), StringComparison.CurrentCultureIgnoreCase);
            }
        }
    }

    public class OLVColumn : ColumnHeader
    {
        /// <summary>Property, field or parameterless method of the model; a dotted path goes deeper.</summary>
        public string AspectName { get; set; }
        /// <summary>Gives the cell value instead of AspectName.</summary>
        public AspectGetterDelegate AspectGetter { get; set; }
        /// <summary>The cell shows the row's check box.</summary>
        public bool CheckBoxes { get; set; }
        public bool IsVisible { get; set; } = true;
        public bool IsEditable { get; set; } = true;
        public bool FillsFreeSpace { get; set; }
        public int MinimumWidth { get; set; } = -1;
        public int MaximumWidth { get; set; } = -1;
        public BaseRenderer Renderer { get; set; }
        // Options of the real control's editors, hyperlinks and groups; kept, not acted on.
        public bool AutoCompleteEditor { get; set; }
        public bool Hyperlink { get; set; }
        public bool UseInitialLetterForGroup { get; set; }

        public object GetValue(object model) => AspectGetter != null ? AspectGetter(model) : Munger.Get(model, AspectName);

        public string GetStringValue(object model) => Convert.ToString(GetValue(model));

        internal int Clamp(int width)
        {
            if (MinimumWidth >= 0 && width < MinimumWidth) width = MinimumWidth;
            if (MaximumWidth >= 0 && width > MaximumWidth) width = MaximumWidth;
            return width;
        }
    }

    public class TypedObjectListView<T>
    {
        readonly ObjectListView olv;

        public TypedObjectListView(ObjectListView olv)
        {
            this.olv = olv;
        }

        public IList<T> Objects => olv.Objects.Cast<T>().ToList();

        public T SelectedObject => (T)olv.SelectedObject;
    }

    /// <summary>Accepts the models that hold the text in the text of any shown column.</summary>
    public class TextMatchFilter : IModelFilter
    {
        readonly ObjectListView olv;
        readonly StringComparison comparison;

        public TextMatchFilter(ObjectListView olv, string text, StringComparison comparison)
        {
            this.olv = olv;
            Text = text;
            this.comparison = comparison;
        }

        internal string Text { get; }

        public bool Filter(object modelObject) => olv.Columns.OfType<OLVColumn>().Any(c => FindAll(c.GetStringValue(modelObject)).Any());

        /// <summary>Where the text starts in s, each match after the one before.</summary>
        internal IEnumerable<int> FindAll(string s)
        {
            if (string.IsNullOrEmpty(Text) || string.IsNullOrEmpty(s)) yield break;
            for (int i = s.IndexOf(Text, comparison); i >= 0; i = s.IndexOf(Text, i + Text.Length, comparison))
                yield return i;
        }
    }

    /// <summary>Draws a cell: background, the row's check box where the column has one, the text.</summary>
    public class BaseRenderer
    {
        const TextFormatFlags Flags = TextFormatFlags.NoPrefix | TextFormatFlags.NoPadding | TextFormatFlags.SingleLine;

        public bool UseGdiTextRendering { get; set; } = true;

        internal virtual bool CheckBoxOnly => false;

        internal void Render(DrawListViewSubItemEventArgs e, ObjectListView olv, OLVColumn column)
        {
            Rectangle r = e.Bounds;
            bool selected = e.Item.Selected;
            using (var back = new SolidBrush(selected ? SystemColors.Highlight : olv.BackColor))
                e.Graphics.FillRectangle(back, r);
            if (CheckBoxOnly || column.CheckBoxes || e.ColumnIndex == 0 && olv.CheckBoxes)
            {
                bool disabled = olv.RenderNonEditableCheckboxesAsDisabled && !column.IsEditable;
                CheckBoxState box = e.Item.Checked ? (disabled ? CheckBoxState.CheckedDisabled : CheckBoxState.CheckedNormal)
                                                   : (disabled ? CheckBoxState.UncheckedDisabled : CheckBoxState.UncheckedNormal);
                CheckBoxRenderer.DrawCheckBox(e.Graphics, new Point(r.X + 4, r.Y + (r.Height - 13) / 2), box);
                r.X += 20;
                r.Width -= 20;
            }
            else
            {
                r.X += 4;
                r.Width -= 4;
            }
            if (!CheckBoxOnly && r.Width > 0)
                DrawText(e.Graphics, r, olv.Font, e.SubItem.Text, selected ? SystemColors.HighlightText : olv.ForeColor);
        }

        protected virtual void DrawText(Graphics g, Rectangle r, Font font, string text, Color color)
        {
            if (UseGdiTextRendering)
            {
                TextRenderer.DrawText(g, text, font, r, color, Flags | TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
                return;
            }
            using (var brush = new SolidBrush(color))
            using (StringFormat format = Format())
                g.DrawString(text, font, brush, r, format);
        }

        protected static StringFormat Format()
        {
            var format = new StringFormat(StringFormat.GenericTypographic) { LineAlignment = StringAlignment.Center, Trimming = StringTrimming.EllipsisCharacter };
            format.FormatFlags |= StringFormatFlags.NoWrap;
            return format;
        }

        protected static int Measure(Graphics g, string text, Font font) =>
            TextRenderer.MeasureText(g, text, font, new Size(int.MaxValue, int.MaxValue), Flags).Width;
    }

    /// <summary>Draws the row's check state alone.</summary>
    public class CheckStateRenderer : BaseRenderer
    {
        internal override bool CheckBoxOnly => true;
    }

    /// <summary>Draws the text with the filter's matches marked.</summary>
    public class HighlightTextRenderer : BaseRenderer
    {
        static readonly Brush Mark = new SolidBrush(Color.FromArgb(255, 236, 130));

        public HighlightTextRenderer()
        {
        }

        public HighlightTextRenderer(TextMatchFilter filter)
        {
            Filter = filter;
        }

        public TextMatchFilter Filter { get; set; }

        protected override void DrawText(Graphics g, Rectangle r, Font font, string text, Color color)
        {
            int[] starts = Filter == null ? new int[0] : Filter.FindAll(text).ToArray();
            if (UseGdiTextRendering)
                foreach (int start in starts)
                {
                    int x = r.X + Measure(g, text.Substring(0, start), font);
                    int width = Math.Min(Measure(g, text.Substring(start, Filter.Text.Length), font), r.Right - x);
                    if (width > 0) g.FillRectangle(Mark, x, r.Y + 1, width, r.Height - 2);
                }
            else if (starts.Length > 0)
                using (StringFormat format = Format())
                {
                    // GDI+ measures at most 32 ranges at a time.
                    format.SetMeasurableCharacterRanges(starts.Take(32).Select(i => new CharacterRange(i, Filter.Text.Length)).ToArray());
                    foreach (Region region in g.MeasureCharacterRanges(text, font, r, format)) g.FillRegion(Mark, region);
                }
            base.DrawText(g, r, font, text, color);
        }
    }

    /// <summary>Reads and writes a model's aspect by name through reflection.</summary>
    static class Munger
    {
        public static object Get(object model, string path)
        {
            if (string.IsNullOrEmpty(path)) return null;
            foreach (string name in path.Split('.'))
            {
                if (model == null) return null;
                Type t = model.GetType();
                var property = t.GetProperty(name);
                var field = t.GetField(name);
                var method = t.GetMethod(name, Type.EmptyTypes);
                model = property != null ? property.GetValue(model, null)
                      : field != null ? field.GetValue(model)
                      : method?.Invoke(model, null);
            }
            return model;
        }

        public static void Put(object model, string path, object value)
        {
            int dot = path.LastIndexOf('.');
            if (dot > 0)
            {
                model = Get(model, path.Substring(0, dot));
                path = path.Substring(dot + 1);
            }
            var property = model.GetType().GetProperty(path);
            if (property != null)
            {
                property.SetValue(model, Convert.ChangeType(value, Nullable.GetUnderlyingType(property.PropertyType) ?? property.PropertyType), null);
                return;
            }
            var field = model.GetType().GetField(path) ?? throw new MissingMemberException(model.GetType().Name, path);
            field.SetValue(model, Convert.ChangeType(value, field.FieldType));
        }
    }
}
