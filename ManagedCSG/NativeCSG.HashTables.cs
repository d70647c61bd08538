internal unsafe partial class NativeCSG
{
    internal static FaceLoopRef* ReadSizeInto(MeshVector* vector, FaceLoopRef* result)
    {
        *(int*)result = *(int*)((nint)vector + 4);
        return result;
    }
    internal static void ClearDuTable(DuTable* table)
    {
        ClearDuBuckets(table);
    }
    /// <summary>
    /// Turns the first chain link into the start of its node. The link stored at offset 4 sits 24
    /// bytes into each node, so a non-null link is moved back 24 bytes. An empty table yields null
    /// rather than a pointer 24 bytes below zero.
    /// </summary>
    internal static NodePointer* GetDfFirstNode(DfTable* table)
    {
        DuTable.bucket* first = (DuTable.bucket*)*(int*)((nint)table + 4);
        nint node;
        if (first != null)
            node = (nint)first - 24;
        else
            node = 0;
        return (NodePointer*)node;
    }
    internal static IteratorHolder* ReleaseNodeHolder(IteratorHolder* holder)
    {
        // Calls bjz on the holder viewed as a NodeHolder2, then returns the same pointer it was
        // given, so the caller keeps its handle.
        bjz((NodeHolder2*)holder);
        return holder;
    }
    internal static void ReleaseObjectVector(ObjectVector* vector)
    {
        ClearLuVector(vector);
    }
    internal static PairCandidate* FindPairCandidate(CarveIndexHolder* holder, MeshFace** key)
    {
        // Adds 4 to whatever bmb returns for this key. Nothing here checks bmb's result before the
        // addition.
        return (PairCandidate*)((nint)bmb((OaNode*)holder, key) + 4);
    }
    /// <summary>
    /// Does the same link-to-node step as GetDfFirstNode, but with an 8-byte offset. For example, a
    /// link at 1008 gives a node at 1000, and a null link stays null.
    /// </summary>
    internal static KeyPair* GetLqNode(LqTable* table)
    {
        DsTable.bucket* first = (DsTable.bucket*)*(int*)((nint)table + 4);
        nint node;
        if (first != null)
            node = (nint)first - 8;
        else
            node = 0;
        return (KeyPair*)node;
    }
    /// <summary>
    /// Two tables differ when their words at offset 4 differ. For example, 12 against 12 gives
    /// false and 12 against 13 gives true. The int-then-byte step only turns the test into a bool.
    /// </summary>
    internal static bool IsDifferentSize(LqTable* table, LqTable* other)
    {
        int different;
        if (*(int*)((nint)table + 4) == *(int*)((nint)other + 4))
            different = 0;
        else
            different = 1;
        return (byte)different != 0;
    }
    internal static void ReleaseGeomHandle(GeomHandleHolder* holder)
    {
        // The holder's first word holds the pointer. blq runs on it before delete, and a zero word
        // skips both calls.
        GeomPointerHolder* pointer = (GeomPointerHolder*)*(int*)holder;
        if (pointer != null)
        {
            blq(pointer);
            delete(pointer);
        }
    }
    internal static carve.csg.FaceLoopGroup* GetFaceLoopEnd(FaceLoopHolder* holder)
    {
        // Adds 8 to the pointer held in the holder's first word, not to the holder's own address.
        return (carve.csg.FaceLoopGroup*)(*(int*)holder + 8);
    }
    internal static void ReleaseMqAt(MeshPointerHolder* holder)
    {
        // bjf works on the storage that starts 4 bytes into the holder, not on the holder itself.
        bjf((MqStorage*)((nint)holder + 4));
    }
    internal static MeshVertex** GetVertexSlot(PointerVector* vector, uint _Pos)
    {
        // Indexes a 4-byte-slot array whose base is the vector's first word, so _Pos 3 gives base
        // + 12. No range check is made, so _Pos must already be below the element count.
        return (MeshVertex**)((nint)_Pos * 4 + *(int*)vector);
    }
    internal static void ClearKiTable(KiTable* table)
    {
        ClearKiBuckets(table);
    }
    internal static void RehashKiTable(KiTable* table)
    {
        // The walk starts at the bucket recorded at offset 12, not at the array base. Only slots
        // from there up to the end are visited.
        KiTable.bucket* current = (KiTable.bucket*)*(int*)((nint)table + 12);
        // The end is the base at offset 4 plus the count at offset 8 times 4. For example, base
        // 4000 with 16 buckets gives an end of 4064.
        KiTable.bucket* end = (KiTable.bucket*)((nint)(*(int*)((nint)table + 8)) * 4 + *(int*)((nint)table + 4));
        *(int*)((nint)table + 16) = 0;
        *(int*)((nint)table + 12) = (int)end;
        // The start and count fields are reset before the loop, but current already holds the old
        // start. Each visited slot is zeroed and its chain handed to bps. The bucket array itself
        // is kept, unlike in ClearKiBuckets.
        if (current != end)
        {
            do
            {
                // Each slot is zeroed right after its head is read, so no bucket still points at
                // the chain passed on.
                KiTable.bucket* node = (KiTable.bucket*)*(int*)current;
                *(int*)current = 0;
                bps(table, node);
                current = (KiTable.bucket*)((nint)current + 4);
            } while (current != end);
        }
    }
    internal static void ClearDsTable(DsTable* table)
    {
        ClearDsBuckets(table);
    }
    internal static void FreePointerHolder(PointerHolder* holder)
    {
        // Hands the pointer in the holder's first word to delete. The holder's own word is left
        // unchanged.
        delete((void*)*(int*)holder);
    }
    internal static void ClearDuBuckets(DuTable* table)
    {
        // A zero word at offset 4 means no bucket array exists. In that case nothing is walked and
        // nothing is handed to delete.
        uint buckets = *(uint*)((nint)table + 4);
        if (buckets != 0)
        {
            DuTable.bucket* current = (DuTable.bucket*)*(int*)((nint)table + 12);
            // The end is built from the array base already read into buckets plus the count at
            // offset 8 times 4. Eight buckets at base 4000 end at 4032.
            DuTable.bucket* end = (DuTable.bucket*)((nint)(*(int*)((nint)table + 8)) * 4 + (nint)buckets);
            if (current != end)
            {
                do
                {
                    // One bucket at a time, the head is read, its slot zeroed, and the chain
                    // passed to bpv.
                    DuTable.bucket* node = (DuTable.bucket*)*(int*)current;
                    *(int*)current = 0;
                    bpv(table, node);
                    current = (DuTable.bucket*)((nint)current + 4);
                } while (current != end);
            }
            // The array goes to delete only after every visited chain has been handed off. Offsets
            // 12 and 16 are not updated here, so they still name the released array.
            delete((void*)*(int*)((nint)table + 4));
        }
    }
    internal static void RehashDuTable(DuTable* table)
    {
        // Performs the same walk as ClearDuBuckets, but keeps the array. The count at offset 16
        // becomes zero and the start at offset 12 becomes the end bucket, so a later walk from the
        // start sees no buckets.
        DuTable.bucket* current = (DuTable.bucket*)*(int*)((nint)table + 12);
        DuTable.bucket* end = (DuTable.bucket*)((nint)(*(int*)((nint)table + 8)) * 4 + *(int*)((nint)table + 4));
        *(int*)((nint)table + 16) = 0;
        *(int*)((nint)table + 12) = (int)end;
        if (current != end)
        {
            do
            {
                DuTable.bucket* node = (DuTable.bucket*)*(int*)current;
                *(int*)current = 0;
                bpv(table, node);
                current = (DuTable.bucket*)((nint)current + 4);
            } while (current != end);
        }
    }
    internal static void CopyDnBuckets(DnTable* source, DuTable* dst)
    {
        // The source keeps its bucket base, count and start at offsets 20, 24 and 28. These are 16
        // bytes later than the matching words of the destination at 4, 8 and 12.
        DuTable.bucket* end = (DuTable.bucket*)((nint)(*(int*)((nint)source + 24)) * 4 + *(int*)((nint)source + 20));
        DuTable.bucket* current = (DuTable.bucket*)*(int*)((nint)source + 28);
        if (current != end)
        {
            do
            {
                DuTable.bucket* link = (DuTable.bucket*)*(int*)current;
                // Visits every link in each source chain from the start bucket to the end. Each
                // node begins 24 bytes before its link.
                while (link != null)
                {
                    DuTable.bucket* node = (DuTable.bucket*)((nint)link - 24);
                    // The destination bucket is the node's second word modulo the destination
                    // count at offset 8, times 4, plus the destination base. A word of 37 with 8
                    // buckets picks index 5, at base + 20. LocateDnIterator uses the same rule, so
                    // moved entries sit where lookups search.
                    bml(dst, link, (int)((uint)*(int*)((nint)node + 4) % (uint)*(int*)((nint)dst + 8) * 4u) + *(int*)((nint)dst + 4));
                    // The next link is read only after bml has run on the current one.
                    link = (DuTable.bucket*)*(int*)link;
                }
                current = (DuTable.bucket*)((nint)current + 4);
            } while (current != end);
        }
    }
    internal static DuTable.iterator_base* LocateDnIterator(DnTable* table, DuTable.iterator_base* result, carve.csg.IObj* key)
    {
        // The bucket comes from the key's second word modulo the count at offset 24. For example,
        // 37 with 8 buckets gives index 5, at base + 20.
        DuTable.bucket* bucket = (DuTable.bucket*)((nint)(*(uint*)((nint)key + 4) % (uint)*(int*)((nint)table + 24)) * 4 + *(int*)((nint)table + 20));
        DuTable.bucket* found = FindDnInBucket(table, bucket, key);
        // On a hit, the result pair holds the bucket address followed by the matching link.
        if (found != null)
        {
            *(int*)result = (int)bucket;
            *(int*)((nint)result + 4) = (int)found;
            return result;
        }
        // On a miss, the result holds the end slot at base + count*4 and the word stored there.
        // That slot past the last bucket must therefore be readable.
        DuTable.bucket* end = (DuTable.bucket*)((nint)(*(int*)((nint)table + 24)) * 4 + *(int*)((nint)table + 20));
        *(int*)result = (int)end;
        *(int*)((nint)result + 4) = *(int*)end;
        return result;
    }
    internal static ValueCopy* GetDeValue(ValueSource* source, ValueCopy* result)
    {
        *(int*)result = *(int*)((nint)source + 4);
        return result;
    }
    internal static carve.csg.IObj* GetTreeNodeObj(std.dw._Node* _Pnode)
    {
        // The stored object begins 12 bytes into the tree node. GetClSlot uses the same offset for
        // its node type.
        return (carve.csg.IObj*)((nint)_Pnode + 12);
    }
    internal static bool IsLessObj(IObjCompareFunctor* comparer, carve.csg.IObj* _Left, carve.csg.IObj* _Right)
    {
        int less;
        int leftFirst = *(int*)_Left;
        int rightFirst = *(int*)_Right;
        // Orders by the first signed int, then by the second. (1,5) is less than (1,7), but (2,0)
        // is not less than (1,9). Equal pairs give false, so the order is strict.
        if (leftFirst < rightFirst || leftFirst == rightFirst && *(int*)((nint)_Left + 4) < *(int*)((nint)_Right + 4))
            less = 1;
        else
            less = 0;
        return (byte)less != 0;
    }
    internal static bool AreEqualCgHolder(IteratorHolder* holder, IteratorHolder* _Right)
    {
        // Only the first word of each holder is compared; nothing past it affects the result.
        return (byte)(*(int*)holder == *(int*)_Right ? 1 : 0) != 0;
    }
    internal static std.dw._Node* GetNodeHolderNode(NodeHolder2* holder)
    {
        return (std.dw._Node*)*(int*)holder;
    }
    internal static void FreeOeHolder(OeHolder* holder)
    {
        delete((void*)*(int*)holder);
    }
    internal static void FreeOgNode(OgAllocator* allocator, std.of._Node* _Ptr, uint count)
    {
        // count is ignored and _Ptr is passed to delete whatever its value. FreeEcNode and
        // FreeNoNode follow the same pattern.
        delete(_Ptr);
    }
    internal static void ClearLuVector(ObjectVector* vector)
    {
        // A zero first word means no buffer, so only the three words at 0, 4 and 8 are rewritten.
        // Because they are zeroed in both cases, a second call finds the first word zero and only
        // writes zeros again.
        if (*(int*)vector != 0)
        {
            // edh runs on the vector before any element is touched.
            edh((std._Container_base0*)vector);
            ObjectEntry* end = (ObjectEntry*)*(int*)((nint)vector + 4);
            ObjectEntry* current = (ObjectEntry*)*(int*)vector;
            if (current != end)
            {
                do
                {
                    // Elements are 12 bytes wide. ccj runs on each one from the first word up to
                    // the end word at offset 4, and an empty range skips the loop.
                    ccj(current);
                    current = (ObjectEntry*)((nint)current + 12);
                } while (current != end);
            }
            // The buffer goes to delete only after every element has been passed to ccj.
            delete((void*)*(int*)vector);
        }
        *(int*)vector = 0;
        *(int*)((nint)vector + 4) = 0;
        *(int*)((nint)vector + 8) = 0;
    }
    internal static bool IsLessPoint(VecCompareFunctor* comparer, Vector3* _Left, Vector3* _Right)
    {
        Vector3* right = _Right;
        // Keeping the byte distance between the two points lets one moving pointer read both.
        // right steps 8 bytes per component, and right + offset reads the same component of the
        // left point.
        int offset = (int)((nint)_Left - (nint)_Right);
        uint index = 0;
        // Compares x, then y, then z. For example, (1,2,3) is less than (1,2,4) on z. Equal points
        // give false. If either component is NaN, neither test fires and the next component
        // decides.
        do
        {
            if (*(double*)((nint)right + offset) < *(double*)right)
                return true;
            if (*(double*)((nint)right + offset) > *(double*)right)
                return false;
            index = index + 1;
            right = (Vector3*)((nint)right + 8);
        } while (index < 3);
        return false;
    }
    internal static void ClearFcTable(FcTable* table)
    {
        ClearFcBuckets(table);
    }
    /// <summary>
    /// Unlike the Du and Ki versions, this reset deletes each node itself instead of passing the
    /// chain on. The link lies 4 bytes into each node, so delete receives link - 4. The bucket
    /// array stays allocated.
    /// </summary>
    internal static void RehashFcTable(FcTable* table)
    {
        FcTable.bucket* current = (FcTable.bucket*)*(int*)((nint)table + 12);
        FcTable.bucket* end = (FcTable.bucket*)((nint)(*(int*)((nint)table + 8)) * 4 + *(int*)((nint)table + 4));
        *(int*)((nint)table + 16) = 0;
        *(int*)((nint)table + 12) = (int)end;
        if (current != end)
        {
            do
            {
                FcTable.bucket* link = (FcTable.bucket*)*(int*)current;
                *(int*)current = 0;
                while (link != null)
                {
                    FcTable.bucket* node = link;
                    // The next link is read before the node is deleted, since the node's own
                    // memory holds it.
                    link = (FcTable.bucket*)*(int*)link;
                    delete((void*)((nint)node - 4));
                }
                current = (FcTable.bucket*)((nint)current + 4);
            } while (current != end);
        }
    }
    internal static void ClearOiTable(OiTable* table)
    {
        ClearOiBuckets(table);
    }
    internal static OiTable.iterator_base* LocateOiIterator(NqTable* table, OiTable.iterator_base* result, MeshFace** key)
    {
        // The key's pointer value serves as the hash, mixed as (hash >> 3) + hash before the
        // modulo. A key of 64 gives 72, which with 16 buckets is index 8, at base + 32.
        uint hash = *(uint*)key;
        OiTable.bucket* bucket = (OiTable.bucket*)((nint)(((hash >> 3) + hash) % (uint)*(int*)((nint)table + 24)) * 4 + *(int*)((nint)table + 20));
        // On a hit, the pair holds the bucket and the matching link.
        OiTable.bucket* found = FindOiInBucket(table, bucket, key);
        if (found != null)
        {
            *(int*)result = (int)bucket;
            *(int*)((nint)result + 4) = (int)found;
            return result;
        }
        // As in LocateDnIterator, a miss returns the slot past the last bucket and the word read
        // from it.
        OiTable.bucket* end = (OiTable.bucket*)((nint)(*(int*)((nint)table + 24)) * 4 + *(int*)((nint)table + 20));
        *(int*)result = (int)end;
        *(int*)((nint)result + 4) = *(int*)end;
        return result;
    }
    internal static void ClearOjTable(OjTable* table)
    {
        ClearOjBuckets(table);
    }
    internal static void ClearOkTable(OkTable* table)
    {
        ClearOkBuckets(table);
    }
    internal static void ClearOlTable(OlTable* table)
    {
        ClearOlBuckets(table);
    }
    internal static void ClearOoTable(OoTable* table)
    {
        ClearOoBuckets(table);
    }
    /// <summary>
    /// Passes the table straight to bnm. ClearOuTable, ClearPjTable, ClearPlTable and ClearPnTable
    /// likewise forward to their own helpers.
    /// </summary>
    internal static void ClearOsTable(OsTable* table)
    {
        bnm(table);
    }
    internal static void ClearOuTable(OuTable* table)
    {
        bnp(table);
    }
    internal static MrValue* GetMrValue(MrSource* source, MrValue* result)
    {
        *(int*)result = *(int*)((nint)source + 4);
        return result;
    }
    internal static MeshFace** GetClSlot(std.pc._Node* _Pnode)
    {
        return (MeshFace**)((nint)_Pnode + 12);
    }
    internal static bool IsLessCl(ClLessFunctor* comparer, MeshFace** _Left, MeshFace** _Right)
    {
        // Compares the two stored pointer values as unsigned 32-bit numbers, so a strict address
        // order results.
        return (byte)(*(uint*)_Left < *(uint*)_Right ? 1 : 0) != 0;
    }
    internal static void FreeTreeNodes(TreeHeadOwner* owner, std.pe._Node* _Rootnode)
    {
        std.pe._Node* node = _Rootnode;
        // A nonzero byte at offset 17 ends the walk. A node marked there, including the starting
        // one, is never freed.
        if (*(sbyte*)((nint)_Rootnode + 17) == 0)
        {
            do
            {
                // Recurses into the link at offset 8, then moves along the link at offset 0. The
                // next node is read before the current one is passed to delete.
                FreeTreeNodes(owner, (std.pe._Node*)*(int*)((nint)node + 8));
                node = (std.pe._Node*)*(int*)node;
                delete(_Rootnode);
                _Rootnode = node;
            } while (*(sbyte*)((nint)node + 17) == 0);
        }
    }
    internal static std.pe._Node** GetTreeHead(TreeHeadOwner* owner)
    {
        // Reads the pointer at offset 4 of the owner and returns the address 4 bytes into its
        // target, not the value stored there.
        return (std.pe._Node**)(*(int*)((nint)owner + 4) + 4);
    }
    internal static void FreePfBuffer(PfBuffer* buffer)
    {
        // Passes only the pointer at offset 4 to delete. FreePqBuffer matches, while FreePsBuffer
        // and FreePvBuffer use offset 0.
        delete((void*)*(int*)((nint)buffer + 4));
    }
    internal static void ClearPjTable(PjTable* table)
    {
        boj(table);
    }
    internal static bool AreEqualKa(ContainerBase* container, ContainerBase* _Right)
    {
        return (byte)(*(int*)container == *(int*)_Right ? 1 : 0) != 0;
    }
    internal static std.pc._Node* GetPcNode(ContainerProxy* proxy)
    {
        return (std.pc._Node*)*(int*)proxy;
    }
    internal static void ClearPlTable(PlTable* table)
    {
        bom(table);
    }
    internal static void ClearPnTable(PnTable* table)
    {
        bop(table);
    }
    internal static void FreePqBuffer(PqBuffer* buffer)
    {
        delete((void*)*(int*)((nint)buffer + 4));
    }
    internal static void FreePsBuffer(PsBuffer* buffer)
    {
        delete((void*)*(int*)buffer);
    }
    internal static void FreePvBuffer(PvBuffer* buffer)
    {
        delete((void*)*(int*)buffer);
    }
    internal static void ClearKiBuckets(KiTable* table)
    {
        // Follows the same pattern as ClearDuBuckets, with a zero base skipping everything. Each
        // visited chain goes to bps, and the array is deleted last.
        uint buckets = *(uint*)((nint)table + 4);
        if (buckets != 0)
        {
            KiTable.bucket* current = (KiTable.bucket*)*(int*)((nint)table + 12);
            KiTable.bucket* end = (KiTable.bucket*)((nint)(*(int*)((nint)table + 8)) * 4 + (nint)buckets);
            if (current != end)
            {
                do
                {
                    KiTable.bucket* node = (KiTable.bucket*)*(int*)current;
                    *(int*)current = 0;
                    bps(table, node);
                    current = (KiTable.bucket*)((nint)current + 4);
                } while (current != end);
            }
            delete((void*)*(int*)((nint)table + 4));
        }
    }
    internal static bool ReserveKiCapacity(NmTable* table, uint size)
    {
        int needed;
        // Growth is needed once size reaches the threshold at offset 12. Below it nothing is
        // called and false comes back.
        if (size < (uint)*(int*)((nint)table + 12))
            needed = 0;
        else
            needed = 1;
        bool grow = (byte)needed != 0;
        if (grow)
        {
            uint grown = (uint)*(int*)((nint)table + 32);
            // The word at offset 32 grows by half, rounded down, and the larger of that and size
            // becomes the target. For example, 10 grows to 15, and with size 12 the target is 15.
            grown = (grown >> 1) + grown;
            uint target;
            if (grown > size)
                target = grown;
            else
                target = size;
            // Dividing by the float at offset 8 and flooring gives the bucket count. For example,
            // 15 at 1.0 gives 15, and at 0.75 gives 20. Results of 2^32 - 1 or more are clamped
            // before the cast, and bpt receives the count plus one.
            double buckets = System.Math.Floor((double)target / (double)(*(float*)((nint)table + 8)));
            uint count;
            if (buckets >= 4.294967295e+09)
                count = uint.MaxValue;
            else
                count = (uint)buckets;
            bpt(table, count + 1);
        }
        return grow;
    }
    internal static KiTable.bucket* FindKiInBucket(NmTable* table, KiTable.bucket* bucket, MeshFace** key)
    {
        KiTable.bucket* link = (KiTable.bucket*)*(int*)bucket;
        if (link != null)
        {
            uint keyValue = *(uint*)key;
            do
            {
                // The link lies 40 bytes into each node, and the node's first word holds the key.
                // Only that word is compared, as an int against the key's pointer value.
                KiTable.bucket* node = (KiTable.bucket*)((nint)link - 40);
                if ((byte)((int)keyValue == *(int*)node ? 1 : 0) != 0)
                    break;
                link = (KiTable.bucket*)*(int*)link;
            } while (link != null);
        }
        // Returns the matching link, not the node, or null when the chain ends without a match.
        return link;
    }
    internal static void ClearDsBuckets(DsTable* table)
    {
        // Uses the same guard and walk as ClearDuBuckets, but deletes each node directly, at 8
        // bytes before its link, before freeing the array.
        uint buckets = *(uint*)((nint)table + 4);
        if (buckets != 0)
        {
            DsTable.bucket* current = (DsTable.bucket*)*(int*)((nint)table + 12);
            DsTable.bucket* end = (DsTable.bucket*)((nint)(*(int*)((nint)table + 8)) * 4 + (nint)buckets);
            if (current != end)
            {
                do
                {
                    DsTable.bucket* link = (DsTable.bucket*)*(int*)current;
                    *(int*)current = 0;
                    while (link != null)
                    {
                        DsTable.bucket* node = link;
                        link = (DsTable.bucket*)*(int*)link;
                        delete((void*)((nint)node - 8));
                    }
                    current = (DsTable.bucket*)((nint)current + 4);
                } while (current != end);
            }
            delete((void*)*(int*)((nint)table + 4));
        }
    }
    internal static void FreeEcNode(EcAllocator* allocator, std.dz._Node* _Ptr, uint count)
    {
        delete(_Ptr);
    }
    /// <summary>
    /// Follows the same growth rule as ReserveKiCapacity: the word at 32 grows by half, then is
    /// divided by the load float. It ends in bpw.
    /// </summary>
    internal static bool ReserveDnCapacity(DnTable* table, uint size)
    {
        int needed;
        if (size < (uint)*(int*)((nint)table + 12))
            needed = 0;
        else
            needed = 1;
        bool grow = (byte)needed != 0;
        if (grow)
        {
            uint grown = (uint)*(int*)((nint)table + 32);
            grown = (grown >> 1) + grown;
            uint target;
            if (grown > size)
                target = grown;
            else
                target = size;
            double buckets = System.Math.Floor((double)target / (double)(*(float*)((nint)table + 8)));
            uint count;
            if (buckets >= 4.294967295e+09)
                count = uint.MaxValue;
            else
                count = (uint)buckets;
            bpw(table, count + 1);
        }
        return grow;
    }
    /// <summary>
    /// Compares both words of the key with the first two words of the node 24 bytes before each
    /// link. A match on the first word alone does not stop the search.
    /// </summary>
    internal static DuTable.bucket* FindDnInBucket(DnTable* table, DuTable.bucket* bucket, carve.csg.IObj* key)
    {
        DuTable.bucket* link = (DuTable.bucket*)*(int*)bucket;
        if (link != null)
        {
            int keyFirst = *(int*)key;
            do
            {
                DuTable.bucket* node = (DuTable.bucket*)((nint)link - 24);
                int equal;
                if (keyFirst == *(int*)node && *(int*)((nint)key + 4) == *(int*)((nint)node + 4))
                    equal = 1;
                else
                    equal = 0;
                if ((byte)equal != 0)
                    break;
                link = (DuTable.bucket*)*(int*)link;
            } while (link != null);
        }
        return link;
    }
    internal static sbyte* GetNodeFlag(std.dw._Node* _Pnode)
    {
        // Returns the address of the byte at offset 25 of the node.
        return (sbyte*)((nint)_Pnode + 25);
    }
    /// <summary>
    /// Returns the node itself as the address of its first word. The next two accessors return the
    /// words at offsets 4 and 8.
    /// </summary>
    internal static std.dw._Node** GetNodeLeftLink(std.dw._Node* _Pnode)
    {
        return (std.dw._Node**)_Pnode;
    }
    internal static std.dw._Node** GetNodeRightLink(std.dw._Node* _Pnode)
    {
        return (std.dw._Node**)((nint)_Pnode + 4);
    }
    internal static std.dw._Node** GetNodeParentLink(std.dw._Node* _Pnode)
    {
        return (std.dw._Node**)((nint)_Pnode + 8);
    }
    internal static void FreeNoNode(NoAllocator* allocator, ObjectEntry* _Ptr, uint count)
    {
        delete(_Ptr);
    }
    internal static void ClearFcBuckets(FcTable* table)
    {
        // Unlike ClearDuBuckets, this deletes each node directly at link - 4, reading the next
        // link first, then frees the array.
        uint buckets = *(uint*)((nint)table + 4);
        if (buckets != 0)
        {
            FcTable.bucket* current = (FcTable.bucket*)*(int*)((nint)table + 12);
            FcTable.bucket* end = (FcTable.bucket*)((nint)(*(int*)((nint)table + 8)) * 4 + (nint)buckets);
            if (current != end)
            {
                do
                {
                    FcTable.bucket* link = (FcTable.bucket*)*(int*)current;
                    *(int*)current = 0;
                    while (link != null)
                    {
                        FcTable.bucket* node = link;
                        link = (FcTable.bucket*)*(int*)link;
                        delete((void*)((nint)node - 4));
                    }
                    current = (FcTable.bucket*)((nint)current + 4);
                } while (current != end);
            }
            delete((void*)*(int*)((nint)table + 4));
        }
    }
    internal static void ClearOiBuckets(OiTable* table)
    {
        // Nodes here begin 8 bytes before their link, and each is deleted directly before the
        // array is freed.
        uint buckets = *(uint*)((nint)table + 4);
        if (buckets != 0)
        {
            OiTable.bucket* current = (OiTable.bucket*)*(int*)((nint)table + 12);
            OiTable.bucket* end = (OiTable.bucket*)((nint)(*(int*)((nint)table + 8)) * 4 + (nint)buckets);
            if (current != end)
            {
                do
                {
                    OiTable.bucket* link = (OiTable.bucket*)*(int*)current;
                    *(int*)current = 0;
                    while (link != null)
                    {
                        OiTable.bucket* node = link;
                        link = (OiTable.bucket*)*(int*)link;
                        delete((void*)((nint)node - 8));
                    }
                    current = (OiTable.bucket*)((nint)current + 4);
                } while (current != end);
            }
            delete((void*)*(int*)((nint)table + 4));
        }
    }
    /// <summary>
    /// Uses the same threshold and half-again growth as ReserveKiCapacity, passing count plus one
    /// to bqb.
    /// </summary>
    internal static bool ReserveNqCapacity(NqTable* table, uint size)
    {
        int needed;
        if (size < (uint)*(int*)((nint)table + 12))
            needed = 0;
        else
            needed = 1;
        bool grow = (byte)needed != 0;
        if (grow)
        {
            uint grown = (uint)*(int*)((nint)table + 32);
            grown = (grown >> 1) + grown;
            uint target;
            if (grown > size)
                target = grown;
            else
                target = size;
            double buckets = System.Math.Floor((double)target / (double)(*(float*)((nint)table + 8)));
            uint count;
            if (buckets >= 4.294967295e+09)
                count = uint.MaxValue;
            else
                count = (uint)buckets;
            bqb(table, count + 1);
        }
        return grow;
    }
    /// <summary>
    /// The link lies 8 bytes into each node. Only the node's first word is compared against the
    /// key's pointer value.
    /// </summary>
    internal static OiTable.bucket* FindOiInBucket(NqTable* table, OiTable.bucket* bucket, MeshFace** key)
    {
        OiTable.bucket* link = (OiTable.bucket*)*(int*)bucket;
        if (link != null)
        {
            uint keyValue = *(uint*)key;
            do
            {
                OiTable.bucket* node = (OiTable.bucket*)((nint)link - 8);
                if ((byte)((int)keyValue == *(int*)node ? 1 : 0) != 0)
                    break;
                link = (OiTable.bucket*)*(int*)link;
            } while (link != null);
        }
        return link;
    }
    internal static void ClearOjBuckets(OjTable* table)
    {
        // Each visited chain goes to brt, and the bucket array is deleted only after the walk.
        uint buckets = *(uint*)((nint)table + 4);
        if (buckets != 0)
        {
            OjTable.bucket* current = (OjTable.bucket*)*(int*)((nint)table + 12);
            OjTable.bucket* end = (OjTable.bucket*)((nint)(*(int*)((nint)table + 8)) * 4 + (nint)buckets);
            if (current != end)
            {
                do
                {
                    OjTable.bucket* node = (OjTable.bucket*)*(int*)current;
                    *(int*)current = 0;
                    brt(table, node);
                    current = (OjTable.bucket*)((nint)current + 4);
                } while (current != end);
            }
            delete((void*)*(int*)((nint)table + 4));
        }
    }
    /// <summary>
    /// Uses the same growth rule as ReserveKiCapacity: size 12 against threshold 12 grows. It ends
    /// in bqd.
    /// </summary>
    internal static bool ReserveNrCapacity(NrTable* table, uint size)
    {
        int needed;
        if (size < (uint)*(int*)((nint)table + 12))
            needed = 0;
        else
            needed = 1;
        bool grow = (byte)needed != 0;
        if (grow)
        {
            uint grown = (uint)*(int*)((nint)table + 32);
            grown = (grown >> 1) + grown;
            uint target;
            if (grown > size)
                target = grown;
            else
                target = size;
            double buckets = System.Math.Floor((double)target / (double)(*(float*)((nint)table + 8)));
            uint count;
            if (buckets >= 4.294967295e+09)
                count = uint.MaxValue;
            else
                count = (uint)buckets;
            bqd(table, count + 1);
        }
        return grow;
    }
    /// <summary>
    /// The link lies 20 bytes into each node. The node's first word must equal the stored key
    /// pointer for the search to stop.
    /// </summary>
    internal static OjTable.bucket* FindOjInBucket(NrTable* table, OjTable.bucket* bucket, MeshItem** key)
    {
        OjTable.bucket* link = (OjTable.bucket*)*(int*)bucket;
        if (link != null)
        {
            uint keyValue = *(uint*)key;
            do
            {
                OjTable.bucket* node = (OjTable.bucket*)((nint)link - 20);
                if ((byte)((int)keyValue == *(int*)node ? 1 : 0) != 0)
                    break;
                link = (OjTable.bucket*)*(int*)link;
            } while (link != null);
        }
        return link;
    }
    internal static void ClearOkBuckets(OkTable* table)
    {
        // Each visited chain goes to brw, and a zero base skips both the walk and the delete.
        uint buckets = *(uint*)((nint)table + 4);
        if (buckets != 0)
        {
            OkTable.bucket* current = (OkTable.bucket*)*(int*)((nint)table + 12);
            OkTable.bucket* end = (OkTable.bucket*)((nint)(*(int*)((nint)table + 8)) * 4 + (nint)buckets);
            if (current != end)
            {
                do
                {
                    OkTable.bucket* node = (OkTable.bucket*)*(int*)current;
                    *(int*)current = 0;
                    brw(table, node);
                    current = (OkTable.bucket*)((nint)current + 4);
                } while (current != end);
            }
            delete((void*)*(int*)((nint)table + 4));
        }
    }
    /// <summary>
    /// Uses the same growth rule as ReserveKiCapacity, ending in bqf.
    /// </summary>
    internal static bool ReserveNsCapacity(NsTable* table, uint size)
    {
        int needed;
        if (size < (uint)*(int*)((nint)table + 12))
            needed = 0;
        else
            needed = 1;
        bool grow = (byte)needed != 0;
        if (grow)
        {
            uint grown = (uint)*(int*)((nint)table + 32);
            grown = (grown >> 1) + grown;
            uint target;
            if (grown > size)
                target = grown;
            else
                target = size;
            double buckets = System.Math.Floor((double)target / (double)(*(float*)((nint)table + 8)));
            uint count;
            if (buckets >= 4.294967295e+09)
                count = uint.MaxValue;
            else
                count = (uint)buckets;
            bqf(table, count + 1);
        }
        return grow;
    }
    /// <summary>
    /// Uses a 20-byte link offset, as in FindOjInBucket. The returned link is null when no node's
    /// first word matches.
    /// </summary>
    internal static OkTable.bucket* FindOkInBucket(NsTable* table, OkTable.bucket* bucket, Face** key)
    {
        OkTable.bucket* link = (OkTable.bucket*)*(int*)bucket;
        if (link != null)
        {
            uint keyValue = *(uint*)key;
            do
            {
                OkTable.bucket* node = (OkTable.bucket*)((nint)link - 20);
                if ((byte)((int)keyValue == *(int*)node ? 1 : 0) != 0)
                    break;
                link = (OkTable.bucket*)*(int*)link;
            } while (link != null);
        }
        return link;
    }
    internal static void ClearOlBuckets(OlTable* table)
    {
        // Each visited chain goes to brz, and the array is deleted last.
        uint buckets = *(uint*)((nint)table + 4);
        if (buckets != 0)
        {
            OlTable.bucket* current = (OlTable.bucket*)*(int*)((nint)table + 12);
            OlTable.bucket* end = (OlTable.bucket*)((nint)(*(int*)((nint)table + 8)) * 4 + (nint)buckets);
            if (current != end)
            {
                do
                {
                    OlTable.bucket* node = (OlTable.bucket*)*(int*)current;
                    *(int*)current = 0;
                    brz(table, node);
                    current = (OlTable.bucket*)((nint)current + 4);
                } while (current != end);
            }
            delete((void*)*(int*)((nint)table + 4));
        }
    }
    /// <summary>
    /// Uses the same growth rule as ReserveKiCapacity, ending in bqh.
    /// </summary>
    internal static bool ReserveNtCapacity(NtTable* table, uint size)
    {
        int needed;
        if (size < (uint)*(int*)((nint)table + 12))
            needed = 0;
        else
            needed = 1;
        bool grow = (byte)needed != 0;
        if (grow)
        {
            uint grown = (uint)*(int*)((nint)table + 32);
            grown = (grown >> 1) + grown;
            uint target;
            if (grown > size)
                target = grown;
            else
                target = size;
            double buckets = System.Math.Floor((double)target / (double)(*(float*)((nint)table + 8)));
            uint count;
            if (buckets >= 4.294967295e+09)
                count = uint.MaxValue;
            else
                count = (uint)buckets;
            bqh(table, count + 1);
        }
        return grow;
    }
    /// <summary>
    /// Also uses a 20-byte link offset. Only the first word of each node is compared.
    /// </summary>
    internal static OlTable.bucket* FindOlInBucket(NtTable* table, OlTable.bucket* bucket, MeshFace** key)
    {
        OlTable.bucket* link = (OlTable.bucket*)*(int*)bucket;
        if (link != null)
        {
            uint keyValue = *(uint*)key;
            do
            {
                OlTable.bucket* node = (OlTable.bucket*)((nint)link - 20);
                if ((byte)((int)keyValue == *(int*)node ? 1 : 0) != 0)
                    break;
                link = (OlTable.bucket*)*(int*)link;
            } while (link != null);
        }
        return link;
    }
    internal static void ClearOoBuckets(OoTable* table)
    {
        // Each visited chain goes to bsc, and the array is deleted last.
        uint buckets = *(uint*)((nint)table + 4);
        if (buckets != 0)
        {
            OoTable.bucket* current = (OoTable.bucket*)*(int*)((nint)table + 12);
            OoTable.bucket* end = (OoTable.bucket*)((nint)(*(int*)((nint)table + 8)) * 4 + (nint)buckets);
            if (current != end)
            {
                do
                {
                    OoTable.bucket* node = (OoTable.bucket*)*(int*)current;
                    *(int*)current = 0;
                    bsc(table, node);
                    current = (OoTable.bucket*)((nint)current + 4);
                } while (current != end);
            }
            delete((void*)*(int*)((nint)table + 4));
        }
    }
    /// <summary>
    /// Uses the same growth rule as ReserveKiCapacity, ending in bqj. It returns true whenever size
    /// has reached the threshold at offset 12.
    /// </summary>
    internal static bool ReserveNuCapacity(NuTable* table, uint size)
    {
        int needed;
        if (size < (uint)*(int*)((nint)table + 12))
            needed = 0;
        else
            needed = 1;
        bool grow = (byte)needed != 0;
        if (grow)
        {
            uint grown = (uint)*(int*)((nint)table + 32);
            grown = (grown >> 1) + grown;
            uint target;
            if (grown > size)
                target = grown;
            else
                target = size;
            double buckets = System.Math.Floor((double)target / (double)(*(float*)((nint)table + 8)));
            uint count;
            if (buckets >= 4.294967295e+09)
                count = uint.MaxValue;
            else
                count = (uint)buckets;
            bqj(table, count + 1);
        }
        return grow;
    }
}
