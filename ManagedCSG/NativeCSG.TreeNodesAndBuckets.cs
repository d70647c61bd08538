/*
 * Helpers that work on raw 32-bit memory layouts through fixed byte offsets. They cover tree nodes
 * with links at offsets 0, 4 and 8 and flag bytes at 20 and 21, hash-table bucket arrays whose
 * header holds an array pointer at 4, a fill cursor at 8 and a count at 12, and growable vectors
 * held as begin, last and end pointers at offsets 0, 4 and 8. The vector routines share that
 * three-pointer state: push-back methods regrow when last equals end, then write at last and
 * advance it, while reset and move-assign methods free begin only when it is non-null and then
 * null all three pointers. GetGrowCapacity derives a 1.5x capacity from end minus begin, and the
 * comparators order two-field records lexicographically. All the arithmetic assumes 4-byte
 * pointers, so the offsets hold only for that layout.
 */
using System;
using System.Runtime.InteropServices;
using System.Security;

internal partial class NativeCSG
{

    /// <summary>
    /// Returns the start of a std.ph node's stored value as a signed-byte pointer for the caller to
    /// cast. The node's contents are not read, only its address is offset.
    /// </summary>
    internal unsafe static SByte* NodeValuePointer(std.ph._Node* _Pnode)
    {
        // The stored value starts 16 bytes into the node.
        return (SByte*)((Byte*)_Pnode + 16);
    }

    /// <summary>
    /// Calls bvw on a, viewed as a ContainerProxy, then returns the same pointer so the call can
    /// sit inside a larger expression. The pointer value itself is never changed here.
    /// </summary>
    internal unsafe static ContainerBase* ClearAndReturn(ContainerBase* a)
    {
        bvw((ContainerProxy*)a);
        return a;
    }

    /// <summary>
    /// Frees a subtree without recursing down the left spine: it recurses into each right child and
    /// loops along left links. Stops at a node whose nil flag at offset 21 is set, so passing the
    /// sentinel frees nothing.
    /// </summary>
    internal unsafe static void DestroyTree(TreeHeader* a, std.ra._Node* _Rootnode)
    {
        // Example: a root R whose left child L has the sentinel as its left link. Pass one frees
        // R's right subtree, moves to L and deletes R. Pass two frees L's right subtree, reaches
        // the sentinel and deletes L, and the sentinel's set flag ends the loop. Recursion depth
        // therefore follows right links only.
        std.ra._Node* _Pnext;
        _Pnext = _Rootnode;
        // The root's own flag is checked before the do-while, because the loop body would
        // otherwise delete the sentinel on its first pass.
        if (*(SByte*)((Byte*)_Rootnode + 21) == 0)
        {
            // On entry to each pass, _Pnext and _Rootnode both point at the same left-spine node
            // that is about to be freed.
            do
            {
                // The right subtree is freed before this node, because its link is read from the
                // node about to be deleted.
                DestroyTree(a, *(std.ra._Node**)((Byte*)_Pnext + 8));
                // The left link is read before delete, since the node's memory is invalid
                // afterwards.
                _Pnext = *(std.ra._Node**)_Pnext;
                // Only _Rootnode is deleted here. _Pnext already holds its left child, so nothing
                // is read from the freed node afterwards.
                delete((void*)_Rootnode);
                // The left child becomes the next node to free, and the loop test below looks at
                // its nil flag.
                _Rootnode = _Pnext;
            }
            while (*(SByte*)((Byte*)_Pnext + 21) == 0);
        }
    }

    /// <summary>
    /// Returns the address of the root slot, not the root itself, so callers can replace the root
    /// by storing through it. The header's pointer at offset 4 is dereferenced, so it must already
    /// point at a node.
    /// </summary>
    internal unsafe static std.ra._Node** GetHeadParentSlot(TreeHeader* a)
    {
        // Offset 4 of the header holds the sentinel node; its parent field at offset 4 holds the
        // root.
        return (std.ra._Node**)((Byte*)*(Int32**)((Byte*)a + 4) + 4);
    }

    /// <summary>
    /// Exposes the byte at offset 20, which sits just before the nil flag at 21 that DestroyTree
    /// tests.
    /// </summary>
    internal unsafe static SByte* NodeColorPointer(std.ra._Node* _Pnode)
    {
        return (SByte*)((Byte*)_Pnode + 20);
    }

    /// <summary>
    /// This is the byte DestroyTree reads to stop: a nonzero value marks the node where teardown
    /// ends.
    /// </summary>
    internal unsafe static SByte* NodeIsNilPointer(std.ra._Node* _Pnode)
    {
        return (SByte*)((Byte*)_Pnode + 21);
    }

    /// <summary>
    /// The left link lives at offset 0, so the node's own address is the slot. DestroyTree reads
    /// left links the same way, without an offset.
    /// </summary>
    internal unsafe static std.ra._Node** NodeLeftPointer(std.ra._Node* _Pnode)
    {
        return (std.ra._Node**)_Pnode;
    }

    /// <summary>
    /// The parent slot is at offset 4, the same offset GetHeadParentSlot applies to the header's
    /// node to reach the root.
    /// </summary>
    internal unsafe static std.ra._Node** NodeParentPointer(std.ra._Node* _Pnode)
    {
        return (std.ra._Node**)((Byte*)_Pnode + 4);
    }

    /// <summary>
    /// The right slot is at offset 8, the link DestroyTree recurses into before it deletes each
    /// node.
    /// </summary>
    internal unsafe static std.ra._Node** NodeRightPointer(std.ra._Node* _Pnode)
    {
        return (std.ra._Node**)((Byte*)_Pnode + 8);
    }

    /// <summary>
    /// Stores _Cont in the iterator's first pointer-sized field and returns the iterator. Any other
    /// fields of a keep their prior contents.
    /// </summary>
    internal unsafe static VectorIterator2* InitWithContainer(VectorIterator2* a, MeshVector* _Cont)
    {
        *(MeshVector**)a = _Cont;
        return a;
    }

    /// <summary>
    /// Moves [_First, _Last) to _Ptr with memmove, which allows overlapping ranges, and returns the
    /// end of the copy; e.g. 3 pointers copy 12 bytes and return _Ptr+12 bytes.
    /// </summary>
    internal unsafe static MeshFace** MoveRangeToPointer(MeshVector* a, MeshFace** _First, MeshFace** _Last, MeshFace** _Ptr)
    {
        UInt32 _Oldsize;
        // The byte span is rounded down to whole 4-byte pointers.
        _Oldsize = ((UInt32)((((Byte*)_Last - (Byte*)_First) >> 2) << 2));
        // memmove returns its destination, so adding _Oldsize yields the first slot past the
        // copied block. When _First equals _Last the size is 0 and _Ptr comes back as given.
        return (MeshFace**)((Byte*)memmove((void*)_Ptr, (void*)_First, _Oldsize) + _Oldsize);
    }

