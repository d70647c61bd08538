/*
 * Defines the typed DataSet that holds a project: five tables, the relations that join them,
 * helpers for "key=value;" tag strings and a reader for stored point lists. Each table derives
 * from GeoTable, which adds an auto-numbered int key when one is named plus the given name/type
 * column pairs, and makes the table create rows of its typed row class. Each row derives from
 * GeoRow, whose Get and Set turn DBNull into "" or an exception on read and null into DBNull on
 * write. Parent rows are reached through the relations by name, so related rows must belong to
 * this same DataSet.
 */
using System;
using System.Collections;
using System.Data;
using System.Linq;
using System.Windows.Media.Media3D;

namespace GeometryDB
{
    /// <summary>
    /// Keys of the "key=value;" pairs kept in a Tags column.
    /// </summary>
    public enum GeoPropertyTags
    {
        /// <summary>
        /// GetTagValue and AddTag use the member's name as the key text, so a renamed member no
        /// longer finds tags already stored.
        /// </summary>
        EnergyPartUpdateAnnounced
    }

    /// <summary>
    /// NorriRio's data model: one project, its building parts and the geometry (areas and
    /// openings) that uses them. A project file is this DataSet written with its schema.
    /// </summary>
    public partial class GeometryDataSet : DataSet
    {
        /// <summary>
        /// Each table is set once in the constructor; the private setters keep these properties
        /// pointing at the tables in Tables.
        /// </summary>
        public ProjectsDataTable Projects { get; private set; }
        public BuildingPartsDataTable BuildingParts { get; private set; }
        public GeoPropertiesDataTable GeoProperties { get; private set; }
        public AreasDataTable Areas { get; private set; }
        public OpeningsDataTable Openings { get; private set; }

        /// <summary>
        /// Tables are added before the relations, since each relation needs both its columns in the
        /// DataSet. Relations.Add with two columns also creates a unique constraint on the parent
        /// key and a foreign key constraint on the child, so a child key with no matching parent is
        /// refused, while a null child key is allowed and leaves the parent row null. The relation
        /// names are the strings the row properties and GetChildRows look up.
        /// </summary>
        public GeometryDataSet()
        {
            DataSetName = "GeometryDataSet";
            Tables.Add(Projects = new ProjectsDataTable());
            Tables.Add(BuildingParts = new BuildingPartsDataTable());
            Tables.Add(GeoProperties = new GeoPropertiesDataTable());
            Tables.Add(Areas = new AreasDataTable());
            Tables.Add(Openings = new OpeningsDataTable());
            // Projects is joined to nothing; readers take its first row. A GeoProperties row may
            // have no part, and EcotechWriter then builds a construction or window from the area
            // or opening itself.
            Relations.Add("BuildingParts_GeoProperties", BuildingParts.Columns["BuildingPartID"], GeoProperties.Columns["BuildingPartID"]);
            Relations.Add("GeoProperties_Areas", GeoProperties.Columns["GeoPropertyID"], Areas.Columns["GeoPropertyID"]);
            Relations.Add("GeoProperties_Openings", GeoProperties.Columns["GeoPropertyID"], Openings.Columns["GeoPropertyID"]);
            Relations.Add("Areas_Openings", Areas.Columns["AreaID"], Openings.Columns["AreaID"]);
        }

        /// <summary>
        /// The value stored under key in a "key=value;" tag string, or null when it has none.
        /// </summary>
        public string GetTagValue(string tags, GeoPropertyTags key)
        {
            // A null tag string is read as empty, and splitting drops empty pieces, so a trailing
            // ';' is harmless.
            foreach (string pair in (tags ?? "").Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
            {
                // Only the first '=' splits, so a value may itself contain '='; eq > 0 skips
                // pieces with no '=' or with an empty key.
                int eq = pair.IndexOf('=');
                // The first matching pair wins: for "EnergyPartUpdateAnnounced=1;" the result is
                // "1", and for tags without that key it is null.
                if (eq > 0 && pair.Substring(0, eq) == key.ToString())
                    return pair.Substring(eq + 1);
            }
            return null;
        }

        /// <summary>
        /// The tag string with key set to value (an earlier value of key is replaced).
        /// </summary>
        public string AddTag(string tags, GeoPropertyTags key, string value)
        {
            // Every existing pair of this key is dropped, matched on the prefix key + "=", where
            // the concatenation writes the enum member's name.
            var pairs = (tags ?? "").Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries).Where(p => !p.StartsWith(key + "="));
            // The new pair always goes last and every pair ends with ';': tags
            // "a=1;EnergyPartUpdateAnnounced=0;" with value "1" become
            // "a=1;EnergyPartUpdateAnnounced=1;".
            return string.Concat(pairs.Select(p => p + ";")) + key + "=" + value + ";";
        }

