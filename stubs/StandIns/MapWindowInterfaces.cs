// Stand-in for MapWindow.Interfaces, the interface assembly of the MapWindow 4 host (not to be had here):
// only the types and members that LorvoBex names. The host stand-in (stubs/MapWindow) implements them.
using System.Drawing;

namespace MapWindow.Interfaces
{
    /// <summary>
    /// Declares the plugin contract and the host surface a plugin works against: an IPlugin
    /// receives an IMapWin in Initialize and through it reaches the layers, the map view and its
    /// selected shapes, the menus, the toolbar and the project projection. IPlugin's other members
    /// are notifications for clicks, legend and map mouse events, layer changes, extent changes and
    /// project loading or saving, several of which take a ref Handled flag.
    /// </summary>
    public enum eLayerType { Invalid, Image, LineShapefile, PointShapefile, PolygonShapefile }
    public enum ClickLocation { None, Layer, Group }
    public class SelectInfo { }

    public interface IPlugin
    {
        string Author { get; }
        string BuildDate { get; }
        string Description { get; }
        string Name { get; }
        string SerialNumber { get; }
        string Version { get; }
        void Initialize(IMapWin MapWin, int ParentHandle);
        void Terminate();
        void ItemClicked(string ItemName, ref bool Handled);
        void LayerRemoved(int Handle);
        void LayersAdded(Layer[] Layers);
        void LayersCleared();
        void LayerSelected(int Handle);
        void LegendDoubleClick(int Handle, ClickLocation Location, ref bool Handled);
        void LegendMouseDown(int Handle, int Button, ClickLocation Location, ref bool Handled);
        void LegendMouseUp(int Handle, int Button, ClickLocation Location, ref bool Handled);
        void MapDragFinished(Rectangle Bounds, ref bool Handled);
        void MapExtentsChanged();
        void MapMouseDown(int Button, int Shift, int x, int y, ref bool Handled);
        void MapMouseMove(int ScreenX, int ScreenY, ref bool Handled);
        void MapMouseUp(int Button, int Shift, int x, int y, ref bool Handled);
        void Message(string msg, ref bool Handled);
        void ProjectLoading(string ProjectFile, string SettingsString);
        void ProjectSaving(string ProjectFile, ref string SettingsString);
        void ShapesSelected(int Handle, SelectInfo SelectInfo);
    }

    public interface IMapWin
    {
        Layers Layers { get; }
        View View { get; }
        Menus Menus { get; }
        Toolbar Toolbar { get; }
        Project Project { get; }
        object GetOCX { get; }
        void Refresh();
    }

    public interface Project { string ProjectProjection { get; set; } }

    public interface Layers
    {
        Layer this[int LayerHandle] { get; }
        int CurrentLayer { get; set; }
        /// <summary>Adds a MapWinGIS.Shapefile, a MapWinGIS.Image or a file path.</summary>
        Layer Add(object newLayer);
    }

    public interface Layer
    {
        int Handle { get; }
        eLayerType LayerType { get; }
        bool Visible { get; set; }
        object GetObject();
        Shapes Shapes { get; }
        float ShapeLayerFillTransparency { get; set; }
        bool DrawFill { get; set; }
        int UserPointImageListCount { get; }
        MapWinGIS.Image UserPointImageListItem(long ImageIndex);
        MapWinGIS.Image UserPointType { get; set; }
        object ColoringScheme { get; set; }
        bool LoadShapeLayerProps(string LoadFromFilename);
    }

    public interface Shapes { Shape this[int Index] { get; } }

    public interface Shape
    {
        Color Color { get; set; }
        Color OutlineColor { get; set; }
        MapWinGIS.tkPointType PointType { get; set; }
        float LineOrPointSize { get; set; }
        int ShapePointImageListID { get; set; }
        bool DrawFill { get; set; }
    }

    public interface View
    {
        SelectedShapes SelectedShapes { get; }
        Color SelectColor { get; set; }
        MapWinGIS.Extents Extents { get; set; }
        double ExtentPad { get; set; }
        void LockMap();
        void UnlockMap();
        void ClearSelectedShapes();
    }

    public interface SelectedShapes
    {
        SelectedShape this[int Index] { get; }
        int NumSelected { get; }
        bool AddByIndex(int Index, Color SelectColor);
        void ClearSelectedShapes();
    }

    public interface SelectedShape { int ShapeIndex { get; } MapWinGIS.Extents Extents { get; } }

    public interface Menus
    {
        MenuItem AddMenu(string Name);
        MenuItem AddMenu(string Name, string ParentMenu);
    }

    public interface MenuItem { string Text { get; set; } string Category { get; set; } bool Enabled { get; set; } bool BeginsGroup { get; set; } }

    public interface Toolbar { bool RemoveButton(string Name); }
    public interface ToolbarButton { }
}