    /// <summary>
    /// Reinterprets the holder's address as a carve.csg.IObj pointer. Nothing is read or converted,
    /// so the result addresses the same bytes as _Val.
    /// </summary>
    internal unsafe static carve.csg.IObj* CastToObj(ObjHolder* _Val)
    {
        return (carve.csg.IObj*)_Val;
    }

    /// <summary>
    /// Reinterprets the holder's address as a slot of MeshFace pointers, with no read or copy; the
    /// same bytes are addressed.
    /// </summary>
    internal unsafe static MeshFace** CastToMeshPointer(MeshPointerHolder* _Val)
    {
        return (MeshFace**)_Val;
    }

    /// <summary>
    /// Sets the bucket count to l, allocates l 4-byte buckets and fills each with the value in v.
    /// Offset 8 doubles as the fill cursor, so after an exception it marks how far filling got.
    /// </summary>
    internal unsafe static void ReserveBucketsEg(boost.unordered_detail.eg* a, boost.unordered_detail.du.bucket* v, UInt32 l)
    {
        *(UInt32*)((Byte*)a + 12) = l;
        void* _Pdest;
        // The count l and 0 are passed to cbe, and its result becomes the array start stored at
        // offset 4 and later at the cursor.
        boost.unordered_detail.du.bucket* _D = cbe(l, 0);
        *(boost.unordered_detail.du.bucket**)((Byte*)a + 4) = _D;
        // The end is begin plus count*4 bytes; e.g. 8 buckets end 32 bytes past begin. With l zero
        // the loop is skipped.
        boost.unordered_detail.du.bucket* _End = (boost.unordered_detail.du.bucket*)((Byte*)_D + (*(Int32*)((Byte*)a + 12) << 2));
        *(boost.unordered_detail.du.bucket**)((Byte*)a + 8) = _D;
        // The loop is a do-while, so this guard is what keeps an empty array from being written.
        if (_D != _End)
        {
            do
            {
                // Each pass reloads the slot from the cursor at offset 8 instead of a local, so
                // the header always shows the next slot to fill.
                _Pdest = *(Int32**)((Byte*)a + 8);
                // p keeps the slot address for the catch handler, which passes both p and _Pdest
                // to delete.
                boost.unordered_detail.du.bucket* p = (boost.unordered_detail.du.bucket*)_Pdest;
                try
                {
                    {
                        // Only the first 4 bytes of v are copied, so every bucket receives the
                        // same single word. A null slot is skipped, but the cursor still moves on
                        // by 4.
                        if (_Pdest != null)
                        {
                            *(Int32*)_Pdest = *(Int32*)v;
                        }
                    }
                }
                catch (Exception _)
                {
                    // On a failed store, the slot's memory is released before the exception
                    // propagates.
                    delete((void*)p, _Pdest);
                    throw;
                }
                *(Int32*)((Byte*)a + 8) = *(Int32*)((Byte*)a + 8) + 4;
            }
            while (*(void**)((Byte*)a + 8) != _End);
        }
    }

    /// <summary>
    /// Forwards the range, the destination, the address 12 bytes into a, a zero and a default
    /// nonscalar iterator tag to cdy, and returns cdy's result unchanged.
    /// </summary>
    internal unsafe static std.lv* MoveRangeNonscalar(std.lu* a, std.lv* _First, std.lv* _Last, std.lv* _Ptr)
    {
        std._Nonscalar_ptr_iterator_tag _Iter;
        _Iter = default(std._Nonscalar_ptr_iterator_tag);
        return cdy(_First, _Last, _Ptr, (std.no*)((Byte*)a + 12), 0, _Iter);
    }

    /// <summary>
    /// Copies one carve.mesh.em pointer from _Src into _Pdest when _Pdest is non-null. The two
    /// locals save the slot address before the try so the catch can pass it to delete before
    /// rethrowing.
    /// </summary>
    internal unsafe static void AssignPointerSlot(std.ob* _Alval, carve.mesh.em** _Pdest, carve.mesh.em** _Src)
    {
        carve.mesh.em** _Pdest_exc_ptr;
        void* _Pdest_dealloc_ptr;
        _Pdest_exc_ptr = _Pdest;
        _Pdest_dealloc_ptr = (void*)_Pdest;
        try
        {
            {
                if (_Pdest != null) *_Pdest = *_Src;
            }
        }
        catch (Exception _)
        {
            delete((void*)_Pdest_exc_ptr, _Pdest_dealloc_ptr);
            throw;
        }
    }

    /// <summary>
    /// Same fill as ReserveBucketsEg for the qj table, allocating through cbb: the count goes to
    /// offset 12, the array to 4 and the cursor to 8, and each 4-byte bucket gets v's first word.
    /// </summary>
    internal unsafe static void ReserveBucketsQj(boost.unordered_detail.qj* a, boost.unordered_detail.ki.bucket* v, UInt32 l)
    {
        *(UInt32*)((Byte*)a + 12) = l;
        void* _Pdest;
        boost.unordered_detail.ki.bucket* _D = cbb(l, 0);
        *(boost.unordered_detail.ki.bucket**)((Byte*)a + 4) = _D;
        boost.unordered_detail.ki.bucket* _End = (boost.unordered_detail.ki.bucket*)((Byte*)_D + (*(Int32*)((Byte*)a + 12) << 2));
        *(boost.unordered_detail.ki.bucket**)((Byte*)a + 8) = _D;
        if (_D != _End)
        {
            do
            {
                _Pdest = *(Int32**)((Byte*)a + 8);
                boost.unordered_detail.ki.bucket* p = (boost.unordered_detail.ki.bucket*)_Pdest;
                try
                {
                    {
                        if (_Pdest != null)
                        {
                            *(Int32*)_Pdest = *(Int32*)v;
                        }
                    }
                }
                catch (Exception _)
                {
                    delete((void*)p, _Pdest);
                    throw;
                }
                *(Int32*)((Byte*)a + 8) = *(Int32*)((Byte*)a + 8) + 4;
            }
            while (*(void**)((Byte*)a + 8) != _End);
        }
    }

