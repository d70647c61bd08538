/*
 * Low-level helpers that work on raw native memory laid out as three-word vectors, chained
 * hash-bucket tables, a linked node tree and exception objects used by the mesh code. Vectors are
 * read as a start word at offset 0, a used-end word at 4 and a storage-end word at 8. The clear
 * routines free the block and then zero all three words so the vector reads as empty again. Hash
 * lookups walk one bucket's chain and step back from each link to its node start; the release
 * routines detach each chain before freeing its nodes and then the bucket array. Element
 * construction wraps the write in try/finally, and range moves use memmove and return the
 * destination end.
 */
using std;
using boost;
using boost.unordered_detail;
using carve.mesh;
using carve.geom;

unsafe internal partial class NativeCSG
{
    /// <summary>
    /// Compares only the first 32-bit word of each key; any further bytes of the keys are ignored.
    /// </summary>
    internal static bool ScalarKeysEqual(IntKey* key, IntKey* _Right)
    {
        return *(int*)key == *(int*)_Right;
    }

    /// <summary>
    /// Returns the element count to reserve: the current storage size grown by half, raised to
    /// _Count when that is still too small. Example: storage of 10 four-byte elements with _Count
    /// 11 gives 10 + 5 = 15; with _Count 20 the result is 20.
    /// </summary>
    internal static uint GrowCapacity(VectorBase* vector, uint _Count)
    {
        uint result;
        // Storage size in elements is the byte distance from the start word to the storage-end
        // word at offset 8, divided by four.
        uint num = (uint)(*(int*)((byte*)vector + 8) - *(int*)vector >> 2);
        uint num2 = num >> 1;
        // If adding half would pass 1073741823, growth is dropped and result becomes 0, so the
        // final value falls back to _Count.
        if (1073741823u - num2 < num)
        {
            result = 0u;
        }
        else
        {
            result = num2 + num;
        }
        uint num3 = result;
        // The requested count wins whenever the grown size does not cover it.
        if (result < _Count)
        {
            num3 = _Count;
        }
        return num3;
    }

    /// <summary>
    /// Writes the value pointed to by _Pval into _Count consecutive four-byte slots starting at
    /// _Ptr and returns the address just past the last one; vector is not read.
    /// </summary>
    internal static uint* FillRange(VectorBase* vector, uint* _Ptr, uint _Count, uint* _Pval)
    {
        uint* ptr = _Ptr;
        uint num = _Count;
        if (0u < _Count)
        {
            do
            {
                *ptr = *_Pval;
                num -= 1u;
                ptr++;
            }
            while (num > 0u);
        }
        // The return address is computed from _Count rather than from the advanced cursor; with
        // _Count 0 nothing is written and _Ptr comes back unchanged.
        return (uint*)((byte*)_Ptr + _Count * 4u);
    }

    /// <summary>
    /// Frees the whole block in one call; allocator and count are not read.
    /// </summary>
    internal static void DeallocateBlock(BlockAllocator* allocator, uint* _Ptr, uint count)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// Frees the node block in one call; allocator and count are not read.
    /// </summary>
    internal static void DeallocateNodeBlock(RebindAllocator* allocator, gk._Node* _Ptr, uint count)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// Lexicographic less-than over three doubles: the first component that differs decides, and
    /// equal vectors give false. Example: left (1,2,5) against right (1,3,0) returns true at the
    /// second component.
    /// </summary>
    internal static bool VectorLessThan(Vector3* left, Vector3* right)
    {
        Vector3* ptr = right;
        uint num = 0u;
        // The byte offset from right to left lets one cursor walk right's components while reading
        // left's component at the same position.
        int num2 = (int)((byte*)left - (byte*)right);
        do
        {
            if (*(double*)((byte*)ptr + num2) < *(double*)ptr)
            {
                return true;
            }
            if (*(double*)((byte*)ptr + num2) > *(double*)ptr)
            {
                return false;
            }
            num = num + 1u;
            // Each step advances by the 8 bytes of one double, so exactly three components are
            // compared.
            ptr = (Vector3*)((byte*)ptr + 8);
        }
        while (num < 3u);
        return false;
    }

    /// <summary>
    /// Copies the element range [_First,_Last) to _Ptr through axn, passing the allocator field 12
    /// bytes into allocator and a non-scalar iterator tag; the result is whatever axn returns.
    /// </summary>
    internal static carve.djset.djset.DisjointElement* CopyDisjointElements(AllocatorTag* allocator, carve.djset.djset.DisjointElement* _First, carve.djset.djset.DisjointElement* _Last, carve.djset.djset.DisjointElement* _Ptr)
    {
        _Nonscalar_ptr_iterator_tag _Iter_cat = default(_Nonscalar_ptr_iterator_tag);
        return axn(_First, _Last, _Ptr, (dj*)((byte*)allocator + 12), 0, _Iter_cat);
    }

    /// <summary>
    /// Moves the face pointers in [_First,_Last) to _Ptr with memmove, so overlapping ranges are
    /// allowed, and returns the address just past the last moved pointer. Example: three pointers
    /// are 12 bytes and the result is _Ptr + 3.
    /// </summary>
    internal static Face** MoveFaceRange(VectorSlot* slot, Face** _First, Face** _Last, Face** _Ptr)
    {
        // The byte count is the element count times four; shifting before multiplying drops any
        // partial element.
        uint num = (uint)(int)(((int)_Last - (int)_First >> 2) * 4);
        return (Face**)((uint)memmove((void*)_Ptr, (void*)_First, num) + num);
    }

    /// <summary>
    /// Constructs one face pointer in place by copying *_Src into *_Pdest; a null destination skips
    /// the write.
    /// </summary>
    internal static void ConstructFacePointer(FaceAllocator* _Alval, Face** _Pdest, Face** _Src)
    {
        Face** ptr = _Pdest;
        bool flag = false;
        // flag turns true only after the write finishes, so if the copy throws, the finally block
        // sees it false and frees the destination.
        try
        {
            if (_Pdest == null)
            {
                flag = true;
            }
            else
            {
                *_Pdest = *_Src;
                flag = true;
            }
        }
        finally
        {
            if (!flag)
            {
                delete((void*)ptr, (void*)_Pdest);
            }
        }
    }

