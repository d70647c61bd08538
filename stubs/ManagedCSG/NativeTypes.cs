// Stand-in declarations for the native types of the carve CSG library, the MSVC STL and boost
// that the NativeCSG helpers (ManagedCSG/NativeCSG.*.cs) name. Nothing public reaches
// those helpers, so the types are empty, but for the enums, fields and classes the code uses.
// The streams, hash-table and tree-node pieces name some of these types without their namespace.
global using CrVector = std.CrVector;
global using CursorIterator = std.CursorIterator;
global using DisjointElement = carve.djset.djset.DisjointElement;
global using DsTable = boost.unordered_detail.DsTable;
global using DuTable = boost.unordered_detail.DuTable;
global using Face = carve.mesh.Face;
global using FaceLoopRef = std.FaceLoopRef;
global using FcTable = boost.unordered_detail.FcTable;
global using HandleKey = std.HandleKey;
global using HashTableBase3 = boost.unordered_detail.HashTableBase3;
global using InputStreamBuffer = std.InputStreamBuffer;
global using IntAllocator = std.IntAllocator;
global using IntVector = std.IntVector;
global using KiTable = boost.unordered_detail.KiTable;
global using MeshFace = carve.mesh.MeshFace;
global using MeshItem = carve.mesh.MeshItem;
global using MeshVector = std.MeshVector;
global using OiTable = boost.unordered_detail.OiTable;
global using OjTable = boost.unordered_detail.OjTable;
global using OkTable = boost.unordered_detail.OkTable;
global using OlTable = boost.unordered_detail.OlTable;
global using OoTable = boost.unordered_detail.OoTable;
global using OsTable = boost.unordered_detail.OsTable;
global using PjTable = boost.unordered_detail.PjTable;
global using PlTable = boost.unordered_detail.PlTable;
global using PnTable = boost.unordered_detail.PnTable;
global using StreamBufferHandle = std.StreamBufferHandle;
global using StringStorage = std.StringStorage;
global using Vec2 = carve.geom.Vec2;
global using Vector3 = carve.geom.Vector3;

/// <summary>
/// These structs are empty in this stub, so sizeof on any of them gives 1 in C#, while the native
/// carve, STL and boost types they name have their own, larger layouts.
/// </summary>
internal struct _EXCEPTION_POINTERS { }
internal unsafe struct _GUID { internal uint Data1; internal ushort Data2; internal ushort Data3; internal fixed byte Data4[8]; }
internal struct _s__ThrowInfo { }
internal struct AllocatorTag { }
internal struct BlockAllocator { }
internal struct BucketArray { }
internal struct BucketHandle { }
internal unsafe struct BucketTable { internal struct bucket { } internal struct node_constructor { } }
internal struct CarveIndexHolder { }
internal struct ClLessFunctor { }
internal struct ContainerBase { }
internal struct ContainerProxy { }
internal struct DfTable { }
internal struct DisjointAllocator { }
internal struct dj { }
internal struct DnTable { }
internal struct EcAllocator { }
internal struct EdgePointerAllocator { }
internal struct Entry { }
internal struct Entry16 { }
internal struct Entry24 { }
internal struct EntryVector16 { }
internal struct EntryVector24 { }
internal struct EntryVectorBase { }
internal struct FaceAllocator { }
internal struct FaceLoopAllocator { }
internal struct FaceLoopHolder { }
internal struct FieldRef { }
internal struct fy { }
internal struct GeomHandleHolder { }
internal struct GeomPointerHolder { }
internal struct gr { }
internal struct ha { }
internal struct HashKey { }
internal struct HashNode { }
internal struct HashSetTable { }
internal struct HashTableBase2 { }
internal struct HashTableData { }
internal struct hb { }
internal struct hj { }
internal struct HolderBase { }
internal struct hr { }
internal struct hs { }
internal struct hu { }
internal struct hz { }
internal struct ia { }
internal struct ic { }
internal struct ig { }
internal struct ih { }
internal struct IntKey { }
internal struct IObjCompareFunctor { }
internal struct IteratorHolder { }
internal struct KeyPair { }
internal struct LqTable { }
internal struct MapNodeValue { }
internal struct MeshKeyTree { }
internal struct MeshPointerHolder { }
internal struct MeshPolyhedron { }
internal struct MeshVertex { }
internal struct MqStorage { }
internal struct MrSource { }
internal struct MrValue { }
internal struct NmTable { }
internal struct NoAllocator { }
internal struct NodeAllocator2 { }
internal struct NodeAllocatorBase { }
internal struct NodeBase { }
internal struct NodeHolder2 { }
internal struct NodePointer { }
internal struct NqTable { }
internal struct NrTable { }
internal struct NsTable { }
internal struct NtTable { }
internal struct NuTable { }
internal struct OaNode { }
internal struct ObjectEntry { }
internal struct ObjectVector { }
internal struct ObjHolder { }
internal struct OeHolder { }
internal struct OgAllocator { }
internal struct OuTable { }
internal struct PairCandidate { }
internal struct PfBuffer { }
internal struct PointerHolder { }
internal struct PointerIterator { }
internal struct PointerVector { }
internal struct PqBuffer { }
internal struct PsBuffer { }
internal struct PvBuffer { }
internal struct RebindAllocator { }
internal struct StorageHolder { }
internal struct TreeHeader { }
internal struct TreeHeadOwner { }
internal unsafe struct UnorderedSet { internal struct bucket { } }
internal unsafe struct UnorderedTable { internal struct bucket { } internal struct node_constructor { } }
internal struct ValueCopy { }
internal struct ValueSource { }
internal struct VecCompareFunctor { }
internal struct VectorIterator2 { }
internal struct VectorSlot { }
internal struct VertexAllocator { }
internal struct VertexPointerAllocator { }
internal struct VertexVector { }

