/*
 * Low-level helpers that work directly on native memory laid out as three-word vectors, chained
 * hash tables and linked tree nodes. Every field is reached as a 32-bit integer at a fixed byte
 * offset, so the layouts assume 4-byte pointers. A vector keeps begin at offset 0, end at offset 4
 * and capacity end at offset 8. The Append methods grow it through cst, csw, ctn or ctp when end
 * reaches capacity, the Count and ElementAt methods derive sizes and addresses from begin and the
 * element stride, and the vector release methods free the buffer and zero all three words. The
 * hash-table helpers pick a bucket from the key's own pointer value, walk each bucket's singly
 * linked chain by stepping back from a node's link field to its key, and free chains before the
 * bucket array; the tree helpers expose node links and flags by offset and free subtrees.
 */
using System;
using System.Runtime.InteropServices;

internal partial class NativeCSG
{
    /// <summary>
    /// Appends one double to the vector at a by copying *_Val into the slot at the current end and
    /// advancing end by 8 bytes. _Val may point into the vector's own buffer, so that case is
    /// handled on its own: growing the buffer could move it and leave _Val pointing at freed
    /// memory.
    /// </summary>
    internal static unsafe void AppendDouble(std.xq* a, double* _Val)
    {
        uint last = (uint)*(int*)((byte*)a + 4);
        // Unsigned address comparisons test whether _Val lies in [begin, end). Example: with begin
        // 0x1000, end 0x1018 and _Val 0x1008, the value is inside, at index 1.
        bool inside = (uint)_Val < last && (uint)*(int*)a <= (uint)_Val;
        if (inside)
        {
            // The element index is taken before any growth because it stays valid after cst
            // reallocates, while the raw address would not.
            int index = ((int)_Val - *(int*)a) >> 3;
            // End equal to capacity end means there is no free slot, so cst is asked for room for
            // one more element before anything is written.
            if ((int)last == *(int*)((byte*)a + 8))
            {
                cst(a, 1u);
            }
            // Rebuilds the source address from the possibly new begin, so index 1 becomes begin +
            // 8 in whichever buffer is current.
            double* source = (double*)(index * 8 + *(int*)a);
            double* _Myend = (double*)*(int*)((byte*)a + 4);
            double* _Ptr2 = _Myend;
            bool flag1 = false;
            // flag1 is set only once the copy has finished; if the copy throws, the finally block
            // calls delete with the slot address and the exception propagates before end is
            // advanced.
            try
            {
                if (_Myend != null)
                {
                    *_Myend = *source;
                }
                flag1 = true;
            }
            finally
            {
                if (!flag1)
                {
                    delete((void*)_Ptr2, (void*)_Myend);
                }
            }
            *(int*)((byte*)a + 4) = *(int*)((byte*)a + 4) + 8;
        }
        else
        {
            // Here _Val lies outside the buffer, so it stays readable after cst grows the vector
            // and can be copied directly.
            if ((int)last == *(int*)((byte*)a + 8))
            {
                cst(a, 1u);
            }
            double* _Myend = (double*)*(int*)((byte*)a + 4);
            double* _Ptr1 = _Myend;
            bool flag2 = false;
            try
            {
                if (_Myend != null)
                {
                    *_Myend = *_Val;
                }
                flag2 = true;
            }
            finally
            {
                if (!flag2)
                {
                    delete((void*)_Ptr1, (void*)_Myend);
                }
            }
            *(int*)((byte*)a + 4) = *(int*)((byte*)a + 4) + 8;
        }
    }

    /// <summary>
    /// When begin is non-null, passes the vector to edh and then frees the buffer. All three words
    /// are then zeroed so the vector reads as empty and a second call skips the free.
    /// </summary>
    internal static unsafe void ReleaseDoubles(std.xq* a)
    {
        if (*(int*)a != 0)
        {
            edh((std._Container_base0*)a);
            delete((void*)*(int*)a);
        }
        *(int*)a = 0;
        *(int*)((byte*)a + 4) = 0;
        *(int*)((byte*)a + 8) = 0;
    }

    /// <summary>
    /// Puts the vector into the empty state (three null words) and returns a so the call can be
    /// used inside an initializing expression.
    /// </summary>
    internal static unsafe std.xd* InitEmptyCxVector(std.xd* a)
    {
        *(int*)a = 0;
        *(int*)((byte*)a + 4) = 0;
        *(int*)((byte*)a + 8) = 0;
        return a;
    }

    /// <summary>
    /// Works like ReleaseDoubles, but first runs DestroyCxRange over [begin, end), because each
    /// element owns a buffer of its own; the outer buffer is freed only after that.
    /// </summary>
    internal static unsafe void DestroyCxVector(std.xd* a)
    {
        if (*(int*)a != 0)
        {
            edh((std._Container_base0*)a);
            DestroyCxRange(a, (std.MeshVector*)*(int*)a, (std.MeshVector*)*(int*)((byte*)a + 4));
            delete((void*)*(int*)a);
        }
        *(int*)a = 0;
        *(int*)((byte*)a + 4) = 0;
        *(int*)((byte*)a + 8) = 0;
    }

    /// <summary>
    /// Count is the byte span between begin and end divided by the 16-byte element size. Example:
    /// begin 0x2000 and end 0x2030 give 48 &gt;&gt; 4 = 3.
    /// </summary>
    internal static unsafe uint CountCxElements(std.xd* a)
    {
        return (uint)((*(int*)((byte*)a + 4) - *(int*)a) >> 4);
    }

    /// <summary>
    /// The address is begin + _Pos * 16, so _Pos 2 gives begin + 32; callers must keep _Pos below
    /// CountCxElements.
    /// </summary>
    internal static unsafe std.MeshVector* CxElementAt(std.xd* a, uint _Pos)
    {
        return (std.MeshVector*)((int)(_Pos * 16u) + *(int*)a);
    }