    /// <summary>
    /// Same in-place copy as ConstructFacePointer, with the original destination address kept in a
    /// separate local for the cleanup call.
    /// </summary>
    internal static void ConstructFacePointerChecked(FaceAllocator* _Alval, Face** _Pdest, Face** _Src)
    {
        void* value = _Pdest;
        Face** ptr = _Pdest;
        bool flag = false;
        try
        {
            if (_Pdest == null)
            {
                flag = true;
            }
            else
            {
                *_Pdest = *_Src;
                flag = true;
            }
        }
        finally
        {
            if (!flag)
            {
                delete((void*)ptr, value);
            }
        }
    }

    /// <summary>
    /// Moves the four-byte elements of [_First,_Last) to _Ptr and returns the end of the copied
    /// range; memmove permits overlap.
    /// </summary>
    internal static uint* CopyBytesForward(VectorBase* vector, uint* _First, uint* _Last, uint* _Ptr)
    {
        uint num = (uint)(int)(((int)_Last - (int)_First >> 2) * 4);
        return (uint*)((uint)memmove((void*)_Ptr, (void*)_First, num) + num);
    }

    /// <summary>
    /// Places the range so that it ends at _Dest and returns its new start. Example: 4 elements (16
    /// bytes) with _Dest at address 100 are copied to 84..99 and 84 is returned.
    /// </summary>
    internal static uint* CopyBytesBackward(uint* _First, uint* _Last, uint* _Dest)
    {
        uint num = (uint)(int)(((int)_Last - (int)_First >> 2) * 4);
        uint* ptr = (uint*)((byte*)_Dest - num);
        memmove((void*)ptr, (void*)_First, num);
        return ptr;
    }

    /// <summary>
    /// Exchanges two signed bytes through a temporary.
    /// </summary>
    internal static void SwapBytes(sbyte* _Left, sbyte* _Right)
    {
        sbyte b = *_Left;
        *_Left = *_Right;
        *_Right = b;
    }

    /// <summary>
    /// Puts a face record into its initial state: the word at 0 becomes ani - 1, the ints at 4
    /// through 16 and at 56 and 60 become 0, the double at 24 ends as 1, and the doubles at 32, 40
    /// and 48 end as 0. Returns the same pointer so the call can sit inside an expression.
    /// </summary>
    internal static Face* InitializeBounds(Face* face)
    {
        *(int*)face = ani - 1;
        *(int*)((byte*)face + 4) = 0;
        *(int*)((byte*)face + 8) = 0;
        *(int*)((byte*)face + 12) = 0;
        *(int*)((byte*)face + 16) = 0;
        *(double*)((byte*)face + 24) = 0d;
        *(double*)((byte*)face + 32) = 0d;
        *(double*)((byte*)face + 40) = 0d;
        *(double*)((byte*)face + 24) = 0d;
        *(double*)((byte*)face + 32) = 0d;
        *(double*)((byte*)face + 40) = 0d;
        *(double*)((byte*)face + 24) = 1d;
        *(double*)((byte*)face + 48) = 0d;
        *(int*)((byte*)face + 56) = 0;
        *(int*)((byte*)face + 60) = 0;
        return face;
    }

    /// <summary>
    /// Copies the first word of slot into result and returns result for chaining.
    /// </summary>
    internal static FieldRef* GetFirstField(VectorSlot* slot, FieldRef* result)
    {
        *(int*)result = *(int*)slot;
        return result;
    }

    /// <summary>
    /// Copies the word at offset 4 of slot into result and returns result.
    /// </summary>
    internal static FieldRef* GetSecondField(VectorSlot* slot, FieldRef* result)
    {
        *(int*)result = *(int*)((byte*)slot + 4);
        return result;
    }

    /// <summary>
    /// Empties a vector. When storage exists, edh is called on the vector before the block is
    /// freed; all three words are then zeroed, so a second call does nothing.
    /// </summary>
    internal static void ClearVectorStorage(VertexVector* vector)
    {
        // A zero start word means there is no block, so neither edh nor delete runs.
        if (*(int*)vector != 0)
        {
            edh((_Container_base0*)vector);
            delete(*(int*)vector);
        }
        *(int*)vector = 0;
        *(int*)((byte*)vector + 4) = 0;
        *(int*)((byte*)vector + 8) = 0;
    }

    /// <summary>
    /// Same release-and-reset sequence as ClearVectorStorage, applied to a vector of pointers.
    /// </summary>
    internal static void ClearPointerVector(PointerVector* vector)
    {
        if (*(int*)vector != 0)
        {
            edh((_Container_base0*)vector);
            delete(*(int*)vector);
        }
        *(int*)vector = 0;
        *(int*)((byte*)vector + 4) = 0;
        *(int*)((byte*)vector + 8) = 0;
    }

    /// <summary>
    /// Frees the block in one call; count is not read.
    /// </summary>
    internal static void DeallocateVertexBlock(VertexAllocator* allocator, MeshFace* _Ptr, uint count)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// Frees the block of vertex pointers in one call; count is not read.
    /// </summary>
    internal static void DeallocateVertexPointerBlock(VertexPointerAllocator* allocator, MeshVertex** _Ptr, uint count)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// Returns 0, 1 or 2, the index of the component with the largest absolute value. Comparisons
    /// are strict, so ties go to the lower index: (1, -3, 3) gives 1.
    /// </summary>
    internal static int GetDominantAxis(Vector3* vector)
    {
        double largest;
        int result = 0;
        largest = System.Math.Abs(*(double*)vector);
        double value = System.Math.Abs(*(double*)((byte*)vector + 8));
        if (value > largest)
        {
            largest = value;
            result = 1;
        }
        if (System.Math.Abs(*(double*)((byte*)vector + 16)) > largest)
        {
            result = 2;
        }
        return result;
    }

    /// <summary>
    /// Releases the bucket table stored 16 bytes into the map.
    /// </summary>
    internal static void ReleaseBuckets(gr* map)
    {
        ReleaseBucketChains((BucketTable*)((byte*)map + 16));
    }