        /// <summary>
        /// Reads a stored Triangs3D or Points3D value: point lists separated by ';', points by
        /// spaces, each point as invariant "x,y,z". The items are Point3DCollections.
        /// </summary>
        public ArrayList DeSerializePoint3DCollectionArrayList(string value)
        {
            // value must not be null, which is why callers test IsTriangs3DNull or IsPoints3DNull
            // first; an empty string yields an empty list.
            ArrayList list = new ArrayList();
            foreach (string points in value.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
                list.Add(new Point3DCollection(points.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries).Select(Point3D.Parse)));
            return list;
        }

        /// <summary>
        /// A table of typed rows: enumerable, indexable, and adding the columns given to it.
        /// </summary>
        public abstract class GeoTable<TRow> : TypedTableBase<TRow> where TRow : DataRow
        {
            /// <summary>
            /// key, when not null, becomes an int primary key numbered from 1 by AutoIncrement;
            /// Projects passes null and has no key column. columns must alternate name and Type,
            /// and an odd count throws IndexOutOfRangeException on the last read.
            /// </summary>
            protected GeoTable(string name, string key, params object[] columns)
            {
                TableName = name;
                if (key != null)
                {
                    DataColumn id = Columns.Add(key, typeof(int));
                    id.AutoIncrement = true;
                    id.AutoIncrementSeed = 1;
                    PrimaryKey = new[] { id };
                }
                // columns: name, type pairs
                for (int i = 0; i < columns.Length; i += 2)
                    Columns.Add((string)columns[i], (Type)columns[i + 1]);
            }

            /// <summary>
            /// The index is the row's position in Rows, not its key value.
            /// </summary>
            public TRow this[int index] { get { return (TRow)Rows[index]; } }

            public int Count { get { return Rows.Count; } }

            /// <summary>
            /// GetRowType and NewRowFromBuilder make new and loaded rows instances of TRow, which
            /// the casts in the indexer, the NewXRow methods and the typed enumeration rely on.
            /// </summary>
            protected override Type GetRowType() { return typeof(TRow); }

            protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
            {
                // The typed rows' constructors are internal, so they are found by reflection with
                // NonPublic binding; each TRow needs a constructor taking a DataRowBuilder.
                return (TRow)Activator.CreateInstance(typeof(TRow), System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance, null, new object[] { builder }, null);
            }

        }

        /// <summary>
        /// A typed row: a null column value read through its property throws, as in any typed DataSet.
        /// </summary>
        public abstract class GeoRow : DataRow
        {
            protected GeoRow(DataRowBuilder rb) : base(rb) { }

            /// <summary>
            /// T must be the column's exact type, since the boxed value is unboxed by a plain cast.
            /// </summary>
            protected T Get<T>(string column)
            {
                // A null text reads as "" (the typed DataSet's "_empty" null value).
                if (typeof(T) == typeof(string) && IsNull(column))
                    return (T)(object)"";
                // For a non-string column a DBNull value fails the cast, and the
                // InvalidCastException is wrapped in a StrongTypingException naming the column and
                // table.
                try
                {
                    return (T)this[column];
                }
                catch (InvalidCastException e)
                {
                    throw new StrongTypingException("The value for column '" + column + "' in table '" + Table.TableName + "' is DBNull.", e);
                }
            }

            /// <summary>
            /// A null value is stored as DBNull, so setting a string property to null clears it and
            /// it reads back as "".
            /// </summary>
            protected void Set(string column, object value) { this[column] = value ?? DBNull.Value; }
        }