    /// <summary>
    /// Uses the same self-aliasing scheme as AppendDouble for 16-byte elements, but grows through
    /// csw and fills the new slot with aqv from the source instead of a plain copy.
    /// </summary>
    internal static unsafe void AppendCx(std.xd* a, std.MeshVector* _Val)
    {
        uint last = (uint)*(int*)((byte*)a + 4);
        bool inside = (uint)_Val < last && (uint)*(int*)a <= (uint)_Val;
        if (inside)
        {
            // Byte offset >> 4 turns the address into an element index, e.g. offset 48 gives index
            // 3.
            int index = ((int)_Val - *(int*)a) >> 4;
            if ((int)last == *(int*)((byte*)a + 8))
            {
                csw(a, 1u);
            }
            // Rebuilds the source from the index against the current begin, because csw may have
            // moved the buffer.
            std.MeshVector* source = (std.MeshVector*)(index * 16 + *(int*)a);
            std.MeshVector* _Myend = (std.MeshVector*)*(int*)((byte*)a + 4);
            std.MeshVector* _Ptr2 = _Myend;
            bool flag1 = false;
            try
            {
                if (_Myend != null)
                {
                    aqv(_Myend, source);
                }
                flag1 = true;
            }
            finally
            {
                if (!flag1)
                {
                    delete((void*)_Ptr2, (void*)_Myend);
                }
            }
            *(int*)((byte*)a + 4) = *(int*)((byte*)a + 4) + 16;
        }
        else
        {
            // _Val lies outside the buffer, so it stays valid across csw.
            if ((int)last == *(int*)((byte*)a + 8))
            {
                csw(a, 1u);
            }
            void* _Ptr = (void*)*(int*)((byte*)a + 4);
            std.MeshVector* _Ptr1 = (std.MeshVector*)_Ptr;
            bool flag2 = false;
            try
            {
                if (_Ptr != null)
                {
                    // aqv builds the new element in the slot at the old end from _Val.
                    aqv((std.MeshVector*)_Ptr, _Val);
                }
                flag2 = true;
            }
            finally
            {
                if (!flag2)
                {
                    delete((void*)_Ptr1, _Ptr);
                }
            }
            *(int*)((byte*)a + 4) = *(int*)((byte*)a + 4) + 16;
        }
    }

    /// <summary>
    /// Works like DestroyCxVector for cs elements: DestroyCsRange releases each element's own
    /// buffer before the outer buffer is freed and the three words are zeroed.
    /// </summary>
    internal static unsafe void DestroyCsVector(std.xe* a)
    {
        if (*(int*)a != 0)
        {
            edh((std._Container_base0*)a);
            DestroyCsRange(a, (std.cs*)*(int*)a, (std.cs*)*(int*)((byte*)a + 4));
            delete((void*)*(int*)a);
        }
        *(int*)a = 0;
        *(int*)((byte*)a + 4) = 0;
        *(int*)((byte*)a + 8) = 0;
    }

    /// <summary>
    /// Copies the word at offset 4 of a into the one-word iterator and returns it for chaining.
    /// </summary>
    internal static unsafe std.xt* CopyIteratorTo(std.xs* a, std.xt* value)
    {
        *(int*)value = *(int*)((byte*)a + 4);
        return value;
    }

    /// <summary>
    /// Frees the buffer after edh when begin is non-null, then zeroes begin, end and capacity so a
    /// second call does nothing.
    /// </summary>
    internal static unsafe void ReleaseXaVector(std.xz* a)
    {
        if (*(int*)a != 0)
        {
            edh((std._Container_base0*)a);
            delete((void*)*(int*)a);
        }
        *(int*)a = 0;
        *(int*)((byte*)a + 4) = 0;
        *(int*)((byte*)a + 8) = 0;
    }

    /// <summary>
    /// Elements are 8 bytes, so _Pos 3 gives begin + 24.
    /// </summary>
    internal static unsafe std.PairKey* XaElementAt(std.xz* a, uint _Pos)
    {
        return (std.PairKey*)((int)(_Pos * 8u) + *(int*)a);
    }

    /// <summary>
    /// Same release pattern as the other vectors: free the buffer if begin is non-null, then zero
    /// the three words.
    /// </summary>
    internal static unsafe void ReleaseCrossingVector(std.ya* a)
    {
        if (*(int*)a != 0)
        {
            edh((std._Container_base0*)a);
            delete((void*)*(int*)a);
        }
        *(int*)a = 0;
        *(int*)((byte*)a + 4) = 0;
        *(int*)((byte*)a + 8) = 0;
    }

    /// <summary>
    /// Elements are 12 bytes, so the span is divided rather than shifted. Example: begin 0x100 and
    /// end 0x124 give 36 / 12 = 3.
    /// </summary>
    internal static unsafe uint CountCrossingData(std.ya* a)
    {
        return (uint)((*(int*)((byte*)a + 4) - *(int*)a) / 12);
    }

    /// <summary>
    /// The address is begin + _Pos * 12; _Pos must be below CountCrossingData.
    /// </summary>
    internal static unsafe j.crossing_data* CrossingDataAt(std.ya* a, uint _Pos)
    {
        return (j.crossing_data*)((int)(_Pos * 12u) + *(int*)a);
    }

    /// <summary>
    /// Sets the three words to null (empty vector) and returns a.
    /// </summary>
    internal static unsafe std.yb* InitEmptyYcVector(std.yb* a)
    {
        *(int*)a = 0;
        *(int*)((byte*)a + 4) = 0;
        *(int*)((byte*)a + 8) = 0;
        return a;
    }

    /// <summary>
    /// Appends with the same self-aliasing handling, growing through ctn. Each 16-byte element is
    /// copied field by field: the double at offset 0 and the int at offset 8.
    /// </summary>
    internal static unsafe void AppendYc(std.yb* a, std.yc* _Val)
    {
        uint last = (uint)*(int*)((byte*)a + 4);
        bool inside = (uint)_Val < last && (uint)*(int*)a <= (uint)_Val;
        if (inside)
        {
            // Index taken before growth, from byte offset >> 4.
            int index = ((int)_Val - *(int*)a) >> 4;
            if ((int)last == *(int*)((byte*)a + 8))
            {
                ctn(a, 1u);
            }
            // Source rebuilt from the index against the current begin after ctn.
            std.yc* _Ptr2 = (std.yc*)(index * 16 + *(int*)a);
            std.yc* ptr3 = (std.yc*)*(int*)((byte*)a + 4);
            std.yc* _Ptr3 = ptr3;
            bool flag1 = false;
            try
            {
                if (ptr3 != null)
                {
                    *(double*)ptr3 = *(double*)_Ptr2;
                    *(int*)((byte*)ptr3 + 8) = *(int*)((byte*)_Ptr2 + 8);
                }
                flag1 = true;
            }
            finally
            {
                if (!flag1)
                {
                    delete((void*)_Ptr3, (void*)ptr3);
                }
            }
            *(int*)((byte*)a + 4) = *(int*)((byte*)a + 4) + 16;
        }
        else
        {
            // _Val lies outside the buffer and survives growth unchanged.
            if ((int)last == *(int*)((byte*)a + 8))
            {
                ctn(a, 1u);
            }
            std.yc* _Myend = (std.yc*)*(int*)((byte*)a + 4);
            std.yc* _Ptr1 = _Myend;
            bool flag2 = false;
            try
            {
                if (_Myend != null)
                {
                    *(double*)_Myend = *(double*)_Val;
                    *(int*)((byte*)_Myend + 8) = *(int*)((byte*)_Val + 8);
                }
                flag2 = true;
            }
            finally
            {
                if (!flag2)
                {
                    delete((void*)_Ptr1, (void*)_Myend);
                }
            }
            *(int*)((byte*)a + 4) = *(int*)((byte*)a + 4) + 16;
        }
    }