    /// <summary>
    /// Forwards to ReleaseBucketChains unchanged.
    /// </summary>
    internal static void ReleaseBucketTable(BucketTable* table)
    {
        ReleaseBucketChains(table);
    }

    /// <summary>
    /// Frees every node of every chain and then the bucket array; nothing happens when the array
    /// word at offset 4 is zero.
    /// </summary>
    internal static void ReleaseBucketChains(BucketTable* table)
    {
        uint num = (uint)(*(int*)((byte*)table + 4));
        if (num != 0u)
        {
            BucketTable.bucket* ptr = (BucketTable.bucket*)(*(int*)((byte*)table + 12));
            // The walk bound adds four bytes per slot, the count read from offset 8, to the array
            // address.
            BucketTable.bucket* end = (BucketTable.bucket*)(*(int*)((byte*)table + 8) * 4 + (int)num);
            if (ptr != end)
            {
                do
                {
                    // The chain head is taken and its slot cleared before any node is freed, so
                    // the slot never refers to freed memory.
                    BucketTable.bucket* first = (BucketTable.bucket*)(*(int*)ptr);
                    *(int*)ptr = 0;
                    BucketTable.bucket* next = first;
                    if (first != null)
                    {
                        do
                        {
                            BucketTable.bucket* current = next;
                            // The next link is read before the current node is freed, because the
                            // link lives inside that node.
                            next = (BucketTable.bucket*)(*(int*)next);
                            // Links sit 8 bytes into each node, so the node's own start is 8 bytes
                            // back.
                            delete((void*)((byte*)current - 8));
                        }
                        while (next != null);
                    }
                    ptr = (BucketTable.bucket*)((byte*)ptr + 4);
                }
                while (ptr != end);
            }
            // The bucket array is freed only after all chains are gone.
            delete(*(int*)((byte*)table + 4));
        }
    }

    /// <summary>
    /// Grows the table when n reaches the threshold at offset 12 and reports whether it did. The
    /// target is the larger of n and one and a half times the size at offset 32, divided by the
    /// float at offset 8, floored, clamped to uint.MaxValue, plus one, and handed to axi.
    /// </summary>
    internal static bool RehashIfNeeded(HashTableBase2* table, uint n)
    {
        bool flag = n >= (uint)(*(int*)((byte*)table + 12));
        if (flag)
        {
            uint next = (uint)(*(int*)((byte*)table + 32));
            next = (next >> 1) + next;
            uint num;
            if (next > n)
            {
                num = next;
            }
            else
            {
                num = n;
            }
            // Example: size 10 gives 15, and with n 12 the target stays 15; with 0.75 at offset 8,
            // 15 / 0.75 = 20, so axi receives 21.
            double value = System.Math.Floor(num / (double)(*(float*)((byte*)table + 8)));
            uint num2;
            // The clamp keeps the double-to-uint conversion inside the uint range.
            if (value >= 4.294967295E+09)
            {
                num2 = uint.MaxValue;
            }
            else
            {
                num2 = (uint)value;
            }
            axi(table, num2 + 1u);
        }
        // false means the table was left untouched.
        return flag;
    }

    /// <summary>
    /// Searches one bucket's chain for the node whose first word equals the first word of *k.
    /// Returns the matching node's link, not its start, or null when the chain ends without a
    /// match.
    /// </summary>
    internal static BucketTable.bucket* FindBucketNode(HashTableBase2* table, BucketTable.bucket* bucket, MeshFace** k)
    {
        BucketTable.bucket* ptr = (BucketTable.bucket*)(*(int*)bucket);
        if (ptr != null)
        {
            uint num = (uint)(*(int*)k);
            BucketTable.bucket* ptr2;
            do
            {
                if (ptr != null)
                {
                    // The link sits 8 bytes into the node; stepping back reaches the node start,
                    // where the key word is stored.
                    ptr2 = (BucketTable.bucket*)((byte*)ptr - 8);
                }
                else
                {
                    ptr2 = null;
                }
                if ((int)num == *(int*)ptr2)
                {
                    break;
                }
                ptr = (BucketTable.bucket*)(*(int*)ptr);
            }
            while (ptr != null);
        }
        return ptr;
    }

    /// <summary>
    /// Frees the node held at offset 4 when there is one; no value cleanup runs before the free.
    /// </summary>
    internal static void ReleaseNodeConstructor(BucketTable.node_constructor* constructor)
    {
        uint num = (uint)(*(int*)((byte*)constructor + 4));
        if (num != 0u)
        {
            delete(num);
        }
    }

    /// <summary>
    /// Frees the bucket array whose address is at offset 4, if that word is nonzero.
    /// </summary>
    internal static void ReleaseHashBuckets(ha* holder)
    {
        uint num = (uint)(*(int*)((byte*)holder + 4));
        if (num != 0u)
        {
            delete(num);
        }
    }

    /// <summary>
    /// Delegates the range copy to azh, passing the allocator field 12 bytes into the vector and a
    /// non-scalar tag.
    /// </summary>
    internal static MeshFace* CopyVertexRange(VertexVector* vector, MeshFace* _First, MeshFace* _Last, MeshFace* _Ptr)
    {
        _Nonscalar_ptr_iterator_tag _Iter_cat = default(_Nonscalar_ptr_iterator_tag);
        return azh(_First, _Last, _Ptr, (VertexAllocator*)((byte*)vector + 12), 0, _Iter_cat);
    }