namespace MeshKeyTreeNodeHolder
{
    internal struct _Node { }
}

namespace NodeList
{
    internal struct _Node { }
}

namespace boost
{
    internal struct hd { }
}

namespace boost.unordered_detail
{
    internal struct BucketSetTable { }
    internal struct ChainedMapTable { }
    internal struct ChainedMultiTable { }
    internal struct ChainedSetTable { }
    internal unsafe struct DsTable { internal struct bucket { } }
    internal unsafe struct DuTable { internal struct bucket { } internal struct iterator_base { } }
    internal struct ee { }
    internal struct eg { }
    internal unsafe struct FcTable { internal struct bucket { } }
    internal struct HashTable { }
    internal unsafe struct HashTableBase3 { internal struct bucket { } internal struct iterator_base { } internal struct node_constructor { } }
    internal unsafe struct KiTable { internal struct bucket { } }
    internal struct nv { }
    internal unsafe struct OiTable { internal struct bucket { } internal struct iterator_base { } }
    internal unsafe struct OjTable { internal struct bucket { } }
    internal unsafe struct OkTable { internal struct bucket { } }
    internal unsafe struct OlTable { internal struct bucket { } }
    internal unsafe struct OoTable { internal struct bucket { } }
    internal struct OsTable { }
    internal unsafe struct oy { internal struct bucket { } }
    internal unsafe struct oz { internal struct bucket { } }
    internal struct pa { }
    internal struct PjTable { }
    internal struct PlTable { }
    internal struct PnTable { }
    internal struct qg { }
    internal struct qj { }
    internal struct qk { }
    internal struct ql { }
    internal struct qm { }
    internal struct qn { }
    internal struct qo { }
    internal struct qp { }
    internal struct qq { }
    internal struct qr { }
    internal struct qs { }
    internal struct qt { }
    internal struct qu { }
    internal unsafe struct ss { internal struct bucket { } internal struct node_constructor { } }
    internal struct ty { }
    internal struct ye { }
    internal unsafe struct yo { internal struct bucket { } internal struct iterator_base { } internal struct node_constructor { } }
    internal struct zn { }
}

namespace boost.unordered_detail.ds
{
    internal struct bucket { }
}

namespace boost.unordered_detail.du
{
    internal struct bucket { }
}

namespace boost.unordered_detail.fc
{
    internal struct bucket { }
}

namespace boost.unordered_detail.ki
{
    internal struct bucket { }
}

namespace boost.unordered_detail.oi
{
    internal struct bucket { }
}

namespace boost.unordered_detail.oj
{
    internal struct bucket { }
}

namespace boost.unordered_detail.ok
{
    internal struct bucket { }
}

namespace boost.unordered_detail.ol
{
    internal struct bucket { }
}

namespace boost.unordered_detail.oo
{
    internal struct bucket { }
}

namespace boost.unordered_detail.os
{
    internal struct bucket { }
    internal struct iterator_base { }
}

namespace boost.unordered_detail.ou
{
    internal struct bucket { }
}

namespace boost.unordered_detail.pj
{
    internal struct bucket { }
}

namespace boost.unordered_detail.pl
{
    internal struct bucket { }
}

namespace boost.unordered_detail.pn
{
    internal struct bucket { }
}

namespace carve
{
    internal struct exception { }
    internal struct SortPredicate { }
}