    /// <summary>
    /// Bucket fill for the ee table through cbd. Example: l = 5 allocates 20 bytes' worth of
    /// buckets, and the cursor stops at begin plus 20 after five stores.
    /// </summary>
    internal unsafe static void ReserveBucketsEe(boost.unordered_detail.ee* a, boost.unordered_detail.ds.bucket* v, UInt32 l)
    {
        *(UInt32*)((Byte*)a + 12) = l;
        void* _Pdest;
        boost.unordered_detail.ds.bucket* _D = cbd(l, 0);
        *(boost.unordered_detail.ds.bucket**)((Byte*)a + 4) = _D;
        boost.unordered_detail.ds.bucket* _End = (boost.unordered_detail.ds.bucket*)((Byte*)_D + (*(Int32*)((Byte*)a + 12) << 2));
        *(boost.unordered_detail.ds.bucket**)((Byte*)a + 8) = _D;
        if (_D != _End)
        {
            do
            {
                _Pdest = *(Int32**)((Byte*)a + 8);
                boost.unordered_detail.ds.bucket* p = (boost.unordered_detail.ds.bucket*)_Pdest;
                try
                {
                    {
                        if (_Pdest != null)
                        {
                            *(Int32*)_Pdest = *(Int32*)v;
                        }
                    }
                }
                catch (Exception _)
                {
                    delete((void*)p, _Pdest);
                    throw;
                }
                *(Int32*)((Byte*)a + 8) = *(Int32*)((Byte*)a + 8) + 4;
            }
            while (*(void**)((Byte*)a + 8) != _End);
        }
    }

    /// <summary>
    /// Bucket fill for the qk table through cbf. If a store throws, the cursor at offset 8 still
    /// points at the failed slot when the exception leaves.
    /// </summary>
    internal unsafe static void ReserveBucketsQk(boost.unordered_detail.qk* a, boost.unordered_detail.fc.bucket* v, UInt32 l)
    {
        *(UInt32*)((Byte*)a + 12) = l;
        void* _Pdest;
        boost.unordered_detail.fc.bucket* _D = cbf(l, 0);
        *(boost.unordered_detail.fc.bucket**)((Byte*)a + 4) = _D;
        boost.unordered_detail.fc.bucket* _End = (boost.unordered_detail.fc.bucket*)((Byte*)_D + (*(Int32*)((Byte*)a + 12) << 2));
        *(boost.unordered_detail.fc.bucket**)((Byte*)a + 8) = _D;
        if (_D != _End)
        {
            do
            {
                _Pdest = *(Int32**)((Byte*)a + 8);
                boost.unordered_detail.fc.bucket* p = (boost.unordered_detail.fc.bucket*)_Pdest;
                try
                {
                    {
                        if (_Pdest != null)
                        {
                            *(Int32*)_Pdest = *(Int32*)v;
                        }
                    }
                }
                catch (Exception _)
                {
                    delete((void*)p, _Pdest);
                    throw;
                }
                *(Int32*)((Byte*)a + 8) = *(Int32*)((Byte*)a + 8) + 4;
            }
            while (*(void**)((Byte*)a + 8) != _End);
        }
    }

    /// <summary>
    /// Bucket fill for the ql table through cbg. With l = 0 the count is stored as 0 and begin,
    /// cursor and end coincide, so no bucket is written.
    /// </summary>
    internal unsafe static void ReserveBucketsQl(boost.unordered_detail.ql* a, boost.unordered_detail.oi.bucket* v, UInt32 l)
    {
        *(UInt32*)((Byte*)a + 12) = l;
        void* _Pdest;
        boost.unordered_detail.oi.bucket* _D = cbg(l, 0);
        *(boost.unordered_detail.oi.bucket**)((Byte*)a + 4) = _D;
        boost.unordered_detail.oi.bucket* _End = (boost.unordered_detail.oi.bucket*)((Byte*)_D + (*(Int32*)((Byte*)a + 12) << 2));
        *(boost.unordered_detail.oi.bucket**)((Byte*)a + 8) = _D;
        if (_D != _End)
        {
            do
            {
                _Pdest = *(Int32**)((Byte*)a + 8);
                boost.unordered_detail.oi.bucket* p = (boost.unordered_detail.oi.bucket*)_Pdest;
                try
                {
                    {
                        if (_Pdest != null)
                        {
                            *(Int32*)_Pdest = *(Int32*)v;
                        }
                    }
                }
                catch (Exception _)
                {
                    delete((void*)p, _Pdest);
                    throw;
                }
                *(Int32*)((Byte*)a + 8) = *(Int32*)((Byte*)a + 8) + 4;
            }
            while (*(void**)((Byte*)a + 8) != _End);
        }
    }

    /// <summary>
    /// Bucket fill for the qm table through cbh. The end pointer comes from the stored count at
    /// offset 12, which was just set to l.
    /// </summary>
    internal unsafe static void ReserveBucketsQm(boost.unordered_detail.qm* a, boost.unordered_detail.oj.bucket* v, UInt32 l)
    {
        *(UInt32*)((Byte*)a + 12) = l;
        void* _Pdest;
        boost.unordered_detail.oj.bucket* _D = cbh(l, 0);
        *(boost.unordered_detail.oj.bucket**)((Byte*)a + 4) = _D;
        boost.unordered_detail.oj.bucket* _End = (boost.unordered_detail.oj.bucket*)((Byte*)_D + (*(Int32*)((Byte*)a + 12) << 2));
        *(boost.unordered_detail.oj.bucket**)((Byte*)a + 8) = _D;
        if (_D != _End)
        {
            do
            {
                _Pdest = *(Int32**)((Byte*)a + 8);
                boost.unordered_detail.oj.bucket* p = (boost.unordered_detail.oj.bucket*)_Pdest;
                try
                {
                    {
                        if (_Pdest != null)
                        {
                            *(Int32*)_Pdest = *(Int32*)v;
                        }
                    }
                }
                catch (Exception _)
                {
                    delete((void*)p, _Pdest);
                    throw;
                }
                *(Int32*)((Byte*)a + 8) = *(Int32*)((Byte*)a + 8) + 4;
            }
            while (*(void**)((Byte*)a + 8) != _End);
        }
    }

    /// <summary>
    /// Bucket fill for the qn table through cbi. Each pass copies the word at v and then bumps the
    /// cursor by 4 until it reaches the end.
    /// </summary>
    internal unsafe static void ReserveBucketsQn(boost.unordered_detail.qn* a, boost.unordered_detail.ok.bucket* v, UInt32 l)
    {
        *(UInt32*)((Byte*)a + 12) = l;
        void* _Pdest;
        boost.unordered_detail.ok.bucket* _D = cbi(l, 0);
        *(boost.unordered_detail.ok.bucket**)((Byte*)a + 4) = _D;
        boost.unordered_detail.ok.bucket* _End = (boost.unordered_detail.ok.bucket*)((Byte*)_D + (*(Int32*)((Byte*)a + 12) << 2));
        *(boost.unordered_detail.ok.bucket**)((Byte*)a + 8) = _D;
        if (_D != _End)
        {
            do
            {
                _Pdest = *(Int32**)((Byte*)a + 8);
                boost.unordered_detail.ok.bucket* p = (boost.unordered_detail.ok.bucket*)_Pdest;
                try
                {
                    {
                        if (_Pdest != null)
                        {
                            *(Int32*)_Pdest = *(Int32*)v;
                        }
                    }
                }
                catch (Exception _)
                {
                    delete((void*)p, _Pdest);
                    throw;
                }
                *(Int32*)((Byte*)a + 8) = *(Int32*)((Byte*)a + 8) + 4;
            }
            while (*(void**)((Byte*)a + 8) != _End);
        }
    }