    /// <summary>
    /// Allocates l bucket slots through azc and fills each with the word read from v. Offset 12
    /// receives the count, offset 4 the array, and offset 8 acts as a cursor that ends at the array
    /// end once every slot is written.
    /// </summary>
    internal static void InitializeBuckets(ha* holder, BucketTable.bucket* v, uint l)
    {
        *(int*)((byte*)holder + 12) = (int)l;
        BucketTable.bucket* ptr = azc(l, 0);
        *(int*)((byte*)holder + 4) = (int)ptr;
        // The end is four bytes per slot past the array start; with l 0, start equals end and the
        // fill loop is skipped.
        BucketTable.bucket* ptr2 = (BucketTable.bucket*)(*(int*)((byte*)holder + 12) * 4 + (byte*)ptr);
        *(int*)((byte*)holder + 8) = (int)ptr;
        if (ptr != ptr2)
        {
            do
            {
                void* value = (void*)(*(int*)((byte*)holder + 8));
                BucketTable.bucket* ptr3 = (BucketTable.bucket*)value;
                bool flag = false;
                // Each slot write has its own try/finally that frees the slot address if the write
                // throws; a null slot address skips the write.
                try
                {
                    if (value == null)
                    {
                        flag = true;
                    }
                    else
                    {
                        *(int*)value = *(int*)v;
                        flag = true;
                    }
                }
                finally
                {
                    if (!flag)
                    {
                        delete((void*)ptr3, value);
                    }
                }
                *(int*)((byte*)holder + 8) += 4;
            }
            while ((BucketTable.bucket*)(uint)(*(int*)((byte*)holder + 8)) != ptr2);
        }
    }

    /// <summary>
    /// Clears the table stored 16 bytes into the map.
    /// </summary>
    internal static void ClearTableWrapper(hb* map)
    {
        ClearBucketChains((UnorderedTable*)((byte*)map + 16));
    }

    /// <summary>
    /// Forwards to ClearBucketChains unchanged.
    /// </summary>
    internal static void ClearTable(UnorderedTable* table)
    {
        ClearBucketChains(table);
    }

    /// <summary>
    /// Same release-and-reset sequence as the other vector clears.
    /// </summary>
    internal static void ClearHashVector(hj* vector)
    {
        if (*(int*)vector != 0)
        {
            edh((_Container_base0*)vector);
            delete(*(int*)vector);
        }
        *(int*)vector = 0;
        *(int*)((byte*)vector + 4) = 0;
        *(int*)((byte*)vector + 8) = 0;
    }

    /// <summary>
    /// Forwards to ClearHashBuckets unchanged.
    /// </summary>
    internal static void ClearUnorderedTable(UnorderedSet* set)
    {
        ClearHashBuckets(set);
    }

    /// <summary>
    /// Same release-and-reset sequence as ClearVectorStorage.
    /// </summary>
    internal static void ClearVectorBase(VectorBase* vector)
    {
        if (*(int*)vector != 0)
        {
            edh((_Container_base0*)vector);
            delete(*(int*)vector);
        }
        *(int*)vector = 0;
        *(int*)((byte*)vector + 4) = 0;
        *(int*)((byte*)vector + 8) = 0;
    }

    /// <summary>
    /// Walks the bucket array like ReleaseBucketChains, but hands each detached chain to aye
    /// instead of freeing its nodes here; the array is freed afterwards.
    /// </summary>
    internal static void ClearBucketChains(UnorderedTable* table)
    {
        uint num = (uint)(*(int*)((byte*)table + 4));
        if (num != 0u)
        {
            UnorderedTable.bucket* ptr = (UnorderedTable.bucket*)(*(int*)((byte*)table + 12));
            UnorderedTable.bucket* end = (UnorderedTable.bucket*)(*(int*)((byte*)table + 8) * 4 + (int)num);
            if (ptr != end)
            {
                do
                {
                    UnorderedTable.bucket* first = (UnorderedTable.bucket*)(*(int*)ptr);
                    *(int*)ptr = 0;
                    aye(table, first);
                    ptr = (UnorderedTable.bucket*)((byte*)ptr + 4);
                }
                while (ptr != end);
            }
            delete(*(int*)((byte*)table + 4));
        }
    }

    /// <summary>
    /// Same walk for a set: each detached chain goes to ayf, then the bucket array at offset 4 is
    /// freed.
    /// </summary>
    internal static void ClearHashBuckets(UnorderedSet* set)
    {
        uint num = (uint)(*(int*)((byte*)set + 4));
        if (num != 0u)
        {
            UnorderedSet.bucket* ptr = (UnorderedSet.bucket*)(*(int*)((byte*)set + 12));
            UnorderedSet.bucket* end = (UnorderedSet.bucket*)(*(int*)((byte*)set + 8) * 4 + (int)num);
            if (ptr != end)
            {
                do
                {
                    UnorderedSet.bucket* first = (UnorderedSet.bucket*)(*(int*)ptr);
                    *(int*)ptr = 0;
                    ayf(set, first);
                    ptr = (UnorderedSet.bucket*)((byte*)ptr + 4);
                }
                while (ptr != end);
            }
            delete(*(int*)((byte*)set + 4));
        }
    }

    /// <summary>
    /// Same release-and-reset sequence as ClearVectorStorage.
    /// </summary>
    internal static void ClearVectorWithBase(VectorBase* vector)
    {
        if (*(int*)vector != 0)
        {
            edh((_Container_base0*)vector);
            delete(*(int*)vector);
        }
        *(int*)vector = 0;
        *(int*)((byte*)vector + 4) = 0;
        *(int*)((byte*)vector + 8) = 0;
    }

    /// <summary>
    /// Frees the block whose address is the first word of holder.
    /// </summary>
    internal static void FreeStorage(StorageHolder* holder)
    {
        delete(*(int*)holder);
    }

    /// <summary>
    /// Frees the block whose address is stored at offset 4 of buffer.
    /// </summary>
    internal static void FreeBuffer(hr* buffer)
    {
        delete(*(int*)((byte*)buffer + 4));
    }

    /// <summary>
    /// Frees the tree node block in one call; count is not read.
    /// </summary>
    internal static void DeallocateTreeNodeBlock(hs* allocator, ht._Node* _Ptr, uint count)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// Frees the map node block in one call; count is not read.
    /// </summary>
    internal static void DeallocateMapNodeBlock(hu* allocator, MeshKeyTreeNodeHolder._Node* _Ptr, uint count)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// Frees a subtree by looping along the link at offset 0 and recursing into the link at offset
    /// 8, stopping at a node whose byte at offset 17 is nonzero. That stopping node is not freed,
    /// and recursion depth grows only along offset-8 links.
    /// </summary>
    internal static void DestroyTree(MeshKeyTree* tree, MeshKeyTreeNodeHolder._Node* _Rootnode)
    {
        MeshKeyTreeNodeHolder._Node* ptr = _Rootnode;
        if (*((sbyte*)_Rootnode + 17) == 0)
        {
            do
            {
                DestroyTree(tree, (MeshKeyTreeNodeHolder._Node*)(*(int*)((byte*)ptr + 8)));
                // The next node is read before the current one is freed.
                ptr = (MeshKeyTreeNodeHolder._Node*)(*(int*)ptr);
                delete((void*)_Rootnode);
                _Rootnode = ptr;
            }
            while (*((sbyte*)ptr + 17) == 0);
        }
    }