        public class ProjectsDataTable : GeoTable<ProjectsRow>
        {
            /// <summary>
            /// IssueDate and ValidityDate are the only DateTime columns; all others,
            /// LastModificationDate included, are text.
            /// </summary>
            public ProjectsDataTable() : base("Projects", null,
                "ProjectName", typeof(string), "BuildingPart", typeof(string), "Street", typeof(string), "HouseNumber", typeof(string),
                "PropertyNumber", typeof(string), "ZIP", typeof(string), "City", typeof(string), "BuildingYear", typeof(string),
                "CadastralDistrict", typeof(string), "CadastralNumber", typeof(string), "SeaHeight", typeof(string), "GWRNumber", typeof(string),
                "IssueDate", typeof(DateTime), "LastModificationDate", typeof(string), "ValidityDate", typeof(DateTime),
                "UserCompany", typeof(string), "UserTitle", typeof(string), "UserFirstName", typeof(string), "UserName", typeof(string),
                "Country", typeof(string), "ConstructionType", typeof(string), "Province", typeof(string), "Provision", typeof(string),
                "BuildingType", typeof(string), "energySettings", typeof(string), "energyEquipment", typeof(string))
            { }

        }

        public class ProjectsRow : GeoRow
        {
            internal ProjectsRow(DataRowBuilder rb) : base(rb) { }

            public string ProjectName { get { return Get<string>("ProjectName"); } set { Set("ProjectName", value); } }
            public string BuildingPart { get { return Get<string>("BuildingPart"); } set { Set("BuildingPart", value); } }
            public string Street { get { return Get<string>("Street"); } set { Set("Street", value); } }
            public string HouseNumber { get { return Get<string>("HouseNumber"); } set { Set("HouseNumber", value); } }
            public string PropertyNumber { get { return Get<string>("PropertyNumber"); } set { Set("PropertyNumber", value); } }
            public string ZIP { get { return Get<string>("ZIP"); } set { Set("ZIP", value); } }
            public string City { get { return Get<string>("City"); } set { Set("City", value); } }
            public string BuildingYear { get { return Get<string>("BuildingYear"); } set { Set("BuildingYear", value); } }
            public string CadastralDistrict { get { return Get<string>("CadastralDistrict"); } set { Set("CadastralDistrict", value); } }
            public string CadastralNumber { get { return Get<string>("CadastralNumber"); } set { Set("CadastralNumber", value); } }
            public string SeaHeight { get { return Get<string>("SeaHeight"); } set { Set("SeaHeight", value); } }
            public string GWRNumber { get { return Get<string>("GWRNumber"); } set { Set("GWRNumber", value); } }
            /// <summary>
            /// IssueDate and ValidityDate throw StrongTypingException when null; check
            /// IsIssueDateNull and IsValidityDateNull before reading them.
            /// </summary>
            public DateTime IssueDate { get { return Get<DateTime>("IssueDate"); } set { Set("IssueDate", value); } }
            public string LastModificationDate { get { return Get<string>("LastModificationDate"); } set { Set("LastModificationDate", value); } }
            public DateTime ValidityDate { get { return Get<DateTime>("ValidityDate"); } set { Set("ValidityDate", value); } }
            public string UserCompany { get { return Get<string>("UserCompany"); } set { Set("UserCompany", value); } }
            public string UserTitle { get { return Get<string>("UserTitle"); } set { Set("UserTitle", value); } }
            public string UserFirstName { get { return Get<string>("UserFirstName"); } set { Set("UserFirstName", value); } }
            public string UserName { get { return Get<string>("UserName"); } set { Set("UserName", value); } }
            public string Country { get { return Get<string>("Country"); } set { Set("Country", value); } }
            public string ConstructionType { get { return Get<string>("ConstructionType"); } set { Set("ConstructionType", value); } }
            public string Province { get { return Get<string>("Province"); } set { Set("Province", value); } }
            public string Provision { get { return Get<string>("Provision"); } set { Set("Provision", value); } }
            public string BuildingType { get { return Get<string>("BuildingType"); } set { Set("BuildingType", value); } }
            public string energySettings { get { return Get<string>("energySettings"); } set { Set("energySettings", value); } }
            /// <summary>
            /// energyEquipment is passed unchanged to the certificate panel as its equipment text.
            /// </summary>
            public string energyEquipment { get { return Get<string>("energyEquipment"); } set { Set("energyEquipment", value); } }