    /// <summary>
    /// Bucket fill for the qo table through cbj, with the same header layout of array at 4, cursor
    /// at 8 and count at 12.
    /// </summary>
    internal unsafe static void ReserveBucketsQo(boost.unordered_detail.qo* a, boost.unordered_detail.ol.bucket* v, UInt32 l)
    {
        *(UInt32*)((Byte*)a + 12) = l;
        void* _Pdest;
        boost.unordered_detail.ol.bucket* _D = cbj(l, 0);
        *(boost.unordered_detail.ol.bucket**)((Byte*)a + 4) = _D;
        boost.unordered_detail.ol.bucket* _End = (boost.unordered_detail.ol.bucket*)((Byte*)_D + (*(Int32*)((Byte*)a + 12) << 2));
        *(boost.unordered_detail.ol.bucket**)((Byte*)a + 8) = _D;
        if (_D != _End)
        {
            do
            {
                _Pdest = *(Int32**)((Byte*)a + 8);
                boost.unordered_detail.ol.bucket* p = (boost.unordered_detail.ol.bucket*)_Pdest;
                try
                {
                    {
                        if (_Pdest != null)
                        {
                            *(Int32*)_Pdest = *(Int32*)v;
                        }
                    }
                }
                catch (Exception _)
                {
                    delete((void*)p, _Pdest);
                    throw;
                }
                *(Int32*)((Byte*)a + 8) = *(Int32*)((Byte*)a + 8) + 4;
            }
            while (*(void**)((Byte*)a + 8) != _End);
        }
    }

    /// <summary>
    /// Bucket fill for the qp table through cbk. Example: l = 2 gives end at begin plus 8, and the
    /// loop runs exactly twice.
    /// </summary>
    internal unsafe static void ReserveBucketsQp(boost.unordered_detail.qp* a, boost.unordered_detail.oo.bucket* v, UInt32 l)
    {
        *(UInt32*)((Byte*)a + 12) = l;
        void* _Pdest;
        boost.unordered_detail.oo.bucket* _D = cbk(l, 0);
        *(boost.unordered_detail.oo.bucket**)((Byte*)a + 4) = _D;
        boost.unordered_detail.oo.bucket* _End = (boost.unordered_detail.oo.bucket*)((Byte*)_D + (*(Int32*)((Byte*)a + 12) << 2));
        *(boost.unordered_detail.oo.bucket**)((Byte*)a + 8) = _D;
        if (_D != _End)
        {
            do
            {
                _Pdest = *(Int32**)((Byte*)a + 8);
                boost.unordered_detail.oo.bucket* p = (boost.unordered_detail.oo.bucket*)_Pdest;
                try
                {
                    {
                        if (_Pdest != null)
                        {
                            *(Int32*)_Pdest = *(Int32*)v;
                        }
                    }
                }
                catch (Exception _)
                {
                    delete((void*)p, _Pdest);
                    throw;
                }
                *(Int32*)((Byte*)a + 8) = *(Int32*)((Byte*)a + 8) + 4;
            }
            while (*(void**)((Byte*)a + 8) != _End);
        }
    }

    /// <summary>
    /// Bucket fill for the qq table through cbl. A throwing store deletes that slot's address and
    /// rethrows, leaving earlier buckets already set.
    /// </summary>
    internal unsafe static void ReserveBucketsQq(boost.unordered_detail.qq* a, boost.unordered_detail.os.bucket* v, UInt32 l)
    {
        *(UInt32*)((Byte*)a + 12) = l;
        void* _Pdest;
        boost.unordered_detail.os.bucket* _D = cbl(l, 0);
        *(boost.unordered_detail.os.bucket**)((Byte*)a + 4) = _D;
        boost.unordered_detail.os.bucket* _End = (boost.unordered_detail.os.bucket*)((Byte*)_D + (*(Int32*)((Byte*)a + 12) << 2));
        *(boost.unordered_detail.os.bucket**)((Byte*)a + 8) = _D;
        if (_D != _End)
        {
            do
            {
                _Pdest = *(Int32**)((Byte*)a + 8);
                boost.unordered_detail.os.bucket* p = (boost.unordered_detail.os.bucket*)_Pdest;
                try
                {
                    {
                        if (_Pdest != null)
                        {
                            *(Int32*)_Pdest = *(Int32*)v;
                        }
                    }
                }
                catch (Exception _)
                {
                    delete((void*)p, _Pdest);
                    throw;
                }
                *(Int32*)((Byte*)a + 8) = *(Int32*)((Byte*)a + 8) + 4;
            }
            while (*(void**)((Byte*)a + 8) != _End);
        }
    }

    /// <summary>
    /// Bucket fill for the qr table through cbm, copying v's first word into every bucket from
    /// begin up to count*4 bytes on.
    /// </summary>
    internal unsafe static void ReserveBucketsQr(boost.unordered_detail.qr* a, boost.unordered_detail.ou.bucket* v, UInt32 l)
    {
        *(UInt32*)((Byte*)a + 12) = l;
        void* _Pdest;
        boost.unordered_detail.ou.bucket* _D = cbm(l, 0);
        *(boost.unordered_detail.ou.bucket**)((Byte*)a + 4) = _D;
        boost.unordered_detail.ou.bucket* _End = (boost.unordered_detail.ou.bucket*)((Byte*)_D + (*(Int32*)((Byte*)a + 12) << 2));
        *(boost.unordered_detail.ou.bucket**)((Byte*)a + 8) = _D;
        if (_D != _End)
        {
            do
            {
                _Pdest = *(Int32**)((Byte*)a + 8);
                boost.unordered_detail.ou.bucket* p = (boost.unordered_detail.ou.bucket*)_Pdest;
                try
                {
                    {
                        if (_Pdest != null)
                        {
                            *(Int32*)_Pdest = *(Int32*)v;
                        }
                    }
                }
                catch (Exception _)
                {
                    delete((void*)p, _Pdest);
                    throw;
                }
                *(Int32*)((Byte*)a + 8) = *(Int32*)((Byte*)a + 8) + 4;
            }
            while (*(void**)((Byte*)a + 8) != _End);
        }
    }

