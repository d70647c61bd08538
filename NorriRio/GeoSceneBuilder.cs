/*
 * Turns a GeometryDataSet into a Scene of one Face per area row and per opening row whose geometry
 * row has triangle data and is not marked deleted. An opening is also dropped when its area's
 * geometry row is marked deleted. Each face gets its triangles and contours from the deserialized
 * point lists, plus its colour, normal and 3D visibility.
 */
namespace NorriRio
{
  using GeometryDB;
  using SharpGL;
  using System.Collections;
  using System.Collections.Generic;
  using System.Drawing;
  using System.Windows.Media.Media3D;

  public class GeoSceneBuilder
  {
    private GeometryDataSet geo;

    public GeoSceneBuilder(GeometryDataSet dataset)
    {
      this.geo = dataset;
    }

    public Scene BuildScene()
    {
      List<SceneElement> elements = new List<SceneElement>();
      foreach (GeometryDataSet.AreasRow area in this.geo.Areas)
      {
        // Any exception while reading an area's geometry row or its triangle column skips that
        // area, just like an area without triangles.
        try
        {
          if (area.GeoPropertiesRow.IsTriangs3DNull())
            continue;
        }
        catch
        {
          continue;
        }
        if (!area.GeoPropertiesRow.Deleted)
          elements.Add(this.GetElementFromGeoProperty(area.GeoPropertiesRow));
      }
      foreach (GeometryDataSet.OpeningsRow opening in this.geo.Openings)
      {
        if (opening.GeoPropertiesRow != null && !opening.GeoPropertiesRow.IsTriangs3DNull() && (!opening.GeoPropertiesRow.Deleted && (opening.AreasRow.GeoPropertiesRow == null || !opening.AreasRow.GeoPropertiesRow.Deleted)))
          elements.Add(this.GetElementFromGeoProperty(opening.GeoPropertiesRow));
      }
      return new Scene(elements);
    }

    /// <summary>
    /// Contours stay empty when Points3D is null. Faces not visible in 3D are kept but disabled, so
    /// Scene neither draws nor measures them.
    /// </summary>
    private SceneElement GetElementFromGeoProperty(GeometryDataSet.GeoPropertiesRow geoRow)
    {
      List<Point3DCollection> triangles = new List<Point3DCollection>();
      if (!geoRow.IsTriangs3DNull())
      {
        ArrayList arrayList = this.geo.DeSerializePoint3DCollectionArrayList(geoRow.Triangs3D);
        for (int index = 0; index < arrayList.Count; ++index)
          triangles.Add((Point3DCollection) arrayList[index]);
      }
      List<Point3DCollection> contours = new List<Point3DCollection>();
      if (!geoRow.IsPoints3DNull())
      {
        ArrayList arrayList = this.geo.DeSerializePoint3DCollectionArrayList(geoRow.Points3D);
        for (int index = 0; index < arrayList.Count; ++index)
          contours.Add((Point3DCollection) arrayList[index]);
      }
      Face face = new Face(triangles, contours, Color.FromArgb(geoRow.Color), Vector3D.Parse(geoRow.NormalVector));
      face.IsEnabled = geoRow.Is3DVisible;
      return face;
    }
  }
}