namespace carve.csg
{
    internal unsafe struct CSG { internal enum CLASSIFY_TYPE { CLASSIFY_NORMAL, CLASSIFY_EDGE } internal struct Collector { } internal struct Hooks { } internal enum OP { UNION, INTERSECTION, A_MINUS_B, B_MINUS_A, SYMMETRIC_DIFFERENCE, ALL } }
    internal enum FaceClass { FACE_ON_ORIENT_OUT = -2, FACE_OUT = -1, FACE_IN = 1, FACE_ON_ORIENT_IN = 2 }
    internal struct FaceLoop { }
    internal struct FaceLoopGroup { }
    internal struct FaceLoopList { }
    internal struct Intersections { }
    internal struct IObj { }
    internal unsafe struct Octree { internal Node* root; internal struct Node { } }
    internal struct VertexIntersections { }
}

namespace carve.csg.detail
{
    internal struct LoopEdges { }
}

namespace carve.csg.q
{
    internal struct AllCollector { }
    internal struct AMinusBCollector { }
    internal struct BaseCollector { }
    internal struct BMinusACollector { }
    internal struct IntersectionCollector { }
    internal struct SymmetricDifferenceCollector { }
    internal struct UnionCollector { }
}

namespace carve.djset
{
    internal unsafe struct djset { internal struct DisjointElement { } }
}

namespace carve.geom
{
    internal struct at { }
    internal struct ju { }
    internal unsafe struct kz { internal struct data_aabb_t { } }
    internal struct Plane { }
    internal struct RawVec3 { }
    internal struct SegmentPair { }
    internal struct Vec2 { }
    internal struct Vector3 { }
    internal struct VertexData { }
}

namespace carve.geom3d
{
    internal struct aan { }
    internal struct aao { }
    internal struct aap { }
    internal struct aaq { }
    internal struct aar { }
    internal struct aas { }
}

namespace carve.input
{
    internal struct Data { }
    internal struct PolyhedronData { }
}

namespace carve.math
{
    internal struct Matrix { }
}

namespace carve.mesh
{
    internal struct em { }
    internal struct Face { }
    internal struct MeshFace { }
    internal struct MeshItem { }
}

namespace carve.mesh.detail.FaceStitcher
{
    internal unsafe struct EdgeOrderData { internal struct Cmp { } }
}

namespace carve.poly
{
    internal struct FaceBlock { }
    internal struct FaceBlockN { }
    internal struct PolyFace { }
    internal struct Polyhedron { }
    internal struct PolyhedronBase { }
}

namespace carve.util
{
    internal struct max_functor { }
    internal struct min_functor { }
}

namespace d
{
    internal struct aa { }
    internal struct aej { }
    internal struct ai { }
    internal struct gc { }
    internal struct kg { }
    internal struct MessageText { }
    internal struct u { }
    internal struct z { }
}

namespace g
{
    internal class ModuleLoadException : System.Exception
    {
        internal ModuleLoadException(string message) : base(message) { }
        internal ModuleLoadException(string message, System.Exception inner) : base(message, inner) { }
    }

    internal class ModuleLoadExceptionHandlerException : System.Exception
    {
        /// <summary>
        /// The nested exception argument is dropped in this stub and the class derives straight
        /// from System.Exception, unlike the C++/CLI runtime's class, which derives from
        /// ModuleLoadException and keeps the nested exception in its NestedException property.
        /// </summary>
        internal ModuleLoadExceptionHandlerException(string message, System.Exception inner, System.Exception nested) : base(message, inner) { }
    }

}

namespace g.ModuleUninitializer
{
    internal static class _ModuleUninitializer
    {
        /// <summary>
        /// The handler is ignored in this stub and never runs, unlike the C++/CLI runtime's
        /// ModuleUninitializer, which keeps each handler it is given and calls it when the app
        /// domain unloads or the process exits.
        /// </summary>
        internal static void AddHandler(System.EventHandler handler) { }
    }

}

namespace g.Progress
{
    internal struct State { }
}

namespace gk
{
    internal struct _Node { }
}

namespace ht
{
    internal struct _Node { }
}

namespace j
{
    internal struct crossing_data { }
}

namespace m
{
    internal struct order_h_loops_2d { }
}