    /// <summary>
    /// Reads the head node address at offset 4 of the tree and returns the address of the link 4
    /// bytes into that node.
    /// </summary>
    internal static MeshKeyTreeNodeHolder._Node** GetRootLink(MeshKeyTree* tree)
    {
        return (MeshKeyTreeNodeHolder._Node**)(*(int*)((byte*)tree + 4) + 4);
    }

    /// <summary>
    /// Returns the address of the byte at offset 16 of the node.
    /// </summary>
    internal static sbyte* GetIsNilFlag(MeshKeyTreeNodeHolder._Node* _Pnode)
    {
        return (sbyte*)((byte*)_Pnode + 16);
    }

    /// <summary>
    /// Returns the address of the byte at offset 17, the same byte DestroyTree tests to stop.
    /// </summary>
    internal static sbyte* GetIsLeafFlag(MeshKeyTreeNodeHolder._Node* _Pnode)
    {
        return (sbyte*)((byte*)_Pnode + 17);
    }

    /// <summary>
    /// The link at offset 0 is the node address itself, reinterpreted.
    /// </summary>
    internal static MeshKeyTreeNodeHolder._Node** AsNodePointer(MeshKeyTreeNodeHolder._Node* _Pnode)
    {
        return (MeshKeyTreeNodeHolder._Node**)_Pnode;
    }

    /// <summary>
    /// Returns the address of the link at offset 4.
    /// </summary>
    internal static MeshKeyTreeNodeHolder._Node** GetLeftLink(MeshKeyTreeNodeHolder._Node* _Pnode)
    {
        return (MeshKeyTreeNodeHolder._Node**)((byte*)_Pnode + 4);
    }

    /// <summary>
    /// Returns the address of the link at offset 8, the one DestroyTree recurses into.
    /// </summary>
    internal static MeshKeyTreeNodeHolder._Node** GetRightLink(MeshKeyTreeNodeHolder._Node* _Pnode)
    {
        return (MeshKeyTreeNodeHolder._Node**)((byte*)_Pnode + 8);
    }

    /// <summary>
    /// Sets the leading word to ani - 1 and the three doubles at offsets 8, 16 and 24 to zero, then
    /// returns point.
    /// </summary>
    internal static MeshFace* ResetPoint(MeshFace* point)
    {
        *(int*)point = ani - 1;
        *(double*)((byte*)point + 8) = 0d;
        *(double*)((byte*)point + 16) = 0d;
        *(double*)((byte*)point + 24) = 0d;
        return point;
    }

    /// <summary>
    /// Looks the key up through azq and returns the address 8 bytes past the node azq returns,
    /// where the mapped value begins.
    /// </summary>
    internal static MapNodeValue* FindMappedValue(boost.hd* map, HashKey* k)
    {
        return (MapNodeValue*)((byte*)azq((HashSetTable*)map, k) + 8);
    }

    /// <summary>
    /// Appends one pointer. When _Val points into this same vector, its index is saved first; after
    /// azt is called on a full vector, the source is found again from that index and the base read
    /// afterwards, so the copy does not rely on an address taken before that call.
    /// </summary>
    internal static void InsertPointerAtEnd(PointerVector* vector, MeshVertex** _Val)
    {
        uint last = (uint)(*(int*)((byte*)vector + 4));
        // Inside test: _Val is below the used-end word and not below the start word.
        if (!((uint)_Val >= last) && !((uint)(*(int*)vector) > (uint)_Val))
        {
            // Index example: start 1000 and _Val 1008 give index 2.
            int num = (int)_Val - *(int*)vector >> 2;
            // Full means the used-end word equals the storage-end word at offset 8.
            if ((int)last == *(int*)((byte*)vector + 8))
            {
                azt(vector, 1u);
            }
            MeshVertex** ptr = (MeshVertex**)(num * 4 + *(int*)vector);
            MeshVertex** ptr2 = (MeshVertex**)(*(int*)((byte*)vector + 4));
            MeshVertex** ptr3 = ptr2;
            // Same construct-with-cleanup pattern: the new slot is freed only if the copy throws.
            bool flag = false;
            try
            {
                if (ptr2 == null)
                {
                    flag = true;
                }
                else
                {
                    *(int*)ptr2 = *(int*)ptr;
                    flag = true;
                }
            }
            finally
            {
                if (!flag)
                {
                    delete((void*)ptr3, (void*)ptr2);
                }
            }
            *(int*)((byte*)vector + 4) += 4;
        }
        else
        {
            // When _Val lies outside the vector, *_Val is read directly after any call to azt.
            if ((int)last == *(int*)((byte*)vector + 8))
            {
                azt(vector, 1u);
            }
            MeshVertex** next = (MeshVertex**)(*(int*)((byte*)vector + 4));
            MeshVertex** ptr4 = next;
            bool flag2 = false;
            try
            {
                if (next == null)
                {
                    flag2 = true;
                }
                else
                {
                    *(int*)next = *(int*)_Val;
                    flag2 = true;
                }
            }
            finally
            {
                if (!flag2)
                {
                    delete((void*)ptr4, (void*)next);
                }
            }
            *(int*)((byte*)vector + 4) += 4;
        }
    }

    /// <summary>
    /// Like the other clears, except each 16-byte slot's own storage is released through
    /// DestroyRange before the outer block is freed.
    /// </summary>
    internal static void ClearNodeMap(hz* vector)
    {
        if (*(int*)vector != 0)
        {
            edh((_Container_base0*)vector);
            DestroyRange(vector, (VectorSlot*)(*(int*)vector), (VectorSlot*)(*(int*)((byte*)vector + 4)));
            delete(*(int*)vector);
        }
        *(int*)vector = 0;
        *(int*)((byte*)vector + 4) = 0;
        *(int*)((byte*)vector + 8) = 0;
    }