    /// <summary>
    /// Bucket fill for the qs table through cbr. The count is written before allocation, so offset
    /// 12 holds l even if cbr fails.
    /// </summary>
    internal unsafe static void ReserveBucketsQs(boost.unordered_detail.qs* a, boost.unordered_detail.pj.bucket* v, UInt32 l)
    {
        *(UInt32*)((Byte*)a + 12) = l;
        void* _Pdest;
        boost.unordered_detail.pj.bucket* _D = cbr(l, 0);
        *(boost.unordered_detail.pj.bucket**)((Byte*)a + 4) = _D;
        boost.unordered_detail.pj.bucket* _End = (boost.unordered_detail.pj.bucket*)((Byte*)_D + (*(Int32*)((Byte*)a + 12) << 2));
        *(boost.unordered_detail.pj.bucket**)((Byte*)a + 8) = _D;
        if (_D != _End)
        {
            do
            {
                _Pdest = *(Int32**)((Byte*)a + 8);
                boost.unordered_detail.pj.bucket* p = (boost.unordered_detail.pj.bucket*)_Pdest;
                try
                {
                    {
                        if (_Pdest != null)
                        {
                            *(Int32*)_Pdest = *(Int32*)v;
                        }
                    }
                }
                catch (Exception _)
                {
                    delete((void*)p, _Pdest);
                    throw;
                }
                *(Int32*)((Byte*)a + 8) = *(Int32*)((Byte*)a + 8) + 4;
            }
            while (*(void**)((Byte*)a + 8) != _End);
        }
    }

    /// <summary>
    /// Bucket fill for the qt table through cbs, following the same cursor-driven do-while as the
    /// other bucket fills.
    /// </summary>
    internal unsafe static void ReserveBucketsQt(boost.unordered_detail.qt* a, boost.unordered_detail.pl.bucket* v, UInt32 l)
    {
        *(UInt32*)((Byte*)a + 12) = l;
        void* _Pdest;
        boost.unordered_detail.pl.bucket* _D = cbs(l, 0);
        *(boost.unordered_detail.pl.bucket**)((Byte*)a + 4) = _D;
        boost.unordered_detail.pl.bucket* _End = (boost.unordered_detail.pl.bucket*)((Byte*)_D + (*(Int32*)((Byte*)a + 12) << 2));
        *(boost.unordered_detail.pl.bucket**)((Byte*)a + 8) = _D;
        if (_D != _End)
        {
            do
            {
                _Pdest = *(Int32**)((Byte*)a + 8);
                boost.unordered_detail.pl.bucket* p = (boost.unordered_detail.pl.bucket*)_Pdest;
                try
                {
                    {
                        if (_Pdest != null)
                        {
                            *(Int32*)_Pdest = *(Int32*)v;
                        }
                    }
                }
                catch (Exception _)
                {
                    delete((void*)p, _Pdest);
                    throw;
                }
                *(Int32*)((Byte*)a + 8) = *(Int32*)((Byte*)a + 8) + 4;
            }
            while (*(void**)((Byte*)a + 8) != _End);
        }
    }

    /// <summary>
    /// Bucket fill for the qu table through cbt. The loop ends when the cursor at offset 8 equals
    /// the end computed from the count.
    /// </summary>
    internal unsafe static void ReserveBucketsQu(boost.unordered_detail.qu* a, boost.unordered_detail.pn.bucket* v, UInt32 l)
    {
        *(UInt32*)((Byte*)a + 12) = l;
        void* _Pdest;
        boost.unordered_detail.pn.bucket* _D = cbt(l, 0);
        *(boost.unordered_detail.pn.bucket**)((Byte*)a + 4) = _D;
        boost.unordered_detail.pn.bucket* _End = (boost.unordered_detail.pn.bucket*)((Byte*)_D + (*(Int32*)((Byte*)a + 12) << 2));
        *(boost.unordered_detail.pn.bucket**)((Byte*)a + 8) = _D;
        if (_D != _End)
        {
            do
            {
                _Pdest = *(Int32**)((Byte*)a + 8);
                boost.unordered_detail.pn.bucket* p = (boost.unordered_detail.pn.bucket*)_Pdest;
                try
                {
                    {
                        if (_Pdest != null)
                        {
                            *(Int32*)_Pdest = *(Int32*)v;
                        }
                    }
                }
                catch (Exception _)
                {
                    delete((void*)p, _Pdest);
                    throw;
                }
                *(Int32*)((Byte*)a + 8) = *(Int32*)((Byte*)a + 8) + 4;
            }
            while (*(void**)((Byte*)a + 8) != _End);
        }
    }

    /// <summary>
    /// An identity helper: returns _Val as given, without reading or writing through it.
    /// </summary>
    internal unsafe static MeshPointerHolder* ReturnMeshPointer(MeshPointerHolder* _Val)
    {
        return _Val;
    }

    /// <summary>
    /// Hands bjf the address 4 bytes into the slot, viewed as a std.mq. The slot's first 4 bytes
    /// are not passed on.
    /// </summary>
    internal unsafe static void ReleaseMeshSlot(std.rk* _Alval, MeshPointerHolder* _Pdest)
    {
        // Only the part at offset 4 of the slot is released.
        bjf((std.mq*)(((Byte*)_Pdest + 4)));
    }

    /// <summary>
    /// Appends one MeshFace pointer to the vector whose begin, last and end sit at offsets 0, 4 and
    /// 8. Both branches write at the current last and then advance it by 4 bytes.
    /// </summary>
    internal unsafe static void PushBackMeshPointer(MeshVector* a, MeshFace** _Val)
    {
        void* _Pdest;
        MeshFace** _Pdest_1;
        // The fast path runs when _Val lies outside [begin, last); then growing cannot invalidate
        // it, so the value is read from _Val directly after any regrowth.
        if (((UInt32)_Val >= (UInt32)(*(Int32**)((Byte*)a + 4)) || (UInt32)(*(Int32**)a) > (UInt32)_Val))
        {
            // last equal to end means there is no spare slot, so byr is asked to make room for one
            // more element.
            if ((UInt32)(*(Int32**)((Byte*)a + 4)) == (UInt32)(*(Int32**)((Byte*)a + 8)))
            {
                byr((MeshVector*)a, 1);
            }
            // last is reloaded only after byr, because regrowth may have moved the storage.
            _Pdest = *(Int32**)((Byte*)a + 4);
            _Pdest_1 = (MeshFace**)_Pdest;
            try
            {
                {
                    // A null slot is left unwritten, but last still advances by 4 after the try.
                    if (_Pdest != null) *(MeshFace**)_Pdest = *_Val;
                }
            }
            catch (Exception _)
            {
                // If the store throws, the slot address is passed twice to delete and the
                // exception propagates with last unchanged.
                delete((void*)_Pdest_1, _Pdest);
                throw;
            }
            *(Int32*)((Byte*)a + 4) = *(Int32*)((Byte*)a + 4) + 4;
        }
        else
        {
            // _Val points into this vector's own storage, so it is saved as a byte offset before
            // byr may reallocate; e.g. _Val at begin+12 gives _Idx 12, and the element is re-read
            // from the new begin+12.
            Int32 _Idx;
            _Idx = (Int32)((((Byte*)_Val - (Byte*)(*(Int32**)a)) >> 2) << 2);
            // The capacity check here comes after _Idx is taken, so the offset survives a move of
            // the storage.
            if ((UInt32)(*(Int32**)((Byte*)a + 4)) == (UInt32)(*(Int32**)((Byte*)a + 8)))
            {
                byr((MeshVector*)a, 1);
            }
            // Example: begin 1000, last 1008 and _Val 1004 give _Idx 4. If byr moves storage to
            // 2000, the element is read from 2004.
            MeshFace** _Pdest_3;
            // The element is fetched only after the possible regrowth, through the fresh begin
            // pointer, because the old address may already be freed.
            MeshFace* _Ptr_1 = *(MeshFace**)(*(Byte**)a + _Idx);
            _Pdest = *(Int32**)((Byte*)a + 4);
            _Pdest_3 = (MeshFace**)_Pdest;
            try
            {
                {
                    if (_Pdest != null) *(MeshFace**)_Pdest = _Ptr_1;
                }
            }
            catch (Exception _)
            {
                delete((void*)_Pdest_3, _Pdest);
                throw;
            }
            *(Int32*)((Byte*)a + 4) = *(Int32*)((Byte*)a + 4) + 4;
        }
    }