            /// <summary>
            /// Text getters return "" for a null column, so only these methods tell an empty value
            /// from a missing one.
            /// </summary>
            public bool IsProjectNameNull() { return IsNull("ProjectName"); }
            public bool IsBuildingPartNull() { return IsNull("BuildingPart"); }
            public bool IsStreetNull() { return IsNull("Street"); }
            public bool IsHouseNumberNull() { return IsNull("HouseNumber"); }
            public bool IsPropertyNumberNull() { return IsNull("PropertyNumber"); }
            public bool IsZIPNull() { return IsNull("ZIP"); }
            public bool IsCityNull() { return IsNull("City"); }
            public bool IsBuildingYearNull() { return IsNull("BuildingYear"); }
            public bool IsCadastralDistrictNull() { return IsNull("CadastralDistrict"); }
            public bool IsCadastralNumberNull() { return IsNull("CadastralNumber"); }
            public bool IsSeaHeightNull() { return IsNull("SeaHeight"); }
            public bool IsGWRNumberNull() { return IsNull("GWRNumber"); }
            public bool IsIssueDateNull() { return IsNull("IssueDate"); }
            public bool IsLastModificationDateNull() { return IsNull("LastModificationDate"); }
            public bool IsValidityDateNull() { return IsNull("ValidityDate"); }
            public bool IsUserCompanyNull() { return IsNull("UserCompany"); }
            public bool IsUserTitleNull() { return IsNull("UserTitle"); }
            public bool IsUserFirstNameNull() { return IsNull("UserFirstName"); }
            public bool IsUserNameNull() { return IsNull("UserName"); }
            public bool IsCountryNull() { return IsNull("Country"); }
            public bool IsConstructionTypeNull() { return IsNull("ConstructionType"); }
            public bool IsProvinceNull() { return IsNull("Province"); }
            public bool IsProvisionNull() { return IsNull("Provision"); }
            public bool IsBuildingTypeNull() { return IsNull("BuildingType"); }
            public bool IsenergySettingsNull() { return IsNull("energySettings"); }
            public bool IsenergyEquipmentNull() { return IsNull("energyEquipment"); }
        }

        public class BuildingPartsDataTable : GeoTable<BuildingPartsRow>
        {
            /// <summary>
            /// BuildingPartID is the auto-numbered key that GeoProperties rows point to; XML holds
            /// the part's BelriVan text that EcotechWriter deserializes, and Tags the "key=value;"
            /// string.
            /// </summary>
            public BuildingPartsDataTable() : base("BuildingParts", "BuildingPartID",
                "UID", typeof(string), "Name", typeof(string), "XML", typeof(string), "Tags", typeof(string))
            { }

            /// <summary>
            /// NewRow goes through NewRowFromBuilder, so the cast holds; the row stays detached
            /// until AddBuildingPartsRow.
            /// </summary>
            public BuildingPartsRow NewBuildingPartsRow() { return (BuildingPartsRow)NewRow(); }
            public void AddBuildingPartsRow(BuildingPartsRow row) { Rows.Add(row); }
            /// <summary>
            /// Under the default cascade rule of the foreign key constraint, removing a part also
            /// removes the GeoProperties rows that point to it, and through them their areas and
            /// openings.
            /// </summary>
            public void RemoveBuildingPartsRow(BuildingPartsRow row) { Rows.Remove(row); }
        }

        public class BuildingPartsRow : GeoRow
        {
            internal BuildingPartsRow(DataRowBuilder rb) : base(rb) { }

            public int BuildingPartID { get { return Get<int>("BuildingPartID"); } set { Set("BuildingPartID", value); } }
            public string UID { get { return Get<string>("UID"); } set { Set("UID", value); } }
            public string Name { get { return Get<string>("Name"); } set { Set("Name", value); } }
            public string XML { get { return Get<string>("XML"); } set { Set("XML", value); } }
            public string Tags { get { return Get<string>("Tags"); } set { Set("Tags", value); } }

            public bool IsTagsNull() { return IsNull("Tags"); }
        }