    /// <summary>
    /// Copies the first word of value into result and returns result.
    /// </summary>
    internal static ic* AssignIterator(MapNodeValue* value, ic* result)
    {
        *(int*)result = *(int*)value;
        return result;
    }

    /// <summary>
    /// Same growth rule as RehashIfNeeded, applied to a HashSetTable and ending in bag. Example:
    /// size 10, n 12 and 1.0 at offset 8 give a target of 15, so bag receives 16.
    /// </summary>
    internal static bool RehashBucketsIfNeeded(HashSetTable* table, uint n)
    {
        bool flag = n >= (uint)(*(int*)((byte*)table + 12));
        if (flag)
        {
            uint next = (uint)(*(int*)((byte*)table + 32));
            next = (next >> 1) + next;
            uint num;
            if (next > n)
            {
                num = next;
            }
            else
            {
                num = n;
            }
            double value = System.Math.Floor(num / (double)(*(float*)((byte*)table + 8)));
            uint num2;
            if (value >= 4.294967295E+09)
            {
                num2 = uint.MaxValue;
            }
            else
            {
                num2 = (uint)value;
            }
            bag(table, num2 + 1u);
        }
        return flag;
    }

    /// <summary>
    /// Searches one chain for the node whose first two words both match the two words of *k; links
    /// sit 20 bytes into each node. Returns the matching link or null.
    /// </summary>
    internal static UnorderedTable.bucket* FindHashNode(HashSetTable* table, UnorderedTable.bucket* bucket, HashKey* k)
    {
        UnorderedTable.bucket* ptr = (UnorderedTable.bucket*)(*(int*)bucket);
        if (ptr != null)
        {
            UnorderedTable.bucket* value;
            uint next = (uint)(*(int*)k);
            do
            {
                if (ptr != null)
                {
                    value = (UnorderedTable.bucket*)((byte*)ptr - 20);
                }
                else
                {
                    value = null;
                }
                // A match on the first word alone is not enough; the walk continues until both
                // words agree.
                if ((int)next == *(int*)value && *(int*)((byte*)k + 4) == *(int*)((byte*)value + 4))
                {
                    break;
                }
                ptr = (UnorderedTable.bucket*)(*(int*)ptr);
            }
            while (ptr != null);
        }
        return ptr;
    }

    /// <summary>
    /// Empties each 16-byte slot of [_First,_Last) in place: its storage is released and its first
    /// three words zeroed, while the fourth word is left unchanged. The slots themselves are not
    /// freed.
    /// </summary>
    internal static void DestroyRange(hz* vector, VectorSlot* _First, VectorSlot* _Last)
    {
        VectorSlot* ptr = _First;
        if (_First != _Last)
        {
            do
            {
                if (*(int*)ptr != 0)
                {
                    edh((_Container_base0*)ptr);
                    delete(*(int*)ptr);
                }
                *(int*)ptr = 0;
                *(int*)((byte*)ptr + 4) = 0;
                *(int*)((byte*)ptr + 8) = 0;
                ptr = (VectorSlot*)((byte*)ptr + 16);
            }
            while (ptr != _Last);
        }
    }

    /// <summary>
    /// Frees the slot block in one call; count is not read.
    /// </summary>
    internal static void DeallocateRange(ia* allocator, VectorSlot* _Ptr, uint count)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// When the byte at offset 9 is nonzero, the value 8 bytes into the node goes to ayh before the
    /// node is freed; otherwise only the free runs.
    /// </summary>
    internal static void ReleaseNodeBuckets(UnorderedTable.node_constructor* constructor)
    {
        uint num = (uint)(*(int*)((byte*)constructor + 4));
        if (num != 0u)
        {
            if (*((byte*)constructor + 9) != 0)
            {
                HashNode* ptr = (HashNode*)num;
                ayh((MapNodeValue*)((byte*)ptr + 8));
            }
            delete(*(int*)((byte*)constructor + 4));
        }
    }

    /// <summary>
    /// Frees the block whose address is at offset 4, if that word is nonzero.
    /// </summary>
    internal static void ReleaseBuffer(ih* holder)
    {
        uint num = (uint)(*(int*)((byte*)holder + 4));
        if (num != 0u)
        {
            delete(num);
        }
    }

    /// <summary>
    /// Passes t to avx along with the field 32 bytes into the exception and returns the same
    /// exception, so tagging calls can be chained.
    /// </summary>
    internal static carve.exception* WithPointerTag(carve.exception* error, d.z* t)
    {
        avx((aw*)((byte*)error + 32), (sbyte*)t);
        return error;
    }

    /// <summary>
    /// Unlike the pointer variants, the integer value *t is passed, through edo.
    /// </summary>
    internal static carve.exception* WithIntTag(carve.exception* error, int* t)
    {
        edo((aw*)((byte*)error + 32), *t);
        return error;
    }

    /// <summary>
    /// Same tagging call as WithPointerTag, for a different tag type.
    /// </summary>
    internal static carve.exception* WithAddressTag(carve.exception* error, d.ai* t)
    {
        avx((aw*)((byte*)error + 32), (sbyte*)t);
        return error;
    }

    /// <summary>
    /// Moves vertex pointers with memmove, so overlap is allowed, and returns the end of the moved
    /// range.
    /// </summary>
    internal static MeshVertex** MoveVertexPointerRange(PointerVector* vector, MeshVertex** _First, MeshVertex** _Last, MeshVertex** _Ptr)
    {
        uint num = (uint)(int)(((int)_Last - (int)_First >> 2) * 4);
        return (MeshVertex**)((uint)memmove((void*)_Ptr, (void*)_First, num) + num);
    }