    /// <summary>
    /// Frees the storage if any and nulls begin, last and end, so a second call is harmless.
    /// </summary>
    internal unsafe static void ResetContainer(EntryVectorBase* a)
    {
        // Only non-null storage reaches edh and delete, so a never-allocated vector goes straight
        // to having its pointers nulled.
        if (*(Int32**)a != null)
        {
            // edh is called while begin still refers to live storage, before delete releases it.
            edh((std._Container_base0*)a);
            delete((void*)(*(Int32**)a));
        }
        *(Int32**)a = null;
        *(Int32**)((Byte*)a + 4) = null;
        *(Int32**)((Byte*)a + 8) = null;
    }

    /// <summary>
    /// Appends one 24-byte entry, copied field by field as a double at 0, a double at 8 and an int
    /// at 16; bytes 20 to 23 of the new slot are not written. bzf with 1 regrows when last equals
    /// end, and last then moves on by 24.
    /// </summary>
    internal unsafe static void PushBackEntry24(EntryVector24* a, Entry24* _Val)
    {
        Entry24* _Pdest;
        Entry24* _Pdest_1;
        // Same aliasing test as for mesh pointers: a value outside [begin, last) is copied
        // straight from _Val.
        if (((UInt32)_Val >= (UInt32)(*(Int32**)((Byte*)a + 4)) || (UInt32)(*(Int32**)a) > (UInt32)_Val))
        {
            if ((UInt32)(*(Int32**)((Byte*)a + 4)) == (UInt32)(*(Int32**)((Byte*)a + 8)))
            {
                // bzf runs only when the vector is full. Afterwards last and begin are re-read
                // from a rather than from cached locals.
                bzf((EntryVector24*)a, 1);
            }
            Entry24* _Pdest_5;
            // The destination is the current last, read after any regrowth so the copy lands in
            // the live storage.
            _Pdest = *(Entry24**)((Byte*)a + 4);
            _Pdest_5 = (Entry24*)_Pdest;
            try
            {
                {
                    if (_Pdest != null)
                    {
                        *(Double*)_Pdest = *(Double*)_Val;
                        *(Double*)((Byte*)_Pdest + 8) = *(Double*)((Byte*)_Val + 8);
                        *(Int32*)((Byte*)_Pdest + 16) = *(Int32*)((Byte*)_Val + 16);
                    }
                }
            }
            catch (Exception _)
            {
                delete((void*)_Pdest_5, (void*)_Pdest);
                throw;
            }
            *(Int32*)((Byte*)a + 4) = *(Int32*)((Byte*)a + 4) + 24;
        }
        else
        {
            // The offset is rounded down to a whole 24-byte element; e.g. a pointer 50 bytes past
            // begin gives 50/24*24 = 48, the third element.
            Int32 _Idx;
            _Idx = (Int32)((((Byte*)_Val - (Byte*)(*(Int32**)a)) / 24) * 24);
            // The offset is computed before bzf runs, so it stays valid even if the storage moves.
            if ((UInt32)(*(Int32**)((Byte*)a + 4)) == (UInt32)(*(Int32**)((Byte*)a + 8)))
            {
                bzf((EntryVector24*)a, 1);
            }
            Entry24* _Pdest_6;
            // The source is re-derived from the possibly reallocated begin, so a self-referencing
            // push copies the right element.
            _Pdest_1 = (Entry24*)(*(Byte**)a + _Idx);
            _Pdest = *(Entry24**)((Byte*)a + 4);
            _Pdest_6 = (Entry24*)_Pdest;
            try
            {
                {
                    if (_Pdest != null)
                    {
                        *(Double*)_Pdest = *(Double*)_Pdest_1;
                        *(Double*)((Byte*)_Pdest + 8) = *(Double*)((Byte*)_Pdest_1 + 8);
                        *(Int32*)((Byte*)_Pdest + 16) = *(Int32*)((Byte*)_Pdest_1 + 16);
                    }
                }
            }
            catch (Exception _)
            {
                delete((void*)_Pdest_6, (void*)_Pdest);
                throw;
            }
            *(Int32*)((Byte*)a + 4) = *(Int32*)((Byte*)a + 4) + 24;
        }
    }

    /// <summary>
    /// Same teardown as ResetContainer for the 24-byte entry vector. Calling it twice deletes
    /// nothing the second time, since begin is already null.
    /// </summary>
    internal unsafe static void ResetEntryContainer(EntryVector24* a)
    {
        if (*(Int32**)a != null)
        {
            edh((std._Container_base0*)a);
            delete((void*)(*(Int32**)a));
        }
        *(Int32**)a = null;
        *(Int32**)((Byte*)a + 4) = null;
        *(Int32**)((Byte*)a + 8) = null;
    }