        public class GeoPropertiesDataTable : GeoTable<GeoPropertiesRow>
        {
            public GeoPropertiesDataTable() : base("GeoProperties", "GeoPropertyID",
                "BuildingPartID", typeof(int), "Deleted", typeof(bool), "Is3DVisible", typeof(bool), "Color", typeof(int),
                "NormalVector", typeof(string), "Triangs3D", typeof(string), "Points3D", typeof(string))
            {
                // Deleted marks a shape as removed while its row stays; EcotechWriter and
                // GeoSceneBuilder skip shapes with it set.
                Columns["Deleted"].DefaultValue = false;
                // A false Is3DVisible keeps the face in the scene but disabled.
                Columns["Is3DVisible"].DefaultValue = true;
                // -1 has all 32 bits set, so read by Color.FromArgb, as GeoSceneBuilder does, it
                // is opaque white.
                Columns["Color"].DefaultValue = -1;
                // Parsed with Vector3D.Parse, so the default normal points along +z.
                Columns["NormalVector"].DefaultValue = "0,0,1";
            }
        }

        public class GeoPropertiesRow : GeoRow
        {
            internal GeoPropertiesRow(DataRowBuilder rb) : base(rb) { }

            /// <summary>
            /// Throws when the shape has no part; use IsBuildingPartIDNull, or BuildingPartsRow,
            /// which is then null.
            /// </summary>
            public int BuildingPartID { get { return Get<int>("BuildingPartID"); } set { Set("BuildingPartID", value); } }
            public bool Deleted { get { return Get<bool>("Deleted"); } set { Set("Deleted", value); } }
            public bool Is3DVisible { get { return Get<bool>("Is3DVisible"); } set { Set("Is3DVisible", value); } }
            public int Color { get { return Get<int>("Color"); } set { Set("Color", value); } }
            public string NormalVector { get { return Get<string>("NormalVector"); } set { Set("NormalVector", value); } }
            /// <summary>
            /// Triangs3D and Points3D hold text in the form DeSerializePoint3DCollectionArrayList
            /// reads; a null one reads as "" through the getter, which parses to an empty list.
            /// </summary>
            public string Triangs3D { get { return Get<string>("Triangs3D"); } set { Set("Triangs3D", value); } }
            public string Points3D { get { return Get<string>("Points3D"); } set { Set("Points3D", value); } }

            /// <summary>
            /// GetParentRow gives null when BuildingPartID is null; the setter copies the part's
            /// key into BuildingPartID.
            /// </summary>
            public BuildingPartsRow BuildingPartsRow
            {
                get { return (BuildingPartsRow)GetParentRow("BuildingParts_GeoProperties"); }
                set { SetParentRow(value, Table.DataSet.Relations["BuildingParts_GeoProperties"]); }
            }

            public bool IsBuildingPartIDNull() { return IsNull("BuildingPartID"); }
            public bool IsTriangs3DNull() { return IsNull("Triangs3D"); }
            public bool IsPoints3DNull() { return IsNull("Points3D"); }
        }

        public class AreasDataTable : GeoTable<AreasRow>
        {
            /// <summary>
            /// AreaTypeID has no default and no IsNull helper, so callers check
            /// IsNull("AreaTypeID"); EcotechWriter maps 1, 4 and 8 to ground floor, roof and
            /// intermediate floor.
            /// </summary>
            public AreasDataTable() : base("Areas", "AreaID",
                "GeoPropertyID", typeof(int), "AreaTypeID", typeof(int), "NeighborRoomID", typeof(int), "Inclination", typeof(double),
                "UValue", typeof(string), "EnergyParam1", typeof(string), "EnergyParam2", typeof(string))
            {
                // -1 is the value EcotechWriter reads as an external wall.
                Columns["NeighborRoomID"].DefaultValue = -1;
                // With this default, only an explicit DBNull makes the Inclination getter throw.
                Columns["Inclination"].DefaultValue = 0.0;
            }

            /// <summary>
            /// UValue is text, parsed by EcotechWriter with the application's number format; an
            /// unparsable value counts as 0 there.
            /// </summary>
            public DataColumn UValueColumn { get { return Columns["UValue"]; } }
            public DataColumn EnergyParam1Column { get { return Columns["EnergyParam1"]; } }
        }

        public class AreasRow : GeoRow
        {
            internal AreasRow(DataRowBuilder rb) : base(rb) { }

