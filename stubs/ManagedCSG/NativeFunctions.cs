// Stand-in declarations for the native functions of the carve CSG engine (with the MSVC STL and
// boost) that the NativeCSG helpers call and no part declares. They are bound to the native
// stand-in library (stubs/ManagedCSG/native), which does not export them: nothing public reaches
// the helpers that call them.
using System;
using System.Runtime.InteropServices;

internal unsafe partial class NativeCSG
{
    internal const string Native = "managedcsg_native";

    internal static uint anh;
    internal static int ani;
    internal static bool aow;
    internal static bool aoy;
    internal static uint __native_dllmain_reason;
    internal static uint __native_vcclrit_reason;
    internal static int __native_startup_state;
    internal static double Epsilon;
    internal static int FaceBlockVtable;

    /// <summary>
    /// The 32-bit code of NativeCSG.VectorsAndHashBuckets hands addresses to delete as int.
    /// </summary>
    internal static void delete(int p0) { delete((void*)p0); }
    internal static void delete(uint p0) { delete((void*)p0); }

    /// <summary>
    /// std.aw is the same native ostream as std.LocaleHandle, under another name.
    /// </summary>
    internal static std.LocaleHandle* edo(std.aw* p0, int p1) { return edo((std.LocaleHandle*)p0, p1); }

