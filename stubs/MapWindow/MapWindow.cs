// Stand-in for the MapWindow 4 host program (a whole GIS program, not rebuilt here): a plain window that does the
// host's part for its plug-ins and no more. It loads every IPlugin from Plugins/lorvobex beside its exe, builds its
// menu from their AddMenu calls and sends clicks to ItemClicked, lists the shapefiles and images named on the command
// line or added through Layers.Add, and keeps the selection and the view extents that the plug-ins read and set.
// It draws no map: the map control is the AxMap stand-in.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using MapWindow.Interfaces;
using View = MapWindow.Interfaces.View;

namespace MapWindow
{
    public class MainForm : Form, IMapWin, Layers, View, SelectedShapes, Menus, Toolbar, Project
    {
        [STAThread]
        public static void Main(string[] args)
        {
            Application.EnableVisualStyles();
            Application.ThreadException += (s, e) => MessageBox.Show(e.Exception.Message, "Plug-in error");
            var form = new MainForm();
            form.LoadPlugins(Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "Plugins", "lorvobex"));
            foreach (var path in args) form.Add(path);
            Application.Run(form);
        }

        public readonly List<IPlugin> Plugins = new List<IPlugin>();
        private readonly Dictionary<int, HostLayer> layers = new Dictionary<int, HostLayer>();
        private readonly Dictionary<string, ToolStripMenuItem> menuItems = new Dictionary<string, ToolStripMenuItem>();
        private readonly List<int> selected = new List<int>();
        private readonly MenuStrip menu = new MenuStrip();
        private readonly ListBox legend = new ListBox { Dock = DockStyle.Left, Width = 200 };
        private readonly AxMapWinGIS.AxMap map = new AxMapWinGIS.AxMap { Dock = DockStyle.Fill, BackColor = Color.White };
        private readonly StatusStrip status = new StatusStrip();
        private readonly ToolStripStatusLabel statusText = new ToolStripStatusLabel();
        private int nextHandle, currentLayer = -1, locks;

        public MainForm()
        {
            Text = "MapWindow (stand-in)";
            ClientSize = new Size(800, 500);
            status.Items.Add(statusText);
            Controls.Add(map);
            Controls.Add(legend);
            Controls.Add(status);
            Controls.Add(menu);
            MainMenuStrip = menu;
            legend.SelectedIndexChanged += (s, e) =>
            {
                if (legend.SelectedItem is HostLayer layer && layer.Handle != currentLayer)
                {
                    CurrentLayer = layer.Handle;
                    foreach (var p in Plugins) p.LayerSelected(layer.Handle);
                }
            };
            FormClosing += (s, e) => { foreach (var p in Plugins) p.Terminate(); };
        }

        public void LoadPlugins(string folder)
        {
            if (!Directory.Exists(folder)) return;
            // The plug-ins' own dependencies are found in their folder.
            AppDomain.CurrentDomain.AssemblyResolve += (s, e) =>
            {
                string dll = Path.Combine(folder, new AssemblyName(e.Name).Name + ".dll");
                return File.Exists(dll) ? Assembly.LoadFrom(dll) : null;
            };
            var loaded = AppDomain.CurrentDomain.GetAssemblies().Select(a => a.GetName().Name).ToList();
            foreach (var dll in Directory.GetFiles(folder, "*.dll").Where(d => !loaded.Contains(Path.GetFileNameWithoutExtension(d))))
            {
                Type[] types;
                try { types = Assembly.LoadFrom(dll).GetTypes(); } catch (Exception) { continue; }
                foreach (var t in types.Where(t => typeof(IPlugin).IsAssignableFrom(t) && !t.IsAbstract && !t.IsInterface))
                {
                    var plugin = (IPlugin)Activator.CreateInstance(t);
                    Plugins.Add(plugin);
                    plugin.Initialize(this, Handle.ToInt32());
                }
            }
        }

        private void ShowStatus()
        {
            var e = map.Extents;
            statusText.Text = string.Format("{0} selected   extents {1:0.######}, {2:0.######} to {3:0.######}, {4:0.######}", selected.Count, e.xMin, e.yMin, e.xMax, e.yMax);
        }

        // IMapWin
        public Layers Layers => this;
        public View View => this;
        public Menus Menus => this;
        public Toolbar Toolbar => this;
        public Project Project => this;
        public object GetOCX => map;
        public override void Refresh() { ShowStatus(); base.Refresh(); }