    /// <summary>
    /// Frees the buffer after edh if begin is non-null, then zeroes all three words.
    /// </summary>
    internal static unsafe void ReleaseYcVector(std.yb* a)
    {
        if (*(int*)a != 0)
        {
            edh((std._Container_base0*)a);
            delete((void*)*(int*)a);
        }
        *(int*)a = 0;
        *(int*)((byte*)a + 4) = 0;
        *(int*)((byte*)a + 8) = 0;
    }

    /// <summary>
    /// Writes begin into value. Paired with CopyLastTo, which writes end, it gives the half-open
    /// range [first, last) over the elements.
    /// </summary>
    internal static unsafe std.wk* CopyFirstTo(std.yb* a, std.wk* value)
    {
        *(int*)value = *(int*)a;
        return value;
    }

    internal static unsafe std.wk* CopyLastTo(std.yb* a, std.wk* value)
    {
        *(int*)value = *(int*)((byte*)a + 4);
        return value;
    }

    /// <summary>
    /// The address is begin + _Pos * 16, matching the stride AppendYc advances by.
    /// </summary>
    internal static unsafe std.yc* YcElementAt(std.yb* a, uint _Pos)
    {
        return (std.yc*)((int)(_Pos * 16u) + *(int*)a);
    }

    /// <summary>
    /// Sets the three words to null and returns a.
    /// </summary>
    internal static unsafe std.yd* InitEmptyPointerVector(std.yd* a)
    {
        *(int*)a = 0;
        *(int*)((byte*)a + 4) = 0;
        *(int*)((byte*)a + 8) = 0;
        return a;
    }

    internal static unsafe void ReleasePointerVector(std.yd* a)
    {
        if (*(int*)a != 0)
        {
            edh((std._Container_base0*)a);
            delete((void*)*(int*)a);
        }
        *(int*)a = 0;
        *(int*)((byte*)a + 4) = 0;
        *(int*)((byte*)a + 8) = 0;
    }

    /// <summary>
    /// Each element is a 4-byte pointer, so a span of 20 bytes gives 20 &gt;&gt; 2 = 5 entries.
    /// </summary>
    internal static unsafe uint CountPointers(std.yd* a)
    {
        return (uint)((*(int*)((byte*)a + 4) - *(int*)a) >> 2);
    }

    /// <summary>
    /// The address of slot _Pos is begin + _Pos * 4.
    /// </summary>
    internal static unsafe std.MeshVector** PointerAt(std.yd* a, uint _Pos)
    {
        return (std.MeshVector**)((int)(_Pos * 4u) + *(int*)a);
    }

    /// <summary>
    /// Appends a 4-byte pointer with the same self-aliasing handling, growing through ctp when end
    /// reaches capacity.
    /// </summary>
    internal static unsafe void AppendPointer(std.yd* a, std.MeshVector** _Val)
    {
        uint last = (uint)*(int*)((byte*)a + 4);
        bool inside = (uint)_Val < last && (uint)*(int*)a <= (uint)_Val;
        if (inside)
        {
            // Index taken before ctp may move the buffer.
            int index = ((int)_Val - *(int*)a) >> 2;
            if ((int)last == *(int*)((byte*)a + 8))
            {
                ctp(a, 1u);
            }
            // Source slot rebuilt from the index against the current begin.
            std.MeshVector** _Ptr2 = (std.MeshVector**)(index * 4 + *(int*)a);
            std.MeshVector** _Myend = (std.MeshVector**)*(int*)((byte*)a + 4);
            std.MeshVector** _Ptr3 = _Myend;
            bool flag1 = false;
            try
            {
                if (_Myend != null)
                {
                    *(int*)_Myend = *(int*)_Ptr2;
                }
                flag1 = true;
            }
            finally
            {
                if (!flag1)
                {
                    delete((void*)_Ptr3, (void*)_Myend);
                }
            }
            *(int*)((byte*)a + 4) = *(int*)((byte*)a + 4) + 4;
        }
        else
        {
            // _Val is outside the buffer, so it can be read after growth.
            if ((int)last == *(int*)((byte*)a + 8))
            {
                ctp(a, 1u);
            }
            void* ptr3 = (void*)*(int*)((byte*)a + 4);
            std.MeshVector** _Ptr1 = (std.MeshVector**)ptr3;
            bool flag2 = false;
            try
            {
                if (ptr3 != null)
                {
                    *(int*)ptr3 = *(int*)_Val;
                }
                flag2 = true;
            }
            finally
            {
                if (!flag2)
                {
                    delete((void*)_Ptr1, ptr3);
                }
            }
            *(int*)((byte*)a + 4) = *(int*)((byte*)a + 4) + 4;
        }
    }

    /// <summary>
    /// Hands the object to ctc, reinterpreted as xu; nothing else is done.
    /// </summary>
    internal static unsafe void ClearXr(std.xr* a)
    {
        ctc((std.xu*)a);
    }

    /// <summary>
    /// The xr sits at byte 4 inside xw, so the pointer is moved there before the same ctc call.
    /// </summary>
    internal static unsafe void ClearNestedXr(std.xw* a)
    {
        std.xr* inner = (std.xr*)((byte*)a + 4);
        ctc((std.xu*)inner);
    }