    /// <summary>
    /// Constructs one mesh pointer in place, skipping a null destination and freeing it if the copy
    /// throws.
    /// </summary>
    internal static void ConstructMeshPointer(ig* _Alval, MeshItem** _Pdest, MeshItem** _Src)
    {
        void* value = _Pdest;
        MeshItem** ptr = _Pdest;
        bool flag = false;
        try
        {
            if (_Pdest == null)
            {
                flag = true;
            }
            else
            {
                *_Pdest = *_Src;
                flag = true;
            }
        }
        finally
        {
            if (!flag)
            {
                delete((void*)ptr, value);
            }
        }
    }

    /// <summary>
    /// Delegates the slot range copy to bcc, passing the allocator field 12 bytes into the vector.
    /// </summary>
    internal static VectorSlot* CopyRangeUnchecked(hz* vector, VectorSlot* _First, VectorSlot* _Last, VectorSlot* _Ptr)
    {
        _Nonscalar_ptr_iterator_tag _Iter_cat = default(_Nonscalar_ptr_iterator_tag);
        return bcc(_First, _Last, _Ptr, (ia*)((byte*)vector + 12), 0, _Iter_cat);
    }

    /// <summary>
    /// Same fill as InitializeBuckets, with the slot array allocated through bbn.
    /// </summary>
    internal static void InitializeHashBuckets(ih* holder, UnorderedTable.bucket* v, uint l)
    {
        *(int*)((byte*)holder + 12) = (int)l;
        UnorderedTable.bucket* ptr = bbn(l, 0);
        *(int*)((byte*)holder + 4) = (int)ptr;
        UnorderedTable.bucket* ptr2 = (UnorderedTable.bucket*)(*(int*)((byte*)holder + 12) * 4 + (byte*)ptr);
        *(int*)((byte*)holder + 8) = (int)ptr;
        if (ptr != ptr2)
        {
            do
            {
                void* value = (void*)(*(int*)((byte*)holder + 8));
                UnorderedTable.bucket* ptr3 = (UnorderedTable.bucket*)value;
                bool flag = false;
                try
                {
                    if (value == null)
                    {
                        flag = true;
                    }
                    else
                    {
                        *(int*)value = *(int*)v;
                        flag = true;
                    }
                }
                finally
                {
                    if (!flag)
                    {
                        delete((void*)ptr3, value);
                    }
                }
                *(int*)((byte*)holder + 8) += 4;
            }
            while ((UnorderedTable.bucket*)(uint)(*(int*)((byte*)holder + 8)) != ptr2);
        }
    }

    /// <summary>
    /// Zeros all three words so the entry is an empty vector, then returns entry.
    /// </summary>
    internal static Entry* InitializeEmpty(Entry* entry)
    {
        *(int*)entry = 0;
        *(int*)((byte*)entry + 4) = 0;
        *(int*)((byte*)entry + 8) = 0;
        return entry;
    }

    /// <summary>
    /// Same release-and-reset sequence as ClearVectorStorage.
    /// </summary>
    internal static void ClearDynamicVector(Entry* entry)
    {
        if (*(int*)entry != 0)
        {
            edh((_Container_base0*)entry);
            delete(*(int*)entry);
        }
        *(int*)entry = 0;
        *(int*)((byte*)entry + 4) = 0;
        *(int*)((byte*)entry + 8) = 0;
    }

    /// <summary>
    /// Transfers ownership of _Right's storage to target: target's own block is released first, edi
    /// is called, the three words are copied, and _Right is zeroed so it no longer owns the block.
    /// The self-assignment guard keeps the shared block from being freed.
    /// </summary>
    internal static void MoveAssign(VectorSlot* target, VectorSlot* _Right)
    {
        if (target != _Right)
        {
            if (*(int*)target != 0)
            {
                edh((_Container_base0*)target);
                delete(*(int*)target);
            }
            *(int*)target = 0;
            *(int*)((byte*)target + 4) = 0;
            *(int*)((byte*)target + 8) = 0;
            // edi runs after target is emptied and before the words move across.
            edi((_Container_base0*)target, (_Container_base0*)_Right);
            *(int*)target = *(int*)_Right;
            *(int*)((byte*)target + 4) = *(int*)((byte*)_Right + 4);
            *(int*)((byte*)target + 8) = *(int*)((byte*)_Right + 8);
            *(int*)_Right = 0;
            *(int*)((byte*)_Right + 4) = 0;
            *(int*)((byte*)_Right + 8) = 0;
        }
    }

    /// <summary>
    /// Frees the mesh pointer block in one call; count is not read.
    /// </summary>
    internal static void DeallocateMeshPointers(ig* allocator, MeshItem** _Ptr, uint count)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// Compares only the first word of each operand.
    /// </summary>
    internal static bool NotEqual(fy* left, fy* _Right)
    {
        return *(int*)left != *(int*)_Right;
    }

    /// <summary>
    /// Move-assigns each 16-byte slot of [_First,_Last) onto _Dest in ascending order, with the
    /// same release-then-transfer steps as MoveAssign, and returns the destination end. Example:
    /// three slots return _Dest advanced by 48 bytes.
    /// </summary>
    internal static VectorSlot* MoveRangeAssign(VectorSlot* _First, VectorSlot* _Last, VectorSlot* _Dest, _Nonscalar_ptr_iterator_tag tag)
    {
        if (_First != _Last)
        {
            VectorSlot* ptr = _First;
            do
            {
                // A slot that lands on itself is skipped, since releasing it first would free the
                // storage being moved.
                if (_Dest != ptr)
                {
                    if (*(int*)_Dest != 0)
                    {
                        edh((_Container_base0*)_Dest);
                        delete(*(int*)_Dest);
                    }
                    *(int*)_Dest = 0;
                    *(int*)((byte*)_Dest + 4) = 0;
                    *(int*)((byte*)_Dest + 8) = 0;
                    edi((_Container_base0*)_Dest, (_Container_base0*)ptr);
                    *(int*)_Dest = *(int*)ptr;
                    *(int*)((byte*)_Dest + 4) = *(int*)((byte*)ptr + 4);
                    *(int*)((byte*)_Dest + 8) = *(int*)((byte*)ptr + 8);
                    *(int*)ptr = 0;
                    *(int*)((byte*)ptr + 4) = 0;
                    *(int*)((byte*)ptr + 8) = 0;
                }
                _Dest = (VectorSlot*)((byte*)_Dest + 16);
                ptr = (VectorSlot*)((byte*)ptr + 16);
            }
            while (ptr != _Last);
        }
        return _Dest;
    }