        // Project
        /// <summary>The first layer's .prj text, or WGS84 longitude/latitude without one.</summary>
        public string ProjectProjection { get; set; } = "";

        // Layers
        public Layer this[int LayerHandle] => layers[LayerHandle];
        public int CurrentLayer
        {
            get => currentLayer;
            set
            {
                if (value != currentLayer) selected.Clear();
                currentLayer = value;
                legend.SelectedItem = layers[value];
                ShowStatus();
            }
        }

        public Layer Add(object newLayer)
        {
            if (newLayer is string path)
            {
                if (Path.GetExtension(path).ToLowerInvariant() == ".shp")
                {
                    var sf = new MapWinGIS.Shapefile();
                    sf.Open(path);
                    newLayer = sf;
                }
                else
                {
                    var img = new MapWinGIS.Image();
                    img.Open(path);
                    newLayer = img;
                }
            }
            var layer = new HostLayer(nextHandle++, newLayer);
            layers.Add(layer.Handle, layer);
            legend.Items.Add(layer);
            if (layers.Count == 1)
            {
                var sf = newLayer as MapWinGIS.Shapefile;
                ProjectProjection = sf != null && sf.Projection.Trim() != "" ? sf.Projection : "+proj=longlat +ellps=WGS84 +datum=WGS84 +no_defs";
                map.Extents = layer.FullExtents();
            }
            foreach (var p in Plugins) p.LayersAdded(new Layer[] { layer });
            CurrentLayer = layer.Handle;
            return layer;
        }

        // View
        public SelectedShapes SelectedShapes => this;
        public Color SelectColor { get; set; } = Color.Yellow;
        public MapWinGIS.Extents Extents
        {
            get => map.Extents;
            set { map.Extents = value; ShowStatus(); foreach (var p in Plugins) p.MapExtentsChanged(); }
        }
        public double ExtentPad { get; set; } = 0.05;
        /// <summary>
        /// Locks are only counted, and the unlock that brings them back to zero refreshes just the
        /// status line, since nothing is drawn to hold back as MapWindow does.
        /// </summary>
        public void LockMap() => locks++;
        public void UnlockMap() { locks--; if (locks == 0) ShowStatus(); }

        // SelectedShapes
        SelectedShape SelectedShapes.this[int Index] => new HostSelectedShape(selected[Index], layers[currentLayer].Shapefile);
        public int NumSelected => selected.Count;
        /// <summary>
        /// The SelectColor argument is ignored and only the index is kept, unlike MapWindow, which
        /// draws the selected shape in that colour; any index is accepted and true is returned
        /// every time.
        /// </summary>
        public bool AddByIndex(int Index, Color SelectColor)
        {
            if (!selected.Contains(Index)) selected.Add(Index);
            if (locks == 0) ShowStatus();
            return true;
        }
        public void ClearSelectedShapes() { selected.Clear(); ShowStatus(); }

        // Menus
        public MapWindow.Interfaces.MenuItem AddMenu(string Name) => AddMenu(Name, null);
        public MapWindow.Interfaces.MenuItem AddMenu(string Name, string ParentMenu)
        {
            var item = new ToolStripMenuItem(Name) { Name = Name };
            item.Click += (s, e) =>
            {
                if (item.HasDropDownItems) return;
                bool handled = false;
                foreach (var p in Plugins) p.ItemClicked(Name, ref handled);
            };
            if (ParentMenu != null && menuItems.TryGetValue(ParentMenu, out var parent)) parent.DropDownItems.Add(item);
            else menu.Items.Add(item);
            menuItems[Name] = item;
            return new HostMenuItem(item);
        }