    /// <summary>
    /// Looks up key k and fills value with a pair of words. On a match these are the bucket address
    /// and the matching node's link. Otherwise they form the end position built from the slot just
    /// past the last bucket.
    /// </summary>
    internal static unsafe boost.unordered_detail.os.iterator_base* FindBucketIterator(boost.unordered_detail.nv* a, boost.unordered_detail.os.iterator_base* value, carve.mesh.Face** k)
    {
        uint hash = (uint)*(int*)k;
        // The key's own 32-bit value is the hash, mixed as hash + (hash >> 3) and taken modulo the
        // bucket count at offset 24. Bucket slots are 4 bytes from the array at offset 20.
        // Example: key value 256 with 7 buckets gives 288 % 7 = 1, so the bucket is at base + 4.
        boost.unordered_detail.os.bucket* bucket = (boost.unordered_detail.os.bucket*)((int)(((hash >> 3) + hash) % (uint)*(int*)((byte*)a + 24) * 4u) + *(int*)((byte*)a + 20));
        // bno searches that bucket's chain; a non-null result means the key was found.
        boost.unordered_detail.os.bucket* found = bno(a, bucket, k);
        if (found != null)
        {
            *(int*)value = (int)bucket;
            *(int*)((byte*)value + 4) = (int)found;
            return value;
        }
        // With no match, the end position uses the slot at base + count * 4, and the word stored
        // there becomes its node part.
        boost.unordered_detail.os.bucket* end = (boost.unordered_detail.os.bucket*)(*(int*)((byte*)a + 24) * 4 + *(int*)((byte*)a + 20));
        *(int*)value = (int)end;
        *(int*)((byte*)value + 4) = *(int*)end;
        return value;
    }

    /// <summary>
    /// Clears the table by freeing every node chain and then the bucket array through
    /// ReleaseYoBuckets.
    /// </summary>
    internal static unsafe void ClearYoTable(boost.unordered_detail.yo* a)
    {
        ReleaseYoBuckets(a);
    }

    /// <summary>
    /// Same lookup as FindBucketIterator for the ye table with yo buckets: same hash mixing and
    /// modulo, but the chain is searched by FindInYeBucket.
    /// </summary>
    internal static unsafe boost.unordered_detail.yo.iterator_base* LocateBucketIterator(boost.unordered_detail.ye* a, boost.unordered_detail.yo.iterator_base* value, carve.mesh.MeshFace** k)
    {
        uint hash = (uint)*(int*)k;
        boost.unordered_detail.yo.bucket* bucket = (boost.unordered_detail.yo.bucket*)((int)(((hash >> 3) + hash) % (uint)*(int*)((byte*)a + 24) * 4u) + *(int*)((byte*)a + 20));
        boost.unordered_detail.yo.bucket* found = FindInYeBucket(a, bucket, k);
        if (found != null)
        {
            *(int*)value = (int)bucket;
            *(int*)((byte*)value + 4) = (int)found;
            return value;
        }
        boost.unordered_detail.yo.bucket* end = (boost.unordered_detail.yo.bucket*)(*(int*)((byte*)a + 24) * 4 + *(int*)((byte*)a + 20));
        *(int*)value = (int)end;
        *(int*)((byte*)value + 4) = *(int*)end;
        return value;
    }

    /// <summary>
    /// Frees the block whose address is held in the first word of a; the word itself is left as it
    /// is.
    /// </summary>
    internal static unsafe void ReleaseYpBuffer(std.yp* a)
    {
        delete((void*)*(int*)a);
    }

    /// <summary>
    /// Frees the block at _Ptr with delete; the count argument does not change what is freed.
    /// </summary>
    internal static unsafe void DeallocateCx(std.yf* a, std.MeshVector* _Ptr, uint __unnamed001)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// Frees a single node block at _Ptr with delete.
    /// </summary>
    internal static unsafe void DeallocateYqNode(std.yr* a, std.yq._Node* _Ptr, uint __unnamed001)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// Walks [_First, _Last) in 16-byte steps. Each element is itself a three-word vector, whose
    /// buffer is freed after edh and whose words are zeroed. The loop stops only on equality, so
    /// the distance must be a whole number of 16-byte elements.
    /// </summary>
    internal static unsafe void DestroyCxRange(std.xd* a, std.MeshVector* _First, std.MeshVector* _Last)
    {
        while (_Last != _First)
        {
            if (*(int*)_First != 0)
            {
                edh((std._Container_base0*)_First);
                delete((void*)*(int*)_First);
            }
            *(int*)_First = 0;
            *(int*)((byte*)_First + 4) = 0;
            *(int*)((byte*)_First + 8) = 0;
            // Advancing by 16 matches the stride used by CountCxElements and CxElementAt.
            _First = (std.MeshVector*)((byte*)_First + 16);
        }
    }

    /// <summary>
    /// Frees the block whose address is held at offset 4 of a.
    /// </summary>
    internal static unsafe void ReleaseYzBuffer(std.yz* a)
    {
        delete((void*)*(int*)((byte*)a + 4));
    }

    /// <summary>
    /// The node's value sits at byte 12, after three 4-byte words.
    /// </summary>
    internal static unsafe int* ValueFieldOf(std.za._Node* _Pnode)
    {
        return (int*)((byte*)_Pnode + 12);
    }

    /// <summary>
    /// Compares the two pointed-to ints as signed values, so -1 is less than 1.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsLess(std.wy* a, int* _Left, int* _Right)
    {
        return *_Left < *_Right;
    }

    /// <summary>
    /// Copies the word at offset 4 of a into the one-word value and returns it.
    /// </summary>
    internal static unsafe std.xv* CopyHeadTo(std.xu* a, std.xv* value)
    {
        *(int*)value = *(int*)((byte*)a + 4);
        return value;
    }

    /// <summary>
    /// The zb node's value starts at byte 12, after the link words at offsets 0, 4 and 8.
    /// </summary>
    internal static unsafe int* ValueOfNode(std.zb._Node* _Pnode)
    {
        return (int*)((byte*)_Pnode + 12);
    }

    /// <summary>
    /// Two positions are equal when their first words, the node addresses they hold, are equal.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool AreEqual(std.wv* a, std.wv* _Right)
    {
        return *(int*)a == *(int*)_Right;
    }