    /// <summary>
    /// The element address is the start word plus four bytes per index; position 3 lies 12 bytes
    /// past the start.
    /// </summary>
    internal static MeshItem** GetElementAt(Entry* entry, uint _Pos)
    {
        return (MeshItem**)((int)(_Pos * 4u) + *(int*)entry);
    }

    /// <summary>
    /// Same append as InsertPointerAtEnd, including the handling of a value inside the vector, with
    /// bbs called when the vector is full.
    /// </summary>
    internal static void InsertMeshPointer(Entry* entry, MeshItem** _Val)
    {
        uint last = (uint)(*(int*)((byte*)entry + 4));
        if (!((uint)_Val >= last) && !((uint)(*(int*)entry) > (uint)_Val))
        {
            int num = (int)_Val - *(int*)entry >> 2;
            if ((int)last == *(int*)((byte*)entry + 8))
            {
                bbs(entry, 1u);
            }
            MeshItem** ptr = (MeshItem**)(num * 4 + *(int*)entry);
            MeshItem** ptr2 = (MeshItem**)(*(int*)((byte*)entry + 4));
            MeshItem** ptr3 = ptr2;
            bool flag = false;
            try
            {
                if (ptr2 == null)
                {
                    flag = true;
                }
                else
                {
                    *(int*)ptr2 = *(int*)ptr;
                    flag = true;
                }
            }
            finally
            {
                if (!flag)
                {
                    delete((void*)ptr3, (void*)ptr2);
                }
            }
            *(int*)((byte*)entry + 4) += 4;
        }
        else
        {
            if ((int)last == *(int*)((byte*)entry + 8))
            {
                bbs(entry, 1u);
            }
            void* next = (void*)(*(int*)((byte*)entry + 4));
            MeshItem** ptr4 = (MeshItem**)next;
            bool flag2 = false;
            try
            {
                if (next == null)
                {
                    flag2 = true;
                }
                else
                {
                    *(int*)next = *(int*)_Val;
                    flag2 = true;
                }
            }
            finally
            {
                if (!flag2)
                {
                    delete((void*)ptr4, next);
                }
            }
            *(int*)((byte*)entry + 4) += 4;
        }
    }

    /// <summary>
    /// Same tagging call as WithPointerTag, for a type tag.
    /// </summary>
    internal static carve.exception* WithTypeTag(carve.exception* error, d.u* t)
    {
        avx((aw*)((byte*)error + 32), (sbyte*)t);
        return error;
    }

    /// <summary>
    /// Same tagging call as WithPointerTag, for a size tag.
    /// </summary>
    internal static carve.exception* WithSizeTag(carve.exception* error, d.aa* t)
    {
        avx((aw*)((byte*)error + 32), (sbyte*)t);
        return error;
    }

    /// <summary>
    /// Returns true when left is lexicographically less than or equal to right: the first differing
    /// component decides, and equal vectors give true. Example: (1,2,3) against (1,2,3) gives true;
    /// (2,0,0) against (1,9,9) gives false.
    /// </summary>
    internal static bool VectorLessThanStrict(Vector3* left, Vector3* right)
    {
        Vector3* ptr = left;
        uint num = 0u;
        // The offset from left to right lets the cursor walk left while reading right's matching
        // component.
        int num2 = (int)((byte*)right - (byte*)left);
        do
        {
            if (*(double*)((byte*)ptr + num2) < *(double*)ptr)
            {
                return false;
            }
            if (*(double*)((byte*)ptr + num2) > *(double*)ptr)
            {
                break;
            }
            num = num + 1u;
            ptr = (Vector3*)((byte*)ptr + 8);
        }
        while (num < 3u);
        return true;
    }

    /// <summary>
    /// Same tagging call as WithPointerTag, for a code tag.
    /// </summary>
    internal static carve.exception* WithCodeTag(carve.exception* error, d.gc* t)
    {
        avx((aw*)((byte*)error + 32), (sbyte*)t);
        return error;
    }

    /// <summary>
    /// Zeros the destination and then calls MoveAssign, so _Src's storage moves into _Pdest and
    /// _Src is left empty rather than duplicated.
    /// </summary>
    internal static void CopyConstructElement(ia* _Alval, VectorSlot* _Pdest, VectorSlot* _Src)
    {
        VectorSlot* ptr = _Pdest;
        bool flag = false;
        try
        {
            if (_Pdest == null)
            {
                flag = true;
            }
            else
            {
                *(int*)_Pdest = 0;
                *(int*)((byte*)_Pdest + 4) = 0;
                *(int*)((byte*)_Pdest + 8) = 0;
                MoveAssign(_Pdest, _Src);
                flag = true;
            }
        }
        finally
        {
            if (!flag)
            {
                delete((void*)ptr, (void*)_Pdest);
            }
        }
    }

    /// <summary>
    /// Releases the slot's storage if it has any and zeros its three words, leaving an empty vector
    /// in place.
    /// </summary>
    internal static void ResetVectorElement(ia* _Alval, VectorSlot* _Pdest)
    {
        if (*(int*)_Pdest != 0)
        {
            edh((_Container_base0*)_Pdest);
            delete(*(int*)_Pdest);
        }
        *(int*)_Pdest = 0;
        *(int*)((byte*)_Pdest + 4) = 0;
        *(int*)((byte*)_Pdest + 8) = 0;
    }

    /// <summary>
    /// Moves mesh pointers with memmove, so overlap is allowed, and returns the end of the moved
    /// range.
    /// </summary>
    internal static MeshItem** MoveMeshPointerRange(Entry* entry, MeshItem** _First, MeshItem** _Last, MeshItem** _Ptr)
    {
        uint num = (uint)(int)(((int)_Last - (int)_First >> 2) * 4);
        return (MeshItem**)((uint)memmove((void*)_Ptr, (void*)_First, num) + num);
    }
}