        // Toolbar
        public bool RemoveButton(string Name) => false;
    }

    public class HostMenuItem : MapWindow.Interfaces.MenuItem
    {
        private readonly ToolStripMenuItem item;
        private bool beginsGroup;
        public HostMenuItem(ToolStripMenuItem item) { this.item = item; }
        public string Text { get => item.Text; set => item.Text = value; }
        public string Category { get; set; }
        public bool Enabled { get => item.Enabled; set => item.Enabled = value; }
        public bool BeginsGroup
        {
            get => beginsGroup;
            set
            {
                var owner = item.Owner;
                if (value && !beginsGroup && owner != null) owner.Items.Insert(owner.Items.IndexOf(item), new ToolStripSeparator());
                beginsGroup = value;
            }
        }
    }

    public class HostSelectedShape : SelectedShape
    {
        private readonly MapWinGIS.Shapefile sf;
        public HostSelectedShape(int index, MapWinGIS.Shapefile sf) { ShapeIndex = index; this.sf = sf; }
        public int ShapeIndex { get; }
        public MapWinGIS.Extents Extents => sf.Shape(ShapeIndex).Extents;
    }

    /// <summary>A layer with one colour for all its shapes.</summary>
    public class HostLayer : Layer, Shapes
    {
        private static readonly Color[] palette = { Color.SteelBlue, Color.IndianRed, Color.SeaGreen, Color.Goldenrod };
        private readonly object content;
        private readonly Dictionary<int, HostShape> shapes = new Dictionary<int, HostShape>();

        public HostLayer(int handle, object content)
        {
            Handle = handle;
            this.content = content;
            Visible = true;
            DrawFill = true;
            ShapeLayerFillTransparency = 1;
            var blank = new MapWinGIS.Image { Picture = new Bitmap(16, 16) };
            UserPointType = blank;
        }

        public MapWinGIS.Shapefile Shapefile => content as MapWinGIS.Shapefile;
        public int Handle { get; }
        public eLayerType LayerType
        {
            get
            {
                if (Shapefile == null) return eLayerType.Image;
                switch ((int)Shapefile.ShapefileType % 10)
                {
                    case 1: case 8: return eLayerType.PointShapefile;
                    case 3: return eLayerType.LineShapefile;
                    case 5: return eLayerType.PolygonShapefile;
                    default: return eLayerType.Invalid;
                }
            }
        }
        public bool Visible { get; set; }
        public object GetObject() => content;
        public Shapes Shapes => this;
        public float ShapeLayerFillTransparency { get; set; }
        public bool DrawFill { get; set; }
        /// <summary>
        /// Fixed at zero because no point image list is kept, unlike MapWindow, which counts the
        /// images the layer holds.
        /// </summary>
        public int UserPointImageListCount => 0;
        public MapWinGIS.Image UserPointImageListItem(long ImageIndex) => UserPointType;
        public MapWinGIS.Image UserPointType { get; set; }
        public object ColoringScheme { get; set; } = new MapWinGIS.ShapefileColorScheme();
        /// <summary>
        /// Loads nothing and returns false every time, unlike MapWindow, which applies the display
        /// settings saved in that file to the layer.
        /// </summary>
        public bool LoadShapeLayerProps(string LoadFromFilename) => false;

        public Shape this[int Index]
        {
            get
            {
                if (!shapes.TryGetValue(Index, out var s))
                    shapes[Index] = s = new HostShape { Color = palette[Handle % palette.Length], OutlineColor = Color.Black, LineOrPointSize = 1, DrawFill = DrawFill };
                return s;
            }
        }

        public MapWinGIS.Extents FullExtents()
        {
            var e = new MapWinGIS.Extents();
            if (content is MapWinGIS.Image img)
                e.SetBounds(img.XllCenter, img.YllCenter, 0, img.XllCenter + img.dX * img.Width, img.YllCenter + img.dY * img.Height, 0);
            else if (Shapefile.NumShapes > 0)
            {
                var all = Enumerable.Range(0, Shapefile.NumShapes).Select(i => Shapefile.Shape(i)).Where(s => s.numPoints > 0).Select(s => s.Extents).ToList();
                e.SetBounds(all.Min(x => x.xMin), all.Min(x => x.yMin), 0, all.Max(x => x.xMax), all.Max(x => x.yMax), 0);
            }
            return e;
        }

        public override string ToString() => Shapefile != null ? Path.GetFileName(Shapefile.Filename) : Path.GetFileName(((MapWinGIS.Image)content).Filename);
    }

    public class HostShape : Shape
    {
        public Color Color { get; set; }
        public Color OutlineColor { get; set; }
        public MapWinGIS.tkPointType PointType { get; set; }
        public float LineOrPointSize { get; set; }
        public int ShapePointImageListID { get; set; }
        public bool DrawFill { get; set; }
    }
}