    // The engine the public API calls: carve's CSG() and PolyhedronData() built in place,
    // CSG::compute, polyhedronFromMesh and MeshSet::isClosed, served by the native stand-in.
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern carve.csg.CSG* construct_csg(carve.csg.CSG* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern carve.input.PolyhedronData* construct_polyhedron_data(carve.input.PolyhedronData* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern carve.mesh.em* csg_compute(carve.csg.CSG* p0, carve.mesh.em* p1, carve.mesh.em* p2, carve.csg.CSG.OP p3, int p4, carve.csg.CSG.CLASSIFY_TYPE p5);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern carve.poly.Polyhedron* mesh_construction_3d(carve.mesh.em* p0, int p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] [return: MarshalAs(UnmanagedType.U1)] internal static extern bool is_closed(carve.mesh.em* p0);

    // Its face and vertex accessors and input builders, for the other halves of the public classes.
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern int polyhedron_face_count(carve.poly.Polyhedron* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern carve.poly.PolyFace* polyhedron_face(carve.poly.Polyhedron* p0, int p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void face_vertex(carve.poly.PolyFace* p0, int p1, double* p2);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void face_normal(carve.poly.PolyFace* p0, double* p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern int polyhedron_data_add_vertex(carve.input.PolyhedronData* p0, double p1, double p2, double p3);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern int polyhedron_data_add_face(carve.input.PolyhedronData* p0, int* p1, int p2);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern carve.mesh.em* polyhedron_data_create_mesh(carve.input.PolyhedronData* p0);

    /// <summary>
    /// In this stub these entry points are declared but, as the note above says, the bound library
    /// does not export them, so the first call to any of them makes the .NET runtime throw
    /// EntryPointNotFoundException (or DllNotFoundException if the library itself cannot be
    /// loaded); the carve, STL and boost functions they imitate would do the work instead.
    /// </summary>
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void apw(std.StringBlock* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void aqg(std.StringStorage* p0, sbyte* p1, uint p2);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void aqv(std.MeshVector* p0, std.MeshVector* p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void arh(IntVector* p0, uint p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern MeshFace** ars(PointerIterator p0, PointerIterator p1, MeshFace** p2, EdgePointerAllocator* p3, std._Nonscalar_ptr_iterator_tag p4);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void asd(NodeAllocatorBase* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void aso(HashTableData* p0, uint p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void AssignString(std.NativeString* p0, sbyte* p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void asv(HashTableBase3* p0, HashTableBase3.bucket* p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern HashTableBase3.bucket* ate(uint p0, void* p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void atn(carve.csg.q.BaseCollector* p0, Face* p1, MeshVector* p2, Vector3 p3, bool p4, carve.csg.FaceClass p5, carve.csg.CSG.Hooks* p6);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void ato(carve.csg.q.BaseCollector* p0, Face* p1, MeshVector* p2, Vector3 p3, bool p4, carve.csg.FaceClass p5, carve.csg.CSG.Hooks* p6);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern carve.csg.q.AllCollector* ats(carve.csg.q.AllCollector* p0, MeshPolyhedron* p1, MeshPolyhedron* p2);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern carve.csg.q.UnionCollector* atw(carve.csg.q.UnionCollector* p0, MeshPolyhedron* p1, MeshPolyhedron* p2);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern carve.csg.q.IntersectionCollector* aua(carve.csg.q.IntersectionCollector* p0, MeshPolyhedron* p1, MeshPolyhedron* p2);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern carve.csg.q.SymmetricDifferenceCollector* aue(carve.csg.q.SymmetricDifferenceCollector* p0, MeshPolyhedron* p1, MeshPolyhedron* p2);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern carve.csg.q.AMinusBCollector* aui(carve.csg.q.AMinusBCollector* p0, MeshPolyhedron* p1, MeshPolyhedron* p2);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern carve.csg.q.BMinusACollector* aum(carve.csg.q.BMinusACollector* p0, MeshPolyhedron* p1, MeshPolyhedron* p2);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void avi(VectorSlot* p0, uint p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void avx(std.aw* p0, sbyte* p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void axi(HashTableBase2* p0, uint p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern carve.djset.djset.DisjointElement* axn(carve.djset.djset.DisjointElement* p0, carve.djset.djset.DisjointElement* p1, carve.djset.djset.DisjointElement* p2, dj* p3, int p4, std._Nonscalar_ptr_iterator_tag p5);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void aye(UnorderedTable* p0, UnorderedTable.bucket* p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void ayf(UnorderedSet* p0, UnorderedSet.bucket* p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void ayh(MapNodeValue* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern BucketTable.bucket* azc(uint p0, int p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern MeshFace* azh(MeshFace* p0, MeshFace* p1, MeshFace* p2, VertexAllocator* p3, int p4, std._Nonscalar_ptr_iterator_tag p5);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern byte* azq(HashSetTable* p0, HashKey* p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void azt(PointerVector* p0, uint p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void bag(HashSetTable* p0, uint p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern UnorderedTable.bucket* bbn(uint p0, int p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void bbs(Entry* p0, uint p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern VectorSlot* bcc(VectorSlot* p0, VectorSlot* p1, VectorSlot* p2, ia* p3, int p4, std._Nonscalar_ptr_iterator_tag p5);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void bjf(std.mq* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void bjf(MqStorage* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void bjz(NodeHolder2* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void blq(GeomPointerHolder* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern nint bmb(OaNode* p0, MeshFace** p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void bml(DuTable* p0, DuTable.bucket* p1, int p2);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void bnm(OsTable* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern boost.unordered_detail.os.bucket* bno(boost.unordered_detail.nv* p0, boost.unordered_detail.os.bucket* p1, carve.mesh.Face** p2);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void bnp(OuTable* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void boj(PjTable* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void bom(PlTable* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void bop(PnTable* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void bpp(std.mg* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void bps(KiTable* p0, KiTable.bucket* p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void bpt(NmTable* p0, uint p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void bpv(DuTable* p0, DuTable.bucket* p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void bpw(DnTable* p0, uint p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void bqb(NqTable* p0, uint p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void bqd(NrTable* p0, uint p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void bqf(NsTable* p0, uint p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void bqh(NtTable* p0, uint p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void bqj(NuTable* p0, uint p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void brt(OjTable* p0, OjTable.bucket* p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void brw(OkTable* p0, OkTable.bucket* p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void brz(OlTable* p0, OlTable.bucket* p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void bsc(OoTable* p0, OoTable.bucket* p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern bool BuyFaceVector(std.VectorProxy* p0, uint p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void bvw(ContainerProxy* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void byr(MeshVector* p0, int p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void byy(std.mt* p0, std.kc* p1, bool p2, std.ph._Node* p3, std.ph._Node* p4);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void bzf(EntryVector24* p0, int p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void bzh(EntryVector16* p0, int p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void bzm(std.dh* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void bzr(ContainerProxy* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void cae(boost.unordered_detail.oy* p0, boost.unordered_detail.oy.bucket* p1, boost.unordered_detail.oy.bucket* p2);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern boost.unordered_detail.ki.bucket* cbb(uint p0, int p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern boost.unordered_detail.ds.bucket* cbd(uint p0, int p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern boost.unordered_detail.du.bucket* cbe(uint p0, int p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern boost.unordered_detail.fc.bucket* cbf(uint p0, int p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern boost.unordered_detail.oi.bucket* cbg(uint p0, int p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern boost.unordered_detail.oj.bucket* cbh(uint p0, int p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern boost.unordered_detail.ok.bucket* cbi(uint p0, int p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern boost.unordered_detail.ol.bucket* cbj(uint p0, int p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern boost.unordered_detail.oo.bucket* cbk(uint p0, int p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern boost.unordered_detail.os.bucket* cbl(uint p0, int p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern boost.unordered_detail.ou.bucket* cbm(uint p0, int p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern boost.unordered_detail.pj.bucket* cbr(uint p0, int p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern boost.unordered_detail.pl.bucket* cbs(uint p0, int p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern boost.unordered_detail.pn.bucket* cbt(uint p0, int p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void ccj(ObjectEntry* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern std.ph._Node* cco(std.pi* p0, carve.mesh.MeshFace** p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern std.lv* cdy(std.lv* p0, std.lv* p1, std.lv* p2, std.no* p3, int p4, std._Nonscalar_ptr_iterator_tag p5);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void ClearOsBuckets(boost.unordered_detail.OsTable* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void ClearPjBuckets(boost.unordered_detail.PjTable* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void ClearPlBuckets(boost.unordered_detail.PlTable* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void ClearPnBuckets(boost.unordered_detail.PnTable* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void CopyFaceLoopGroup(carve.csg.FaceLoopGroup* p0, carve.csg.FaceLoopGroup* p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void CopyPairNode(std.PairNode* p0, std.PairNode* p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void cst(std.xq* p0, uint p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void csw(std.xd* p0, uint p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void ctc(std.xu* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void ctn(std.yb* p0, uint p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void ctp(std.yd* p0, uint p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void cvv(boost.unordered_detail.ye* p0, uint p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void cwl(boost.unordered_detail.ty* p0, uint p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void cxh(boost.unordered_detail.ss* p0, boost.unordered_detail.ss.bucket* p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void cxs(std.zd* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void DestroyAnyNodeRange(std.ListItemVector* p0, std.ListItem* p1, std.ListItem* p2);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void DestroyBucketSetTable(boost.unordered_detail.BucketSetTable* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void DestroyChainedMapTable(boost.unordered_detail.ChainedMapTable* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void DestroyChainedMultiTable(boost.unordered_detail.ChainedMultiTable* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void DestroyChainedSetTable(boost.unordered_detail.ChainedSetTable* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void DestroyFaceKeyRange(std.FaceListVector* p0, std.ItemVector* p1, std.ItemVector* p2);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void DestroyIterNodeRange(std.PointerVectorHolder* p0, std.PointerVector2* p1, std.PointerVector2* p2);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void DestroyLtTree(std.LtTree* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void DestroyNfTree(std.NfTree* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void DestroyTree(std.TreeBase* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void dtk(std.BlockVector* p0, uint p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void duc(carve.mesh.detail.FaceStitcher.EdgeOrderData* p0, carve.mesh.detail.FaceStitcher.EdgeOrderData* p1, carve.mesh.detail.FaceStitcher.EdgeOrderData* p2, carve.mesh.detail.FaceStitcher.EdgeOrderData.Cmp p3);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void dve(std.FaceRecord* p0, std.FaceRecord* p1, std.FaceRecord* p2, carve.geom3d.aan p3);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void dvg(std.FaceRecord* p0, std.FaceRecord* p1, std.FaceRecord* p2, carve.geom3d.aao p3);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void dvi(std.FaceRecord* p0, std.FaceRecord* p1, std.FaceRecord* p2, carve.geom3d.aap p3);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void dvk(std.FaceRecord* p0, std.FaceRecord* p1, std.FaceRecord* p2, carve.geom3d.aaq p3);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void dvm(std.FaceRecord* p0, std.FaceRecord* p1, std.FaceRecord* p2, carve.geom3d.aar p3);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void dvo(std.FaceRecord* p0, std.FaceRecord* p1, std.FaceRecord* p2, carve.geom3d.aas p3);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void dvx(carve.csg.Octree.Node* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void dwa(carve.csg.Octree* p0, carve.geom.at p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void dwb(carve.csg.Octree* p0, std.VectorFaces* p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void dwc(carve.csg.Octree* p0, std.FaceVector* p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern std.ListItem* dxf(std.ListItem* p0, std.ListItem* p1, std.ListItem* p2, std.ListItemAllocator* p3, int p4, std._Nonscalar_ptr_iterator_tag p5);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void dxs(std.xz* p0, uint p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void dyg(std.PairKey* p0, uint p1, std.PairKey* p2, std.zl* p3, int p4, std._Nonscalar_ptr_iterator_tag p5);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern std.PairKey* dyj(std.PairKey* p0, std.PairKey* p1, std.PairKey* p2, std.zl* p3, int p4, std._Nonscalar_ptr_iterator_tag p5);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void dyp(std.PairKey* p0, std.PairKey* p1, std.PairKey* p2, m.order_h_loops_2d p3);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void dzf(std.aeu* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void dzj(std.aey* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern carve.geom.Vector3* eai(carve.geom.Vector3* p0, carve.geom.Vector3* p1, carve.geom.Vector3* p2, std.ValueSwapper* p3, int p4, std._Nonscalar_ptr_iterator_tag p5);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern int* eaj(std.HandleKey p0, std.HandleKey p1, int* p2, std.IntAllocator* p3, std._Nonscalar_ptr_iterator_tag p4);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern bool eat();
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern bool eau();
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void GrowFaces(std.VectorFaces* p0, uint p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void InsertRangeTagged(std.SequenceBase* p0, std.CursorIterator p1, std.CursorIterator p2, std.CursorIterator p3, std.forward_iterator_tag p4);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void LinkNodeToBucket(boost.unordered_detail.DsTable* p0, boost.unordered_detail.DsTable.bucket* p1, boost.unordered_detail.DsTable.bucket* p2);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void MedianOfThreeCrossings(j.crossing_data* p0, j.crossing_data* p1, j.crossing_data* p2);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void MedianOfThreeIndices(uint* p0, uint* p1, uint* p2, carve.SortPredicate p3);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void RemoveLoopFromEdgeMap(carve.csg.detail.LoopEdges* p0, carve.csg.FaceLoop* p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void ReserveEdgeRefs(std.VectorPtrs* p0, uint p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void ReserveFaceVector(std.VectorProxy* p0, uint p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void ReserveIndexVector(std.ListItem* p0, uint p1);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern bool SegmentsIntersect(carve.geom.Vec2* p0, carve.geom.Vec2* p1, carve.geom.Vec2* p2, carve.geom.Vec2* p3);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern void TidyFaceVector(std.VectorProxy* p0);
    [DllImport(Native, CallingConvention = CallingConvention.Cdecl)] internal static extern carve.geom.Vec2* UninitializedMovePoints(carve.geom.Vec2* p0, carve.geom.Vec2* p1, carve.geom.Vec2* p2, std.PointAllocator* p3, int p4, std._Nonscalar_ptr_iterator_tag p5);
}