namespace std
{
    internal struct _Bool_struct { }
    internal struct _Container_base0 { }
    internal struct _Nonscalar_ptr_iterator_tag { }
    internal struct adz { }
    internal struct aet { }
    internal struct aeu { }
    internal struct aev { }
    internal struct aey { }
    internal struct afd { }
    internal struct afg { }
    internal struct AllocatorBase { }
    internal struct aw { }
    internal unsafe struct BlockVector { internal carve.mesh.MeshItem** _Myfirst, _Mylast, _Myend; }
    internal struct cg { }
    internal struct CoMap { }
    internal struct CpMap { }
    internal struct cr { }
    internal struct CrRef { }
    internal struct CrVector { }
    internal struct cs { }
    internal struct CursorIterator { }
    internal struct cw { }
    internal struct dh { }
    internal struct exception { }
    internal struct FaceAllocator3 { }
    internal struct FaceListVector { }
    internal struct FaceLoopAllocator2 { }
    internal struct FaceLoopRef { }
    internal struct FaceRecord { }
    internal struct FaceVector { }
    internal struct FnAllocator { }
    internal struct forward_iterator_tag { }
    internal struct FsMap { }
    internal struct HandleKey { }
    internal struct IndexRef { }
    internal struct InputStreamBuffer { }
    internal struct IntAllocator { }
    internal struct IntHandle { }
    internal struct IntHandleB { }
    internal struct IntVector { }
    internal struct ios_base { }
    internal struct IosStream { }
    internal struct ItemVector { }
    internal struct kc { }
    internal struct kn { }
    internal struct ky { }
    internal struct LaMap { }
    internal struct LdSet { }
    internal struct LeMap { }
    internal struct LfMap { }
    internal struct LgMap { }
    internal struct LhMap { }
    internal struct LiMap { }
    internal struct ListHolderA { }
    internal struct ListHolderB { }
    internal struct ListHolderC { }
    internal struct ListHolderD { }
    internal struct ListHolderE { }
    internal unsafe struct ListItem { internal carve.poly.FaceBlockN** _Myfirst, _Mylast, _Myend; }
    internal struct ListItemAllocator { }
    internal struct ListItemVector { }
    internal struct LjMap { }
    internal struct LkMap { }
    internal struct LnSet { }
    internal struct LocaleHandle { }
    internal struct LtTree { }
    internal struct lu { }
    internal struct lv { }
    internal struct MeshVector { }
    internal struct mg { }
    internal struct mq { }
    internal struct mt { }
    internal struct mz { }
    internal struct NativeString { }
    internal struct NfTree { }
    internal struct no { }
    internal struct ob { }
    internal struct PairAllocator2 { }
    internal struct PairHolder { }
    internal struct PairItem { }
    internal struct PairKey { }
    internal struct PairNode { }
    internal struct PairSlot { }
    internal struct PairValue { }
    internal struct ParseState { }
    internal struct pi { }
    internal struct PointAllocator { }
    internal struct PointerVector2 { }
    internal struct PointerVectorHolder { }
    internal struct qw { }
    internal struct RefSwapper { }
    internal struct rk { }
    internal struct ru { }
    internal struct rv { }
    internal struct rw { }
    internal struct ry { }
    internal struct rz { }
    internal struct SequenceBase { }
    internal struct StreamBufferHandle { }
    internal struct StringBlock { }
    internal struct StringStorage { }
    internal struct tg { }
    internal struct TreeBase { }
    internal struct ValueSwapper { }
    internal struct VectorBase { }
    internal struct VectorFaces { }
    internal struct VectorIndexBlock { }
    internal struct VectorProxy { }
    internal unsafe struct VectorPtrs { internal carve.mesh.MeshFace** _Myfirst, _Mylast, _Myend; }
    internal struct VertexKey { }
    internal struct wk { }
    internal struct wv { }
    internal struct ww { }
    internal struct wy { }
    internal struct xd { }
    internal struct xe { }
    internal struct xn { }
    internal struct xp { }
    internal struct xq { }
    internal struct xr { }
    internal struct xs { }
    internal struct xt { }
    internal struct xu { }
    internal struct xv { }
    internal struct xw { }
    internal struct xy { }
    internal unsafe struct xz { internal std.PairKey* _Myfirst, _Mylast, _Myend; }
    internal struct ya { }
    internal struct yb { }
    internal struct yc { }
    internal struct yd { }
    internal struct yf { }
    internal struct yg { }
    internal struct yh { }
    internal struct yi { }
    internal struct yj { }
    internal struct yk { }
    internal struct yl { }
    internal struct ym { }
    internal struct yn { }
    internal struct yp { }
    internal struct yr { }
    internal struct yz { }
    internal struct zc { }
    internal struct zd { }
    internal struct ze { }
    internal struct zg { }
    internal struct zi { }
    internal struct zk { }
    internal struct zl { }
    internal struct zm { }
}

namespace std.afe
{
    internal struct _Node { }
}

namespace std.dw
{
    internal struct _Node { }
}

namespace std.dz
{
    internal struct _Node { }
}

namespace std.of
{
    internal struct _Node { }
}

namespace std.pc
{
    internal struct _Node { }
}

namespace std.pe
{
    internal struct _Node { }
}

namespace std.ph
{
    internal struct _Node { }
}

namespace std.ra
{
    internal struct _Node { }
}

namespace std.yq
{
    internal struct _Node { }
}

namespace std.za
{
    internal struct _Node { }
}

namespace std.zb
{
    internal struct _Node { }
}

namespace std.zf
{
    internal struct _Node { }
}
