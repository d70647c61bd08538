/*
 * Creates linked geometry rows for tests. Each area and each opening gets its own GeoProperties
 * row, which carries the building part, and an opening also points at its area.
 */
using GeometryDB;

namespace NorriRio.Tests
{
    /// <summary>
    /// Adds geometry rows to a project for the tests.
    /// </summary>
    public class DataRowFactory
    {
        private readonly GeometryDataSet _geo;

        public DataRowFactory(GeometryDataSet geo) { _geo = geo; }

        public GeometryDataSet.GeoPropertiesRow GeoProperty(GeometryDataSet.BuildingPartsRow part)
        {
            GeometryDataSet.GeoPropertiesRow row = (GeometryDataSet.GeoPropertiesRow)_geo.GeoProperties.NewRow();
            _geo.GeoProperties.Rows.Add(row);
            row.BuildingPartsRow = part;
            return row;
        }

        public GeometryDataSet.AreasRow Area(GeometryDataSet.BuildingPartsRow part)
        {
            GeometryDataSet.AreasRow row = (GeometryDataSet.AreasRow)_geo.Areas.NewRow();
            // The area type is set to 2 here; callers may overwrite it, as EnergyProject's Area
            // helper does.
            row.GeoPropertiesRow = GeoProperty(part);
            row.AreaTypeID = 2;
            _geo.Areas.Rows.Add(row);
            return row;
        }

        public GeometryDataSet.OpeningsRow Opening(GeometryDataSet.AreasRow area)
        {
            GeometryDataSet.OpeningsRow row = (GeometryDataSet.OpeningsRow)_geo.Openings.NewRow();
            // The opening's properties take the area's part; a caller may link another part
            // afterwards.
            row.GeoPropertiesRow = GeoProperty(area.GeoPropertiesRow.BuildingPartsRow);
            row.AreasRow = area;
            row.AreaTypeID = 5;
            _geo.Openings.Rows.Add(row);
            return row;
        }
    }
}