    /// <summary>
    /// Reads the first word of a as a za node pointer.
    /// </summary>
    internal static unsafe std.za._Node* GetRootNode(std.zd* a)
    {
        return (std.za._Node*)*(int*)a;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool AreEqualWw(std.ww* a, std.ww* _Right)
    {
        return *(int*)a == *(int*)_Right;
    }

    /// <summary>
    /// Reads the first word of a as a zb node pointer.
    /// </summary>
    internal static unsafe std.zb._Node* GetHeadNode(std.ze* a)
    {
        return (std.zb._Node*)*(int*)a;
    }

    /// <summary>
    /// Frees the block whose address is held at offset 4 of a.
    /// </summary>
    internal static unsafe void ReleaseZgBuffer(std.zg* a)
    {
        delete((void*)*(int*)((byte*)a + 4));
    }

    /// <summary>
    /// Frees a crossing_data block with delete.
    /// </summary>
    internal static unsafe void DeallocateCrossingData(std.yl* a, j.crossing_data* _Ptr, uint __unnamed001)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// Frees a yc block with delete.
    /// </summary>
    internal static unsafe void DeallocateYc(std.ym* a, std.yc* _Ptr, uint __unnamed001)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// Clears the table by freeing each chain through cxh and then the bucket array, via
    /// ReleaseSsBuckets.
    /// </summary>
    internal static unsafe void ClearSsTable(boost.unordered_detail.ss* a)
    {
        ReleaseSsBuckets(a);
    }

    /// <summary>
    /// Clears the table by freeing each node and then the bucket array, via ReleaseOzBuckets.
    /// </summary>
    internal static unsafe void ClearOzTable(boost.unordered_detail.oz* a)
    {
        ReleaseOzBuckets(a);
    }

    /// <summary>
    /// Writes the pointer stored at _Pval into _Count consecutive 4-byte slots starting at _Ptr,
    /// and returns the address one past the last slot written. Example: _Count 3 at 0x1000 fills
    /// 0x1000, 0x1004 and 0x1008 and returns 0x100C; _Count 0 writes nothing and returns _Ptr.
    /// </summary>
    internal static unsafe carve.mesh.MeshFace** FillPointers(std.MeshVector* a, carve.mesh.MeshFace** _Ptr, uint _Count, carve.mesh.MeshFace** _Pval)
    {
        uint num = _Count;
        carve.mesh.MeshFace** current = _Ptr;
        if (_Count > 0u)
        {
            do
            {
                *(int*)current = *(int*)_Pval;
                num = num - 1u;
                current = (carve.mesh.MeshFace**)((byte*)current + 4);
            }
            while (num > 0u);
        }
        return (carve.mesh.MeshFace**)((int)(_Count * 4u) + (int)_Ptr);
    }

    /// <summary>
    /// Frees every node in every bucket chain, then the bucket array itself.
    /// </summary>
    internal static unsafe void ReleaseYoBuckets(boost.unordered_detail.yo* a)
    {
        // The word at offset 4 holds the bucket array; zero means no array exists and there is
        // nothing to free.
        uint num2 = (uint)*(int*)((byte*)a + 4);
        if (num2 != 0u)
        {
            // The walk starts at the bucket pointer stored at offset 12 and stops at array + count
            // * 4, where the count is read from offset 8.
            boost.unordered_detail.yo.bucket* ptr3 = (boost.unordered_detail.yo.bucket*)*(int*)((byte*)a + 12);
            boost.unordered_detail.yo.bucket* _Ptr = (boost.unordered_detail.yo.bucket*)(*(int*)((byte*)a + 8) * 4 + (int)num2);
            while (ptr3 != _Ptr)
            {
                // The chain head is taken and the slot set to zero before any node is freed, so
                // the bucket never refers to freed memory.
                boost.unordered_detail.yo.bucket* ptr1 = (boost.unordered_detail.yo.bucket*)*(int*)ptr3;
                *(int*)ptr3 = 0;
                while (ptr1 != null)
                {
                    boost.unordered_detail.yo.bucket* ptr4 = ptr1;
                    // The next link is read before delete, because the node's memory is gone
                    // afterwards.
                    ptr1 = (boost.unordered_detail.yo.bucket*)*(int*)ptr1;
                    // The link field lies 32 bytes into each node, so the block being freed starts
                    // 32 bytes before it.
                    delete((void*)((byte*)ptr4 - 32));
                }
                ptr3 = (boost.unordered_detail.yo.bucket*)((byte*)ptr3 + 4);
            }
            // The bucket array is freed only after every chain has been emptied.
            delete((void*)*(int*)((byte*)a + 4));
        }
    }

    /// <summary>
    /// Returns whether n reaches the threshold at offset 12. If it does, a new size is sent to cvv:
    /// the larger of n and 1.5 times the element count at offset 32, divided by the float at offset
    /// 8, floored and increased by one. Example: count 10, n 12 and float 1.0 give max(15, 12) =
    /// 15, floor 15, so cvv receives 16.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool ShouldGrowYe(boost.unordered_detail.ye* a, uint n)
    {
        bool result = n >= (uint)*(int*)((byte*)a + 12);
        if (result)
        {
            uint num2 = (uint)*(int*)((byte*)a + 32);
            // Integer growth by half: 10 becomes 15 and 7 becomes 10.
            num2 = (num2 >> 1) + num2;
            uint num6;
            if (num2 > n)
            {
                num6 = num2;
            }
            else
            {
                num6 = n;
            }
            // Division is done in double and floored before the result is converted to uint.
            double num5 = Math.Floor((double)num6 / (double)*(float*)((byte*)a + 8));
            uint num4;
            // Results at or beyond the uint range are held at uint.MaxValue so the cast cannot
            // wrap.
            if (num5 >= 4294967295.0)
            {
                num4 = uint.MaxValue;
            }
            else
            {
                num4 = (uint)num5;
            }
            cvv(a, num4 + 1u);
        }
        return result;
    }

    /// <summary>
    /// Returns the link field of the first node in the bucket's chain whose key equals k, or null
    /// when none does. A node's key is the word 32 bytes before its link.
    /// </summary>
    internal static unsafe boost.unordered_detail.yo.bucket* FindInYeBucket(boost.unordered_detail.ye* a, boost.unordered_detail.yo.bucket* bucket, carve.mesh.MeshFace** k)
    {
        boost.unordered_detail.yo.bucket* result = (boost.unordered_detail.yo.bucket*)*(int*)bucket;
        if (result != null)
        {
            uint num = (uint)*(int*)k;
            do
            {
                boost.unordered_detail.yo.bucket* ptr2;
                if (result != null)
                {
                    ptr2 = (boost.unordered_detail.yo.bucket*)((byte*)result - 32);
                }
                else
                {
                    ptr2 = null;
                }
                // Keys are compared as raw 32-bit values, so matching is by pointer identity.
                if ((int)num == *(int*)ptr2)
                {
                    break;
                }
                // Moves to the next node through the word stored in the current link.
                result = (boost.unordered_detail.yo.bucket*)*(int*)result;
            }
            while (result != null);
        }
        return result;
    }

    /// <summary>
    /// Returns the address of the link that points at the node matching k, so a caller can unlink
    /// it by writing through that address. This is the bucket slot itself when the first node
    /// matches, and otherwise the previous node's link field. With no match it is the last node's
    /// link, whose stored next is null; an empty bucket returns the bucket.
    /// </summary>
    internal static unsafe boost.unordered_detail.yo.bucket** FindPreviousInYeBucket(boost.unordered_detail.ye* a, boost.unordered_detail.yo.bucket* bucket, carve.mesh.MeshFace** k)
    {
        boost.unordered_detail.yo.bucket** result = (boost.unordered_detail.yo.bucket**)bucket;
        uint ptr = (uint)*(int*)bucket;
        if (ptr != 0u)
        {
            uint key = (uint)*(int*)k;
            do
            {
                boost.unordered_detail.yo.bucket* node = (boost.unordered_detail.yo.bucket*)ptr;
                boost.unordered_detail.yo.bucket* ptr1;
                if (node != null)
                {
                    ptr1 = (boost.unordered_detail.yo.bucket*)((byte*)node - 32);
                }
                else
                {
                    ptr1 = null;
                }
                if ((int)key == *(int*)ptr1)
                {
                    break;
                }
                // Before moving on, the current node's link becomes the candidate predecessor.
                result = (boost.unordered_detail.yo.bucket**)ptr;
                ptr = (uint)*(int*)result;
            }
            while (ptr != 0u);
        }
        return result;
    }

    /// <summary>
    /// Same teardown as DestroyCxRange for cr elements: each 16-byte element's buffer is freed
    /// after edh and its three words are zeroed.
    /// </summary>
    internal static unsafe void DestroyCrRange(std.xn* a, std.cr* _First, std.cr* _Last)
    {
        while (_Last != _First)
        {
            if (*(int*)_First != 0)
            {
                edh((std._Container_base0*)_First);
                delete((void*)*(int*)_First);
            }
            *(int*)_First = 0;
            *(int*)((byte*)_First + 4) = 0;
            *(int*)((byte*)_First + 8) = 0;
            _First = (std.cr*)((byte*)_First + 16);
        }
    }

    /// <summary>
    /// Frees a cr block with delete.
    /// </summary>
    internal static unsafe void DeallocateCr(std.yg* a, std.cr* _Ptr, uint __unnamed001)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// Frees a ju block with delete.
    /// </summary>
    internal static unsafe void DeallocateJu(std.yh* a, carve.geom.ju* _Ptr, uint __unnamed001)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// Same teardown as DestroyCxRange for VectorBase elements, in 16-byte steps from _First up to
    /// _Last.
    /// </summary>
    internal static unsafe void DestroyCuRange(std.xp* a, std.VectorBase* _First, std.VectorBase* _Last)
    {
        while (_Last != _First)
        {
            if (*(int*)_First != 0)
            {
                edh((std._Container_base0*)_First);
                delete((void*)*(int*)_First);
            }
            *(int*)_First = 0;
            *(int*)((byte*)_First + 4) = 0;
            *(int*)((byte*)_First + 8) = 0;
            _First = (std.VectorBase*)((byte*)_First + 16);
        }
    }

    /// <summary>
    /// Frees a VectorBase block with delete.
    /// </summary>
    internal static unsafe void DeallocateCu(std.yi* a, std.VectorBase* _Ptr, uint __unnamed001)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// Frees a double buffer with delete.
    /// </summary>
    internal static unsafe void DeallocateDouble(std.yj* a, double* _Ptr, uint __unnamed001)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// Releases each cs element's own buffer after edh and zeroes its three words; DestroyCsVector
    /// calls it before freeing the outer buffer.
    /// </summary>
    internal static unsafe void DestroyCsRange(std.xe* a, std.cs* _First, std.cs* _Last)
    {
        while (_Last != _First)
        {
            if (*(int*)_First != 0)
            {
                edh((std._Container_base0*)_First);
                delete((void*)*(int*)_First);
            }
            *(int*)_First = 0;
            *(int*)((byte*)_First + 4) = 0;
            *(int*)((byte*)_First + 8) = 0;
            _First = (std.cs*)((byte*)_First + 16);
        }
    }

    /// <summary>
    /// Frees a cs block with delete.
    /// </summary>
    internal static unsafe void DeallocateCs(std.yk* a, std.cs* _Ptr, uint __unnamed001)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// The za node's value at byte 12 is treated as an xw; ClearNestedXr then finds the xr 4 bytes
    /// further in, at node + 16.
    /// </summary>
    internal static unsafe std.xw* ValueAsXw(std.za._Node* _Pnode)
    {
        return (std.xw*)((byte*)_Pnode + 12);
    }

    /// <summary>
    /// Frees a za node with delete.
    /// </summary>
    internal static unsafe void DeallocateZaNode(std.zi* a, std.za._Node* _Ptr, uint __unnamed001)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// Frees the block whose address is held at offset 4 of a.
    /// </summary>
    internal static unsafe void ReleaseZcBuffer(std.zc* a)
    {
        delete((void*)*(int*)((byte*)a + 4));
    }

    /// <summary>
    /// The link at offset 0 of a zb node has the node's own address.
    /// </summary>
    internal static unsafe std.zb._Node** NodeAsPointer(std.zb._Node* _Pnode)
    {
        return (std.zb._Node**)_Pnode;
    }

    /// <summary>
    /// Byte 17 of a zf node marks the node that ends a walk; DestroyTree stops at a node where it
    /// is nonzero.
    /// </summary>
    internal static unsafe sbyte* NilFlagOf(std.zf._Node* _Pnode)
    {
        return (sbyte*)((byte*)_Pnode + 17);
    }

    /// <summary>
    /// zf node links sit at offsets 0, 4 and 8. DestroyTree follows offset 8 by recursion and
    /// offset 0 by looping.
    /// </summary>
    internal static unsafe std.zf._Node** LeftOf(std.zf._Node* _Pnode)
    {
        return (std.zf._Node**)_Pnode;
    }

    internal static unsafe std.zf._Node** ParentOf(std.zf._Node* _Pnode)
    {
        return (std.zf._Node**)((byte*)_Pnode + 4);
    }

    internal static unsafe std.zf._Node** RightOf(std.zf._Node* _Pnode)
    {
        return (std.zf._Node**)((byte*)_Pnode + 8);
    }

    /// <summary>
    /// Frees a zf node with delete.
    /// </summary>
    internal static unsafe void DeallocateZfNode(std.zk* a, std.zf._Node* _Ptr, uint __unnamed001)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// Frees a PairKey block with delete.
    /// </summary>
    internal static unsafe void DeallocateXa(std.zl* a, std.PairKey* _Ptr, uint __unnamed001)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// Frees a pointer buffer with delete.
    /// </summary>
    internal static unsafe void DeallocatePointer(std.yn* a, std.MeshVector** _Ptr, uint __unnamed001)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// Like ReleaseYoBuckets, but each detached chain is handed to cxh instead of being freed node
    /// by node here.
    /// </summary>
    internal static unsafe void ReleaseSsBuckets(boost.unordered_detail.ss* a)
    {
        uint count = (uint)*(int*)((byte*)a + 4);
        if (count != 0u)
        {
            boost.unordered_detail.ss.bucket* current = (boost.unordered_detail.ss.bucket*)*(int*)((byte*)a + 12);
            boost.unordered_detail.ss.bucket* end = (boost.unordered_detail.ss.bucket*)(*(int*)((byte*)a + 8) * 4 + (int)count);
            while (current != end)
            {
                boost.unordered_detail.ss.bucket* first = (boost.unordered_detail.ss.bucket*)*(int*)current;
                *(int*)current = 0;
                cxh(a, first);
                current = (boost.unordered_detail.ss.bucket*)((byte*)current + 4);
            }
            delete((void*)*(int*)((byte*)a + 4));
        }
    }

    /// <summary>
    /// Same growth rule as ShouldGrowYe for the ty table: the threshold is at offset 12, the count
    /// at offset 32 and the float divisor at offset 8, and the resulting size plus one goes to cwl.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool ShouldGrowTy(boost.unordered_detail.ty* a, uint n)
    {
        bool result = n >= (uint)*(int*)((byte*)a + 12);
        if (result)
        {
            uint num2 = (uint)*(int*)((byte*)a + 32);
            num2 = (num2 >> 1) + num2;
            uint num6;
            if (num2 > n)
            {
                num6 = num2;
            }
            else
            {
                num6 = n;
            }
            double num5 = Math.Floor((double)num6 / (double)*(float*)((byte*)a + 8));
            uint num4;
            if (num5 >= 4294967295.0)
            {
                num4 = uint.MaxValue;
            }
            else
            {
                num4 = (uint)num5;
            }
            cwl(a, num4 + 1u);
        }
        return result;
    }

    /// <summary>
    /// Same chain search as FindInYeBucket, but the key word sits 20 bytes before each node's link.
    /// </summary>
    internal static unsafe boost.unordered_detail.ss.bucket* FindInTyBucket(boost.unordered_detail.ty* a, boost.unordered_detail.ss.bucket* bucket, carve.mesh.MeshFace** k)
    {
        boost.unordered_detail.ss.bucket* result = (boost.unordered_detail.ss.bucket*)*(int*)bucket;
        if (result != null)
        {
            uint num = (uint)*(int*)k;
            do
            {
                boost.unordered_detail.ss.bucket* ptr2;
                if (result != null)
                {
                    ptr2 = (boost.unordered_detail.ss.bucket*)((byte*)result - 20);
                }
                else
                {
                    ptr2 = null;
                }
                if ((int)num == *(int*)ptr2)
                {
                    break;
                }
                result = (boost.unordered_detail.ss.bucket*)*(int*)result;
            }
            while (result != null);
        }
        return result;
    }

    /// <summary>
    /// Same teardown as ReleaseYoBuckets, but the link is at byte 4 of each node, so each block
    /// freed starts 4 bytes before its link.
    /// </summary>
    internal static unsafe void ReleaseOzBuckets(boost.unordered_detail.oz* a)
    {
        uint num2 = (uint)*(int*)((byte*)a + 4);
        if (num2 != 0u)
        {
            boost.unordered_detail.oz.bucket* ptr3 = (boost.unordered_detail.oz.bucket*)*(int*)((byte*)a + 12);
            boost.unordered_detail.oz.bucket* _Ptr = (boost.unordered_detail.oz.bucket*)(*(int*)((byte*)a + 8) * 4 + (int)num2);
            while (ptr3 != _Ptr)
            {
                boost.unordered_detail.oz.bucket* ptr1 = (boost.unordered_detail.oz.bucket*)*(int*)ptr3;
                *(int*)ptr3 = 0;
                while (ptr1 != null)
                {
                    boost.unordered_detail.oz.bucket* ptr4 = ptr1;
                    ptr1 = (boost.unordered_detail.oz.bucket*)*(int*)ptr1;
                    delete((void*)((byte*)ptr4 - 4));
                }
                ptr3 = (boost.unordered_detail.oz.bucket*)((byte*)ptr3 + 4);
            }
            delete((void*)*(int*)((byte*)a + 4));
        }
    }

    /// <summary>
    /// Chain search where the key is the node's first word, 4 bytes before its link; returns the
    /// matching link or null.
    /// </summary>
    internal static unsafe boost.unordered_detail.oz.bucket* FindInOzBucket(boost.unordered_detail.pa* a, boost.unordered_detail.oz.bucket* bucket, carve.mesh.MeshFace** k)
    {
        boost.unordered_detail.oz.bucket* result = (boost.unordered_detail.oz.bucket*)*(int*)bucket;
        if (result != null)
        {
            uint num = (uint)*(int*)k;
            do
            {
                boost.unordered_detail.oz.bucket* ptr2;
                if (result != null)
                {
                    ptr2 = (boost.unordered_detail.oz.bucket*)((byte*)result - 4);
                }
                else
                {
                    ptr2 = null;
                }
                if ((int)num == *(int*)ptr2)
                {
                    break;
                }
                result = (boost.unordered_detail.oz.bucket*)*(int*)result;
            }
            while (result != null);
        }
        return result;
    }

    /// <summary>
    /// Predecessor search like FindPreviousInYeBucket with the key 4 bytes before each link; on no
    /// match it returns the last link or, for an empty bucket, the bucket.
    /// </summary>
    internal static unsafe boost.unordered_detail.oz.bucket** FindPreviousInOzBucket(boost.unordered_detail.pa* a, boost.unordered_detail.oz.bucket* bucket, carve.mesh.MeshFace** k)
    {
        boost.unordered_detail.oz.bucket** result = (boost.unordered_detail.oz.bucket**)bucket;
        uint ptr = (uint)*(int*)bucket;
        if (ptr != 0u)
        {
            uint key = (uint)*(int*)k;
            do
            {
                boost.unordered_detail.oz.bucket* node = (boost.unordered_detail.oz.bucket*)ptr;
                boost.unordered_detail.oz.bucket* ptr1;
                if (node != null)
                {
                    ptr1 = (boost.unordered_detail.oz.bucket*)((byte*)node - 4);
                }
                else
                {
                    ptr1 = null;
                }
                if ((int)key == *(int*)ptr1)
                {
                    break;
                }
                result = (boost.unordered_detail.oz.bucket**)ptr;
                ptr = (uint)*(int*)result;
            }
            while (ptr != 0u);
        }
        return result;
    }

    /// <summary>
    /// cco((std.pi*)a, _Val) is evaluated first and its result is passed to byy together with
    /// _Addleft and _Wherenode. byy writes its result into value, which is returned.
    /// </summary>
    internal static unsafe std.kc* InsertValue(std.mt* a, std.kc* value, [MarshalAs(UnmanagedType.U1)] bool _Addleft, std.ph._Node* _Wherenode, carve.mesh.MeshFace** _Val)
    {
        byy(a, value, _Addleft, _Wherenode, cco((std.pi*)a, _Val));
        return value;
    }

    /// <summary>
    /// Frees the block whose address is held at offset 4 only when that word is nonzero.
    /// </summary>
    internal static unsafe void ReleaseYoNodeBuffer(boost.unordered_detail.yo.node_constructor* a)
    {
        uint value = (uint)*(int*)((byte*)a + 4);
        if (value != 0u)
        {
            delete((void*)value);
        }
    }

    /// <summary>
    /// When the block at offset 4 exists, bpp first runs on the member at byte 4 of that block, but
    /// only if the byte at offset 9 of a is nonzero. The block is freed in either case.
    /// </summary>
    internal static unsafe void ReleaseSsNodeBuffer(boost.unordered_detail.ss.node_constructor* a)
    {
        uint value = (uint)*(int*)((byte*)a + 4);
        if (value != 0u)
        {
            if (*((byte*)a + 9) != 0)
            {
                std.tg* node = (std.tg*)value;
                bpp((std.mg*)((byte*)node + 4));
            }
            delete((void*)*(int*)((byte*)a + 4));
        }
    }

    /// <summary>
    /// The word at offset 4 of a is a za node; the result is the address of that node's offset-4
    /// link.
    /// </summary>
    internal static unsafe std.za._Node** GetSecondLink(std.xs* a)
    {
        return (std.za._Node**)(*(int*)((byte*)a + 4) + 4);
    }

    /// <summary>
    /// za nodes carry byte fields at offsets 32 and 33, the latter returned by IsNilOf, after the
    /// value that starts at byte 12.
    /// </summary>
    internal static unsafe sbyte* BalanceFlagOf(std.za._Node* _Pnode)
    {
        return (sbyte*)((byte*)_Pnode + 32);
    }

    internal static unsafe sbyte* IsNilOf(std.za._Node* _Pnode)
    {
        return (sbyte*)((byte*)_Pnode + 33);
    }

    /// <summary>
    /// The link at offset 0 of a za node has the node's own address.
    /// </summary>
    internal static unsafe std.za._Node** NodeAsLinks(std.za._Node* _Pnode)
    {
        return (std.za._Node**)_Pnode;
    }

    internal static unsafe std.za._Node** RightLinkOf(std.za._Node* _Pnode)
    {
        return (std.za._Node**)((byte*)_Pnode + 4);
    }

    internal static unsafe std.za._Node** ParentLinkOf(std.za._Node* _Pnode)
    {
        return (std.za._Node**)((byte*)_Pnode + 8);
    }

    /// <summary>
    /// Same pattern for xu: the node held at offset 4 of a, and the address of its offset-4 link.
    /// </summary>
    internal static unsafe std.zb._Node** GetSecondLinkXu(std.xu* a)
    {
        return (std.zb._Node**)(*(int*)((byte*)a + 4) + 4);
    }

    /// <summary>
    /// zb nodes carry byte fields at offsets 24 and 25; FlagZbAt24 returns the first.
    /// </summary>
    internal static unsafe sbyte* BalanceFlagZb(std.zb._Node* _Pnode)
    {
        return (sbyte*)((byte*)_Pnode + 25);
    }

    internal static unsafe std.zb._Node** ParentLinkZb(std.zb._Node* _Pnode)
    {
        return (std.zb._Node**)((byte*)_Pnode + 8);
    }

    internal static unsafe void DeallocateZbNode(std.zm* a, std.zb._Node* _Ptr, uint __unnamed001)
    {
        delete((void*)_Ptr);
    }

    internal static unsafe sbyte* FlagZf(std.zf._Node* _Pnode)
    {
        return (sbyte*)((byte*)_Pnode + 16);
    }

    /// <summary>
    /// The address of the offset-8 link of the node held at offset 4 of a.
    /// </summary>
    internal static unsafe std.za._Node** GetThirdLink(std.xs* a)
    {
        return (std.za._Node**)(*(int*)((byte*)a + 4) + 8);
    }

    internal static unsafe sbyte* FlagZbAt24(std.zb._Node* _Pnode)
    {
        return (sbyte*)((byte*)_Pnode + 24);
    }

    internal static unsafe std.zb._Node** RightLinkZb(std.zb._Node* _Pnode)
    {
        return (std.zb._Node**)((byte*)_Pnode + 4);
    }

    /// <summary>
    /// Calls cxs on the same address viewed as zd and returns a for chaining.
    /// </summary>
    internal static unsafe std.wv* ResetWv(std.wv* a)
    {
        cxs((std.zd*)a);
        return a;
    }

    /// <summary>
    /// Frees the subtree under _Rootnode. It recurses into the child at offset 8 and loops down the
    /// child at offset 0, so recursion depth grows only along offset-8 steps. The walk stops at a
    /// node whose byte 17 is nonzero, and that node is not freed.
    /// </summary>
    internal static unsafe void DestroyTree(std.xy* a, std.zf._Node* _Rootnode)
    {
        std.zf._Node* _Ptr = _Rootnode;
        while (*(sbyte*)((byte*)_Ptr + 17) == 0)
        {
            // The offset-8 subtree is freed first, while the current node is still readable.
            DestroyTree(a, (std.zf._Node*)*(int*)((byte*)_Ptr + 8));
            // The offset-0 link is read before the node is deleted, because it cannot be read
            // afterwards.
            _Ptr = (std.zf._Node*)*(int*)_Ptr;
            delete((void*)_Rootnode);
            _Rootnode = _Ptr;
        }
    }

    /// <summary>
    /// The address of the offset-4 link of the zf node held at offset 4 of a.
    /// </summary>
    internal static unsafe std.zf._Node** GetSecondLinkXy(std.xy* a)
    {
        return (std.zf._Node**)(*(int*)((byte*)a + 4) + 4);
    }

    /// <summary>
    /// Frees the block at offset 4 only when that word is nonzero, leaving the word itself
    /// unchanged.
    /// </summary>
    internal static unsafe void ReleaseZnBuffer(boost.unordered_detail.zn* a)
    {
        uint value = (uint)*(int*)((byte*)a + 4);
        if (value != 0u)
        {
            delete((void*)value);
        }
    }
}
