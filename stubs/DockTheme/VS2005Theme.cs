// Stand-in for the DockPanelSuite VS2005 theme (NuGet ThemeVS2005, not served) and for the static
// TextFont fields of DockPanelSuite 2.x's VS2005AutoHideStrip/VS2005DockPaneCaption/VS2005DockPaneStrip
// that XScreen.Core's Globals sets. DockPanelSuite 3.1.1 shows no content until DockPanel.Theme is set
// to a theme whose factories are all present; this one paints strips, captions and auto-hide tabs plainly.
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace WeifenLuo.WinFormsUI.Docking
{
    public class VS2005Theme : ThemeBase
    {
        public VS2005Theme()
        {
            Extender.AutoHideStripFactory = new Factory();
            Extender.AutoHideWindowFactory = new Factory();
            Extender.DockIndicatorFactory = new Factory();
            Extender.DockOutlineFactory = new Factory();
            Extender.DockPaneCaptionFactory = new Factory();
            Extender.DockPaneSplitterControlFactory = new Factory();
            Extender.DockPaneStripFactory = new Factory();
            Extender.DockWindowFactory = new Factory();
            Extender.PaneIndicatorFactory = new Factory();
            Extender.PanelIndicatorFactory = new Factory();
            Extender.WindowSplitterControlFactory = new Factory();
        }

        internal static Font FontOr(Font f) { return f ?? SystemFonts.MenuFont; }

        private class Factory : DockPanelExtender.IAutoHideStripFactory, DockPanelExtender.IAutoHideWindowFactory,
            DockPanelExtender.IDockIndicatorFactory, DockPanelExtender.IDockOutlineFactory, DockPanelExtender.IDockPaneCaptionFactory,
            DockPanelExtender.IDockPaneSplitterControlFactory, DockPanelExtender.IDockPaneStripFactory, DockPanelExtender.IDockWindowFactory,
            DockPanelExtender.IPaneIndicatorFactory, DockPanelExtender.IPanelIndicatorFactory, DockPanelExtender.IWindowSplitterControlFactory
        {
            public AutoHideStripBase CreateAutoHideStrip(DockPanel panel) { return new VS2005AutoHideStrip(panel); }
            public DockPanel.AutoHideWindowControl CreateAutoHideWindow(DockPanel panel) { return new DockPanel.AutoHideWindowControl(panel); }
            public DockPanel.DockDragHandler.DockIndicator CreateDockIndicator(DockPanel.DockDragHandler h) { return new DockPanel.DockDragHandler.DockIndicator(h); }
            public DockOutlineBase CreateDockOutline() { return new PlainOutline(); }
            public DockPaneCaptionBase CreateDockPaneCaption(DockPane pane) { return new VS2005DockPaneCaption(pane); }
            public DockPane.SplitterControlBase CreateSplitterControl(DockPane pane) { return new DockPane.SplitterControlBase(pane); }
            public DockPaneStripBase CreateDockPaneStrip(DockPane pane) { return new VS2005DockPaneStrip(pane); }
            public DockWindow CreateDockWindow(DockPanel dockPanel, DockState dockState) { return new PlainDockWindow(dockPanel, dockState); }
            public DockPanel.IPaneIndicator CreatePaneIndicator(ThemeBase theme) { return new Indicator(); }
            public DockPanel.IPanelIndicator CreatePanelIndicator(DockStyle style, ThemeBase theme) { return new Indicator { Dock = style }; }
            public SplitterBase CreateSplitterControl(ISplitterHost host) { return new SplitterBase(); }
        }

        // Drop target shown while dragging: a plain square that answers with the side it stands for.
        private class Indicator : Panel, DockPanel.IPaneIndicator, DockPanel.IPanelIndicator
        {
            private DockStyle _dock = DockStyle.Fill;
            public Indicator() { Size = new Size(24, 24); BackColor = SystemColors.Highlight; }
            public new DockStyle Dock { get { return _dock; } set { _dock = value; } }
            public DockStyle Status { get; set; }
            public GraphicsPath DisplayingGraphicsPath
            {
                get { var p = new GraphicsPath(); p.AddRectangle(ClientRectangle); return p; }
            }
            public DockStyle HitTest(Point pt)
            {
                return Visible && RectangleToScreen(ClientRectangle).Contains(pt) ? _dock : DockStyle.None;
            }
        }

        private class PlainDockWindow : DockWindow
        {
            public PlainDockWindow(DockPanel dockPanel, DockState dockState) : base(dockPanel, dockState) { }
        }

        private class PlainOutline : DockOutlineBase
        {
            protected override void OnShow() { }
            protected override void OnClose() { }
        }
    }

    [System.ComponentModel.ToolboxItem(false)]
    public class VS2005DockPaneStrip : DockPaneStripBase
    {
        public static Font TextFont;

        public VS2005DockPaneStrip(DockPane pane) : base(pane)
        {
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
        }

        protected override int MeasureHeight()
        {
            if (Appearance == DockPane.AppearanceStyle.ToolWindow && (DockPane.IsAutoHide || Tabs.Count <= 1))
                return 0;
            return VS2005Theme.FontOr(TextFont).Height + 8;
        }

        protected override Rectangle GetTabBounds(Tab tab)
        {
            int x = 0;
            using (var g = CreateGraphics())
                foreach (Tab t in Tabs)
                {
                    int w = TextRenderer.MeasureText(g, t.Content.DockHandler.TabText, VS2005Theme.FontOr(TextFont)).Width + 12;
                    if (t.Content == tab.Content) return new Rectangle(x, 0, w, Height);
                    x += w;
                }
            return Rectangle.Empty;
        }

        protected override int HitTest(Point point)
        {
            for (int i = 0; i < Tabs.Count; i++)
                if (GetTabBounds(Tabs[i]).Contains(point)) return i;
            return -1;
        }

        public override GraphicsPath GetOutline(int index)
        {
            var path = new GraphicsPath();
            path.AddRectangle(RectangleToScreen(GetTabBounds(Tabs[index])));
            return path;
        }

        protected override void EnsureTabVisible(IDockContent content) { Invalidate(); }

        protected override void OnPaint(PaintEventArgs e)
        {
            e.Graphics.Clear(SystemColors.Control);
            foreach (Tab t in Tabs)
            {
                var r = GetTabBounds(t);
                bool active = t.Content == DockPane.ActiveContent;
                e.Graphics.FillRectangle(active ? SystemBrushes.Window : SystemBrushes.ControlLight, r);
                e.Graphics.DrawRectangle(SystemPens.ControlDark, r.X, r.Y, r.Width - 1, r.Height - 1);
                TextRenderer.DrawText(e.Graphics, t.Content.DockHandler.TabText, VS2005Theme.FontOr(TextFont), r, SystemColors.ControlText);
            }
        }
    }

    [System.ComponentModel.ToolboxItem(false)]
    public class VS2005DockPaneCaption : DockPaneCaptionBase
    {
        public static Font TextFont;

        public VS2005DockPaneCaption(DockPane pane) : base(pane)
        {
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
        }

        protected override int MeasureHeight() { return VS2005Theme.FontOr(TextFont).Height + 6; }

        protected override void OnPaint(PaintEventArgs e)
        {
            bool active = DockPane.IsActivated;
            e.Graphics.Clear(active ? SystemColors.ActiveCaption : SystemColors.InactiveCaption);
            TextRenderer.DrawText(e.Graphics, DockPane.CaptionText, VS2005Theme.FontOr(TextFont), ClientRectangle,
                active ? SystemColors.ActiveCaptionText : SystemColors.InactiveCaptionText, TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
        }

        protected override void OnRefreshChanges() { Invalidate(); }
    }

    [System.ComponentModel.ToolboxItem(false)]
    public class VS2005AutoHideStrip : AutoHideStripBase
    {
        public static Font TextFont;

        public VS2005AutoHideStrip(DockPanel panel) : base(panel)
        {
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
            // Under Mono the strip's Region does not cut its window, so the full-size strip would hide the
            // dock windows behind it: keep it at the back of the panel.
            panel.Layout += (s, e) => { if (Parent != null && Parent.Controls.GetChildIndex(this) < Parent.Controls.Count - 1) SendToBack(); };
        }

        protected override int MeasureHeight() { return VS2005Theme.FontOr(TextFont).Height + 8; }

        // Tabs of the four sides, laid end to end along each side's strip.
        private List<KeyValuePair<Tab, Rectangle>> Layout()
        {
            var list = new List<KeyValuePair<Tab, Rectangle>>();
            using (var g = CreateGraphics())
                foreach (DockState s in new[] { DockState.DockLeftAutoHide, DockState.DockRightAutoHide, DockState.DockTopAutoHide, DockState.DockBottomAutoHide })
                {
                    Rectangle strip = GetTabStripRectangle(s);
                    bool vertical = s == DockState.DockLeftAutoHide || s == DockState.DockRightAutoHide;
                    int pos = vertical ? strip.Top : strip.Left;
                    foreach (Pane pane in GetPanes(s))
                        foreach (Tab tab in pane.AutoHideTabs)
                        {
                            int len = TextRenderer.MeasureText(g, tab.Content.DockHandler.TabText, VS2005Theme.FontOr(TextFont)).Width + 12;
                            var r = vertical ? new Rectangle(strip.Left, pos, strip.Width, len) : new Rectangle(pos, strip.Top, len, strip.Height);
                            list.Add(new KeyValuePair<Tab, Rectangle>(tab, r));
                            pos += len + 2;
                        }
                }
            return list;
        }

        protected override Rectangle GetTabBounds(Tab tab)
        {
            foreach (var kv in Layout())
                if (kv.Key.Content == tab.Content) return kv.Value;
            return Rectangle.Empty;
        }

        protected override IDockContent HitTest(Point point)
        {
            foreach (var kv in Layout())
                if (kv.Value.Contains(point)) return kv.Key.Content;
            return null;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            e.Graphics.Clear(SystemColors.ControlLight);
            foreach (var kv in Layout())
            {
                var r = kv.Value;
                e.Graphics.FillRectangle(SystemBrushes.Control, r);
                e.Graphics.DrawRectangle(SystemPens.ControlDark, r.X, r.Y, r.Width - 1, r.Height - 1);
                using (var sf = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center })
                {
                    if (r.Height > r.Width) sf.FormatFlags = StringFormatFlags.DirectionVertical;
                    e.Graphics.DrawString(kv.Key.Content.DockHandler.TabText, VS2005Theme.FontOr(TextFont), SystemBrushes.ControlText, r, sf);
                }
            }
        }

        protected override void OnRefreshChanges() { Invalidate(); }
    }
}