    /// <summary>
    /// Appends a 16-byte entry by copying a double and an int; bytes 12 to 15 of the slot are not
    /// written. Growth goes through bzh when last equals end, and last moves on by 16.
    /// </summary>
    internal unsafe static void PushBackEntry16(EntryVector16* a, Entry16* _Val)
    {
        Entry16* _Pdest;
        Entry16* _Pdest_1;
        // Same aliasing test; elements here are 16 bytes, a double and then an int at offset 8.
        if (((UInt32)_Val >= (UInt32)(*(Int32**)((Byte*)a + 4)) || (UInt32)(*(Int32**)a) > (UInt32)_Val))
        {
            // On the path where _Val lies outside the vector, regrowth cannot invalidate _Val, so
            // it is read directly after bzh.
            if ((UInt32)(*(Int32**)((Byte*)a + 4)) == (UInt32)(*(Int32**)((Byte*)a + 8)))
            {
                bzh((EntryVector16*)a, 1);
            }
            Entry16* _Pdest_5;
            _Pdest = *(Entry16**)((Byte*)a + 4);
            _Pdest_5 = (Entry16*)_Pdest;
            try
            {
                {
                    if (_Pdest != null)
                    {
                        *(Double*)_Pdest = *(Double*)_Val;
                        *(Int32*)((Byte*)_Pdest + 8) = *(Int32*)((Byte*)_Val + 8);
                    }
                }
            }
            catch (Exception _)
            {
                delete((void*)_Pdest_5, (void*)_Pdest);
                throw;
            }
            *(Int32*)((Byte*)a + 4) = *(Int32*)((Byte*)a + 4) + 16;
        }
        else
        {
            Int32 _Idx;
            // Shifting right then left by 4 rounds the offset down to a 16-byte element boundary;
            // e.g. 40 bytes gives 32.
            _Idx = (Int32)((((Byte*)_Val - (Byte*)(*(Int32**)a)) >> 4) << 4);
            if ((UInt32)(*(Int32**)((Byte*)a + 4)) == (UInt32)(*(Int32**)((Byte*)a + 8)))
            {
                bzh((EntryVector16*)a, 1);
            }
            Entry16* _Pdest_6;
            // The source address is rebuilt from the new begin after bzh, since the old storage
            // may be gone.
            _Pdest_1 = (Entry16*)(*(Byte**)a + _Idx);
            _Pdest = *(Entry16**)((Byte*)a + 4);
            _Pdest_6 = (Entry16*)_Pdest;
            try
            {
                {
                    if (_Pdest != null)
                    {
                        *(Double*)_Pdest = *(Double*)_Pdest_1;
                        *(Int32*)((Byte*)_Pdest + 8) = *(Int32*)((Byte*)_Pdest_1 + 8);
                    }
                }
            }
            catch (Exception _)
            {
                delete((void*)_Pdest_6, (void*)_Pdest);
                throw;
            }
            *(Int32*)((Byte*)a + 4) = *(Int32*)((Byte*)a + 4) + 16;
        }
    }

    /// <summary>
    /// Same teardown as the other resets, for 16-byte entries: edh and delete only for a non-null
    /// begin, then begin, last and end are all nulled.
    /// </summary>
    internal unsafe static void ResetEntry16Container(EntryVector16* a)
    {
        if (*(Int32**)a != null)
        {
            edh((std._Container_base0*)a);
            delete((void*)(*(Int32**)a));
        }
        *(Int32**)a = null;
        *(Int32**)((Byte*)a + 4) = null;
        *(Int32**)((Byte*)a + 8) = null;
    }

    /// <summary>
    /// Calls bzm on a, viewed as std.dh, and returns a so the call can be used in the same
    /// expression.
    /// </summary>
    internal unsafe static std.cg* ClearAndReturnCg(std.cg* a)
    {
        bzm((std.dh*)a);
        return a;
    }

    /// <summary>
    /// The bool is marshaled as one unsigned byte. Example: keys 3 and 3 with doubles 1.5 and 2.0
    /// give true; keys 4 and 3 give false whatever the doubles; equal entries give false, as a
    /// strict less-than requires.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal unsafe static bool LessEntryByKeyAndValue(std.kn* a, std.qw* _Left, std.qw* _Right)
    {
        // Orders by the unsigned key at offset 0, then by the double at offset 8 when the keys are
        // equal; the <= after a failed < means equality.
        return ((UInt32)(*(UInt32*)_Left) < (UInt32)(*(UInt32*)_Right) || (UInt32)(*(UInt32*)_Left) <= (UInt32)(*(UInt32*)_Right) && *(Double*)((Byte*)_Left + 8) < *(Double*)((Byte*)_Right + 8));
    }

    /// <summary>
    /// Frees _Ptr with delete. The count argument plays no part in what is freed.
    /// </summary>
    internal unsafe static void FreeAabbNode(std.ru* a, carve.geom.kz.data_aabb_t* _Ptr, UInt32 __unnamed001)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// Calls bzr on a, viewed as a ContainerProxy, and returns the same pointer.
    /// </summary>
    internal unsafe static ContainerBase* ClearAndReturnKa(ContainerBase* a)
    {
        bzr((ContainerProxy*)a);
        return a;
    }

    /// <summary>
    /// The result is marshaled as one unsigned byte. Example: first words 100 and 100 with second
    /// words 2 and 7 give true; first words 200 and 100 give false; identical pairs give false.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal unsafe static bool LessEntryByIndex(std.ky* a, std.cw* _Left, std.cw* _Right)
    {
        // Orders by the pointer value at offset 0 as an unsigned number, then by the unsigned int
        // at offset 4 when those are equal.
        return ((UInt32)(*(Int32**)_Left) < (UInt32)(*(Int32**)_Right) || (UInt32)(*(Int32**)_Left) <= (UInt32)(*(Int32**)_Right) && (UInt32)(*(Int32*)((Byte*)_Left + 4)) < (UInt32)(*(Int32*)((Byte*)_Right + 4)));
    }

    /// <summary>
    /// Releases one 24-entry block through delete. The size argument does not affect the call.
    /// </summary>
    internal unsafe static void FreeEntry24(std.rv* a, Entry24* _Ptr, UInt32 __unnamed001)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// Releases one 16-byte entry block through delete, ignoring the size argument in the same way.
    /// </summary>
    internal unsafe static void FreeEntry16(std.rw* a, Entry16* _Ptr, UInt32 __unnamed001)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// Tests begin as a std.mz pointer and, when it is set, calls edh and then deletes the address
    /// that begin holds. The three pointers are nulled afterwards in every case.
    /// </summary>
    internal unsafe static void ResetIndexContainer(std.ry* a)
    {
        if (*(std.mz**)a != null)
        {
            edh((std._Container_base0*)a);
            // The storage is freed only when begin is non-null, and the three pointers are cleared
            // afterwards either way.
            delete(((void*)(*(Int32*)a)));
        }
        *(Int32**)a = null;
        *(Int32**)((Byte*)a + 4) = null;
        *(Int32**)((Byte*)a + 8) = null;
    }

