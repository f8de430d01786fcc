using System.Collections.Specialized;
using System.Globalization;

namespace LorvoBex.MapWinShapeHandler
{
	/// <summary>
    /// Provides reprojection and conversion of shape points
    /// into coordinate strings as required for KML export.
    /// </summary>
    public class ShapeHandler
    {
        #region Reprojection Params

        /// <summary>
        /// Static, so projection info set through any instance applies to every ShapeHandler; once
        /// set, reprojection stays on, because nothing shown clears it.
        /// </summary>
        private static string srcProj, destProj;
        private static bool reproject;

        public void SetProjectionInfo(string srcP, string destP)
        {
            srcProj = srcP;
            destProj = destP;
            reproject = true;
        }

        public void ReProjectPoint(ref double x, ref double y)
        {
            MapWinGeoProc.SpatialReference.ProjectPoint(ref x, ref y, srcProj, destProj);
        }

        public void ReProjectPoint(ref double x, ref double y, string srcProjection, string destProjection)
        {
            MapWinGeoProc.SpatialReference.ProjectPoint(ref x, ref y, srcProjection, destProjection);
        }
        
        #endregion

        //return a string collection with the points as required for KML export, one entry per part
        public StringCollection MultiGeometryPoly(MapWinGIS.Shape shp, double height, bool IsMetric)
        {
            StringCollection retVal = new StringCollection();

            //system decimal seperator can change elsewhere
            NumberFormatInfo nfi = new CultureInfo("en-US", false).NumberFormat;
            // Fixes the decimal point so the coordinate text is the same whatever the thread
            // culture is.
            nfi.NumberDecimalSeparator = ".";

            // Read once so every point of this shape uses the same choice.
            bool reproject = ShapeHandler.reproject;

            int numpts, numparts;
            numpts = shp.numPoints;
            numparts = shp.NumParts;
            double px, py, ptZ = 0;
            string lon, lat;
            string coordText = "";

            // A shape with zero or one part gives a single string, which is empty when there are
            // no points.
            if (numparts > 1)
            {
                int i, j;
                for (int g = 0; g <= numparts - 1; g++)
                {
                    i = shp.get_Part(g);

                    // A part runs from its start index up to one before the next part's start, and
                    // the last part runs to the last point, e.g. starts 0 and 5 in 9 points give
                    // 0..4 and 5..8.
                    if (g < numparts - 1)  //not the last part
                        j = shp.get_Part(g + 1) - 1;
                    else                    //last part
                        j = numpts - 1;

                    for (int k = j; k >= i; k--) //reverse order is correct for kml
                    {
                        MapWinGIS.Point mapPt = shp.get_Point(k);

                        px = mapPt.x;
                        py = mapPt.y;

                        if (reproject)
                            ReProjectPoint(ref px, ref py);

                        // A negative height means the Z of each point is used; zero or more is a
                        // fixed height for all points.
                        if (height < 0)
                        {
                            ptZ = mapPt.Z;
                            if (IsMetric == false)
                                ptZ = ptZ / 3.2808399;
                        }
                        else
                        {
                            ptZ = height;
                            if (IsMetric == false)
                                ptZ = ptZ / 3.2808399;
                        }

                        // "0.#############" keeps the leading zero, so 0.5 gives "0.5" and 0
                        // gives "0"; up to 13 decimals are kept.
                        lon = px.ToString("0.#############", nfi);
                        lat = py.ToString("0.#############", nfi);

                        //the actual coordinate triple, don't forget the decimal point or the last space !!
                        coordText = coordText +
                            lon;
                        coordText = coordText + "," +
                            lat;
                        coordText = coordText + "," +
                            ptZ.ToString(nfi) + " ";
                    }   //for k loop

                    // Gives one string per part, each triple followed by a space, the last one
                    // included.
                    retVal.Add(coordText);
                    coordText = ""; //start new
                }   //for g loop
            } //if numparts loop
            else  //single part
            {
                for (int k = numpts - 1; k > -1; k--) //reverse order is correct for kml
                {
                    MapWinGIS.Point mapPt = shp.get_Point(k);

                    px = mapPt.x;
                    py = mapPt.y;
                    ptZ = mapPt.Z;

                    if (reproject)
                        ReProjectPoint(ref px, ref py);

                    if (height < 0)
                    {
                        ptZ = mapPt.Z;
                        // The last point, written first here, takes the Z of point 0, so a closed
                        // ring starts and ends at the same height.
                        if (k == shp.numPoints - 1)
                        {
                            ptZ = shp.get_Point(0).Z;
                        }
                        if (IsMetric == false)
                            ptZ = ptZ / 3.2808399;
                    }
                    else
                    {
                        ptZ = height;
                        if (IsMetric == false)
                            ptZ = ptZ / 3.2808399;
                    }

                    lon = px.ToString("0.#############", nfi);
                    lat = py.ToString("0.#############", nfi);

                    coordText = coordText +
                        lon;
                    coordText = coordText + "," +
                        lat;
                    coordText = coordText + "," +
                        ptZ.ToString(nfi) + " ";
                }

                retVal.Add(coordText);
                coordText = ""; //start new
            }

            return retVal;
        }
    }
}