            /// <summary>
            /// No AreaID or GeoPropertyID property exists; read them by column name, as
            /// EcotechWriter does with area["AreaID"].
            /// </summary>
            public int AreaTypeID { get { return Get<int>("AreaTypeID"); } set { Set("AreaTypeID", value); } }
            public int NeighborRoomID { get { return Get<int>("NeighborRoomID"); } set { Set("NeighborRoomID", value); } }
            public double Inclination { get { return Get<double>("Inclination"); } set { Set("Inclination", value); } }
            public string UValue { get { return Get<string>("UValue"); } set { Set("UValue", value); } }
            public string EnergyParam1 { get { return Get<string>("EnergyParam1"); } set { Set("EnergyParam1", value); } }
            public string EnergyParam2 { get { return Get<string>("EnergyParam2"); } set { Set("EnergyParam2", value); } }

            /// <summary>
            /// Null when GeoPropertyID is null, which EcotechWriter and GeoSceneBuilder both treat
            /// as an area to skip.
            /// </summary>
            public GeoPropertiesRow GeoPropertiesRow
            {
                get { return (GeoPropertiesRow)GetParentRow("GeoProperties_Areas"); }
                set { SetParentRow(value, Table.DataSet.Relations["GeoProperties_Areas"]); }
            }
        }

        public class OpeningsDataTable : GeoTable<OpeningsRow>
        {
            /// <summary>
            /// AreaID ties an opening to its area through Areas_Openings; AreaTypeID has no
            /// default, and EcotechWriter reads 6 as a door.
            /// </summary>
            public OpeningsDataTable() : base("Openings", "OpeningID",
                "GeoPropertyID", typeof(int), "AreaID", typeof(int), "AreaTypeID", typeof(int), "Orientation", typeof(double),
                "UValue", typeof(string), "GValue", typeof(string), "GlassFactor", typeof(string),
                "EnergyParam1", typeof(string), "EnergyParam2", typeof(string), "ShadowSettings", typeof(string))
            {
                // The default lets a new opening's Orientation be read without throwing.
                Columns["Orientation"].DefaultValue = 0.0;
            }

            public DataColumn UValueColumn { get { return Columns["UValue"]; } }
            public DataColumn GValueColumn { get { return Columns["GValue"]; } }
            public DataColumn GlassFactorColumn { get { return Columns["GlassFactor"]; } }
        }

        public class OpeningsRow : GeoRow
        {
            internal OpeningsRow(DataRowBuilder rb) : base(rb) { }

            /// <summary>
            /// Throws when null, so an opening needs its type set before EcotechWriter builds a
            /// window/door for it.
            /// </summary>
            public int AreaTypeID { get { return Get<int>("AreaTypeID"); } set { Set("AreaTypeID", value); } }
            public double Orientation { get { return Get<double>("Orientation"); } set { Set("Orientation", value); } }
            public string UValue { get { return Get<string>("UValue"); } set { Set("UValue", value); } }
            public string GValue { get { return Get<string>("GValue"); } set { Set("GValue", value); } }
            public string GlassFactor { get { return Get<string>("GlassFactor"); } set { Set("GlassFactor", value); } }
            public string EnergyParam1 { get { return Get<string>("EnergyParam1"); } set { Set("EnergyParam1", value); } }
            public string EnergyParam2 { get { return Get<string>("EnergyParam2"); } set { Set("EnergyParam2", value); } }
            public string ShadowSettings { get { return Get<string>("ShadowSettings"); } set { Set("ShadowSettings", value); } }

            /// <summary>
            /// With this helper a caller can tell a null ShadowSettings from an empty one, since
            /// the getter gives "" for both.
            /// </summary>
            public bool IsShadowSettingsNull() { return IsNull("ShadowSettings"); }

            /// <summary>
            /// An opening's shape comes from the same GeoProperties table as the areas' shapes,
            /// through its own relation.
            /// </summary>
            public GeoPropertiesRow GeoPropertiesRow
            {
                get { return (GeoPropertiesRow)GetParentRow("GeoProperties_Openings"); }
                set { SetParentRow(value, Table.DataSet.Relations["GeoProperties_Openings"]); }
            }

            /// <summary>
            /// Null when AreaID is null or names no area.
            /// </summary>
            public AreasRow AreasRow
            {
                get { return (AreasRow)GetParentRow("Areas_Openings"); }
                set { SetParentRow(value, Table.DataSet.Relations["Areas_Openings"]); }
            }
        }
    }
}