    /// <summary>
    /// Returns an element count, not bytes: the larger of _Count and 1.5 times the current
    /// capacity.
    /// </summary>
    internal unsafe static UInt32 GetGrowCapacity(MeshVector* a, UInt32 _Count)
    {
        // Example: capacity 0 gives 0 + 0 = 0, so a request of 1 returns 1; capacity 1 gives 1 + 0
        // = 1, so a request of 2 returns 2. Small vectors therefore grow by what is asked for.
        UInt32 _Newcapacity;
        UInt32 _Size;
        // Capacity is end-of-storage minus begin, in 4-byte pointer slots.
        _Size = ((UInt32)(((Byte*)(*(Int32**)((Byte*)a + 8)) - (Byte*)(*(Int32**)a)) >> 2));
        // Growth is 1.5x the current capacity; e.g. capacity 10 gives 15. If adding half would
        // pass 1073741823 elements, the result is 0 and the requested count is returned instead.
        _Newcapacity = ((1073741823u - (_Size >> 1) < _Size)
                    ? 0u
                    : _Size + (_Size >> 1));
        // The result is never below _Count, so a request larger than 1.5x is met exactly.
        return ((_Count > _Newcapacity)
                    ? _Count
                    : _Newcapacity);
    }

    /// <summary>
    /// Move-assignment: frees this vector's storage, takes begin, last and end from _Right, then
    /// nulls _Right so its storage is never freed twice. Self-assignment is a no-op, which keeps
    /// the storage from being freed before it is taken.
    /// </summary>
    internal unsafe static void MoveAssignContainer(Entry* a, Entry* _Right)
    {
        if (a != _Right)
        {
            // a's old storage is released first; otherwise copying _Right's pointers would
            // overwrite the only reference to it.
            if (*(Int32**)a != null)
            {
                // edh sees a while its storage is still allocated, before the delete that follows.
                edh((std._Container_base0*)a);
                delete((void*)(*(Int32**)a));
            }
            *(Int32**)a = null;
            *(Int32**)((Byte*)a + 4) = null;
            *(Int32**)((Byte*)a + 8) = null;
            // Container bookkeeping is handed over before the three pointers are copied.
            edi((std._Container_base0*)a, (std._Container_base0*)_Right);
            *(Int32**)a = *(Int32**)_Right;
            *(Int32**)((Byte*)a + 4) = *(Int32**)((Byte*)_Right + 4);
            *(Int32**)((Byte*)a + 8) = *(Int32**)((Byte*)_Right + 8);
            *(Int32**)_Right = null;
            *(Int32**)((Byte*)_Right + 4) = null;
            *(Int32**)((Byte*)_Right + 8) = null;
        }
    }

    /// <summary>
    /// Same move-assignment as for entries, applied to mesh vectors; self-move leaves both
    /// untouched.
    /// </summary>
    internal unsafe static void MoveAssignMeshContainer(MeshVector* a, MeshVector* _Right)
    {
        // The identity check keeps a self-move from freeing the very storage it would then try to
        // take.
        if (a != _Right)
        {
            if (*(Int32**)a != null)
            {
                edh((std._Container_base0*)a);
                delete((void*)(*(Int32**)a));
            }
            *(Int32**)a = null;
            *(Int32**)((Byte*)a + 4) = null;
            *(Int32**)((Byte*)a + 8) = null;
            // edi receives a and _Right after a has been emptied and before _Right's pointers are
            // copied and nulled.
            edi((std._Container_base0*)a, (std._Container_base0*)_Right);
            *(Int32**)a = *(Int32**)_Right;
            *(Int32**)((Byte*)a + 4) = *(Int32**)((Byte*)_Right + 4);
            *(Int32**)((Byte*)a + 8) = *(Int32**)((Byte*)_Right + 8);
            *(Int32**)_Right = null;
            *(Int32**)((Byte*)_Right + 4) = null;
            *(Int32**)((Byte*)_Right + 8) = null;
        }
    }

    /// <summary>
    /// Relinks every node from the source table's buckets into dst, starting at the cached
    /// first-used bucket at offset 28 and stopping at count*4 bytes past the bucket array.
    /// </summary>
    internal unsafe static void RehashBuckets(boost.unordered_detail.qg* a, boost.unordered_detail.oy* dst)
    {
        boost.unordered_detail.oy.bucket* bi;
        boost.unordered_detail.oy.bucket* _It;
        boost.unordered_detail.oy.bucket* _End;
        // The source table's fields are read at 16 plus 4, 8 and 12 within a: the bucket array,
        // the bucket count and the cached start bucket.
        _End = (boost.unordered_detail.oy.bucket*)(*(Byte**)((Byte*)a + 16 + 4) + (*(Int32*)((Byte*)a + 16 + 8) << 2));
        // The walk starts at the cached bucket, so buckets before it are never visited. When it
        // already equals _End, no node moves.
        _It = *(boost.unordered_detail.oy.bucket**)((Byte*)a + 16 + 12);
        if (_It != _End)
        {
            do
            {
                // The next node is read from bi before cae relinks it into dst, so the walk stays
                // on the source chain.
                boost.unordered_detail.oy.bucket* next;
                // Each bucket holds the head of a singly linked chain in which a node's first word
                // is its next link. A null head means an empty bucket.
                for (bi = *(boost.unordered_detail.oy.bucket**)_It; bi != null; bi = next)
                {
                    next = *(boost.unordered_detail.oy.bucket**)bi;
                    boost.unordered_detail.oy* h;
                    boost.unordered_detail.oy* i;
                    // dst's bucket array and count sit at offsets 4 and 8 and are read again for
                    // every node, so each relink indexes dst's current array.
                    h = (boost.unordered_detail.oy*)((Byte*)dst + 4);
                    i = (boost.unordered_detail.oy*)((Byte*)dst + 8);
                    // The bucket link sits 16 bytes into the node, so the node begins 16 bytes
                    // earlier.
                    Byte* _Pnode = (Byte*)bi - 16;
                    // The target bucket is the XOR of the words at node offsets 12 and 4, modulo
                    // dst's bucket count; e.g. 5 XOR 3 = 6 with 4 buckets lands in bucket 2.
                    cae(dst, bi, (boost.unordered_detail.oy.bucket*)(*(Byte**)h + ((((UInt32)(*(Int32*)(_Pnode + 12) ^ *(Int32*)(_Pnode + 4))) % (UInt32)(*(Int32*)i)) << 2)));
                }
                // Moves on one 4-byte bucket after its whole chain has been relinked.
                _It = (boost.unordered_detail.oy.bucket*)((Byte*)_It + 4);
            }
            while (_It != _End);
        }
    }

    /// <summary>
    /// Frees the block of carve.geom.kz pointers at _Ptr with delete. The count argument is not
    /// consulted.
    /// </summary>
    internal unsafe static void FreeKzPointer(std.rz* a, carve.geom.kz** _Ptr, UInt32 __unnamed001)
    {
        delete((void*)_Ptr);
    }
}
