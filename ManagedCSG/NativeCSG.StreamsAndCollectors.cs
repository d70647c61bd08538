/*
 * Low-level helpers for a CSG program that work on raw memory through fixed byte offsets. They
 * cover a byte reader and a reset for a stream buffer, string move-assignment and range checks,
 * and appends and releases for int, face-pointer and mesh-pointer vectors. They also cover bucket
 * lookup, rehash sizing and teardown for a hash table keyed by pointer pairs, and the collectors
 * that decide which classified faces reach the output of each boolean operation. The vectors here
 * share one layout of three 32-bit words: first element, one past the last element, and end of
 * capacity. Every Release/Reset method leaves all three words zero, so a second call frees
 * nothing. Table lookups hash a KeyPair built by MakeKeyPair, choose a bucket, then walk its chain
 * with FindInBucketChain.
 */
using System;
using System.Runtime.InteropServices;

internal unsafe partial class NativeCSG
{
    /// <summary>
    /// Returns the byte at the ecp pointer as a value from 0 to 255, or -1 when no byte can be
    /// read. The cast to byte keeps real data from ever equalling -1.
    /// </summary>
    internal static int ReadNextByte(InputStreamBuffer* stream)
    {
        // A null pointer from ecp gives -1 at once, before any other pointer or flag is looked at.
        if (ecp((StreamBufferHandle*)stream) == null)
        {
            return -1;
        }
        // Fast path: while the ecp pointer is below the ecs pointer, the byte is read in place
        // without touching the flag word at +64 or the word at +60.
        if ((nuint)ecp((StreamBufferHandle*)stream) < (nuint)ecs((StreamBufferHandle*)stream))
        {
            return (byte)*ecp((StreamBufferHandle*)stream);
        }
        // The word at +60 is used only when bit 4 of the flag word at +64 is clear and ecr gives a
        // non-null pointer.
        if ((*(int*)((IntPtr)stream + 64) & 4) == 0 && ecr((StreamBufferHandle*)stream) != null)
        {
            // Goes on only when either the ecr pointer or the stored word at +60 is greater than
            // the ecp pointer.
            if ((nuint)ecr((StreamBufferHandle*)stream) > (nuint)ecp((StreamBufferHandle*)stream) || (uint)(*(int*)((IntPtr)stream + 60)) > (nuint)ecp((StreamBufferHandle*)stream))
            {
                // The word at +60 is raised to the ecr pointer when it is lower, so here it can
                // only move upward.
                if ((uint)(*(int*)((IntPtr)stream + 60)) < (nuint)ecr((StreamBufferHandle*)stream))
                {
                    *(int*)((IntPtr)stream + 60) = (int)ecr((StreamBufferHandle*)stream);
                }
                // ecu receives the eco pointer, the unchanged ecp pointer and the word at +60 as
                // its third pointer; the byte at ecp is then returned.
                ecu((StreamBufferHandle*)stream, eco((StreamBufferHandle*)stream), ecp((StreamBufferHandle*)stream), (sbyte*)*(int*)((IntPtr)stream + 60));
                return (byte)*ecp((StreamBufferHandle*)stream);
            }
        }

        // Reached when the ecs check fails and neither extension condition holds.
        return -1;
    }

    /// <summary>
    /// Moves _Right's characters into str and leaves _Right as an empty inline string, returning
    /// str. The capacity word at +20 decides where characters live: 16 or more means the first word
    /// points to heap storage, below 16 means they sit inline in the first 16 bytes. The length is
    /// at +16. Self-assignment changes nothing.
    /// </summary>
    internal static StringStorage* MoveAssignString(StringStorage* str, StringStorage* _Right)
    {
        if (str != _Right)
        {
            // A heap buffer held by str is freed first; str is then reset to the empty inline
            // state of capacity 15, length 0 and a leading zero byte.
            if (16u <= (uint)(*(int*)((IntPtr)str + 20)))
            {
                delete((void*)*(int*)str);
            }
            *(int*)((IntPtr)str + 20) = 0xf;
            *(int*)((IntPtr)str + 16) = 0;
            *(sbyte*)str = 0;
            // For an inline source, length plus one bytes are copied so the terminating zero comes
            // along; e.g. length 5 copies 6 bytes. A heap source has its pointer taken and its
            // first word zeroed instead.
            if ((uint)((*(int*)((IntPtr)_Right + 20))) < 16)
            {
                memmove((void*)str, (void*)_Right, (uint)(*(int*)((IntPtr)_Right + 16) + 1));
            }
            else
            {
                *(int*)str = *(int*)_Right;
                *(int*)_Right = 0;
            }
            *(int*)((IntPtr)str + 16) = *(int*)((IntPtr)_Right + 16);
            *(int*)((IntPtr)str + 20) = *(int*)((IntPtr)_Right + 20);
            *(int*)((IntPtr)_Right + 20) = 0xf;
            *(int*)((IntPtr)_Right + 16) = 0;
            *(sbyte*)_Right = 0;
        }
        return str;
    }

    internal static void ResetStreamBuffer(InputStreamBuffer* stream)
    {
        if ((*(int*)((IntPtr)stream + 64) & 1) != 0)
        {
            if (ecr((StreamBufferHandle*)stream) != null)
            {
                ecv((StreamBufferHandle*)stream);
            }
            else
            {
                ecs((StreamBufferHandle*)stream);
            }
            eco((StreamBufferHandle*)stream);
            delete((void*)eco((StreamBufferHandle*)stream));
        }
        ecu((StreamBufferHandle*)stream, null, null, null);
        ecx((StreamBufferHandle*)stream, null, null);
        *(int*)((IntPtr)stream + 60) = 0;
        *(int*)((IntPtr)stream + 64) = *(int*)((IntPtr)stream + 64) & -2;
    }

    /// <summary>
    /// True only when _Ptr lies in the half-open range from the character start to start plus
    /// length. The start is the heap pointer in the first word when capacity is 16 or more, else
    /// str itself. A null _Ptr gives false.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool IsPointerInString(StringStorage* str, sbyte* _Ptr)
    {
        if (_Ptr != null)
        {
            sbyte* start, begin;
            uint capacity = (uint)(*(int*)((IntPtr)str + 20));
            if (16u <= capacity)
            {
                begin = (sbyte*)*(int*)str;
            }
            else
            {
                begin = (sbyte*)str;
            }
            if ((nuint)_Ptr >= (nuint)begin)
            {
                if (16u <= capacity)
                {
                    start = (sbyte*)*(int*)str;
                }
                else
                {
                    start = (sbyte*)str;
                }
                // Upper bound is exclusive. E.g. an inline string at 1000 with length 3: 1002
                // gives true, but 1003, the terminator position, gives false.
                if ((nuint)(*(int*)((IntPtr)str + 16) + (nint)start) > (nuint)_Ptr)
                {
                    return true;
                }
            }
        }

        return false;
    }

    /// <summary>
    /// Takes two pointers and does nothing; the construction helpers below call it from their
    /// failure branches.
    /// </summary>
    internal static void delete(void* a, void* b)
    {
    }

    /// <summary>
    /// Elements are 16 bytes, so the byte distance between the word at +4 and the first word is
    /// shifted right by 4; e.g. 48 bytes gives 3.
    /// </summary>
    internal static uint GetElementCount(CrVector* vector)
    {
        return (uint)((*(int*)((IntPtr)vector + 4) - *(int*)vector) >> 4);
    }

    /// <summary>
    /// Returns the address start + _Pos * 16 with no bounds check.
    /// </summary>
    internal static Vec2* GetElementAt(CrVector* vector, uint _Pos)
    {
        return (Vec2*)((int)(_Pos * 16u) + *(int*)vector);
    }

    /// <summary>
    /// Calls edh and frees the storage only when the first word is non-zero, then zeroes all three
    /// words, so calling it on a released vector does nothing.
    /// </summary>
    internal static void ReleaseIntVector(IntVector* vector)
    {
        if (*(int*)vector != 0)
        {
            edh((std._Container_base0*)vector);
            delete((void*)*(int*)vector);
        }
        *(int*)vector = 0;
        *(int*)((IntPtr)vector + 4) = 0;
        *(int*)((IntPtr)vector + 8) = 0;
    }

    /// <summary>
    /// Returns the address start + _Pos * 4 with no bounds check.
    /// </summary>
    internal static int* GetIntSlot(IntVector* vector, uint _Pos)
    {
        return (int*)((int)(_Pos * 4u) + *(int*)vector);
    }

    /// <summary>
    /// Appends *_Val at the slot named by the word at +4, then advances that word by 4 bytes. When
    /// the word at +4 equals the capacity word at +8, arh is asked for room for one more element
    /// first.
    /// </summary>
    internal static void AppendValue(IntVector* vector, int* _Val)
    {
        uint last = (uint)(*(int*)((IntPtr)vector + 4));
        // Checks, before any growth, whether _Val points into this vector's own range from first
        // to one past the last element.
        bool inside = (nuint)_Val < last && (uint)(*(int*)vector) <= (nuint)_Val;
        if (inside)
        {
            // The position is saved as an index (e.g. _Val = first + 8 gives 2), and the source is
            // re-derived from the first word after arh runs. The value is therefore read from
            // whatever storage the vector holds after arh returns, not from the old address.
            nint index = (nint)_Val - *(int*)vector >> 2;
            if ((int)last == *(int*)((IntPtr)vector + 8))
            {
                arh(vector, 1U);
            }
            int* source = (int*)(index * 4 + *(int*)vector);
            int* target = (int*)*(int*)((IntPtr)vector + 4);
            bool constructed = false;
            try
            {
                if (target != null)
                {
                    *target = *source;
                }
                constructed = true;
            }
            finally
            {
                // constructed is set right after the write, so this branch runs only if the write
                // throws.
                if (!constructed)
                {
                    delete((void*)target, (void*)target);
                }
            }
            *(int*)((IntPtr)vector + 4) = *(int*)((IntPtr)vector + 4) + 4;
        }
        else
        {
            // When _Val lies outside the vector, it is read directly after any arh call.
            if ((int)last == *(int*)((IntPtr)vector + 8))
            {
                arh(vector, 1U);
            }
            void* slot = (void*)*(int*)((IntPtr)vector + 4);
            int* target = (int*)slot;
            bool constructed = false;
            try
            {
                if (slot != null)
                {
                    *(int*)slot = *_Val;
                }
                constructed = true;
            }
            finally
            {
                if (!constructed)
                {
                    delete((void*)target, slot);
                }
            }
            *(int*)((IntPtr)vector + 4) = *(int*)((IntPtr)vector + 4) + 4;
        }
    }

    /// <summary>
    /// Elements are 4-byte pointers, so the byte distance is shifted right by 2; e.g. 20 bytes
    /// gives 5.
    /// </summary>
    internal static uint GetPointerCount(MeshVector* vector)
    {
        return (uint)((*(int*)((IntPtr)vector + 4) - *(int*)vector) >> 2);
    }

    /// <summary>
    /// Same release pattern as ReleaseIntVector, applied to a MeshVector.
    /// </summary>
    internal static void ReleasePointerVector(MeshVector* vector)
    {
        if (*(int*)vector != 0)
        {
            edh((std._Container_base0*)vector);
            delete((void*)*(int*)vector);
        }
        *(int*)vector = 0;
        *(int*)((IntPtr)vector + 4) = 0;
        *(int*)((IntPtr)vector + 8) = 0;
    }

    /// <summary>
    /// Frees vector's own storage as ReleaseIntVector does, calls edi with both vectors, then takes
    /// _Right's three words and zeroes them in _Right. Afterwards only vector refers to the buffer.
    /// Self-assignment does nothing.
    /// </summary>
    internal static void MoveAssignIntVector(IntVector* vector, IntVector* _Right)
    {
        if (vector != _Right)
        {
            if (*(int*)vector != 0)
            {
                edh((std._Container_base0*)vector);
                delete((void*)*(int*)vector);
            }
            *(int*)vector = 0;
            *(int*)((IntPtr)vector + 4) = 0;
            *(int*)((IntPtr)vector + 8) = 0;
            // edi runs after vector has been emptied and before any of _Right's words are copied.
            edi((std._Container_base0*)vector, (std._Container_base0*)_Right);
            *(int*)vector = *(int*)_Right;
            *(int*)((IntPtr)vector + 4) = *(int*)((IntPtr)_Right + 4);
            *(int*)((IntPtr)vector + 8) = *(int*)((IntPtr)_Right + 8);
            *(int*)_Right = 0;
            *(int*)((IntPtr)_Right + 4) = 0;
            *(int*)((IntPtr)_Right + 8) = 0;
        }
    }

    /// <summary>
    /// Body matches ReleaseIntVector: only non-zero storage is freed, and all three words end as
    /// zero.
    /// </summary>
    internal static void ResetIntVector(IntVector* vector)
    {
        if (*(int*)vector != 0)
        {
            edh((std._Container_base0*)vector);
            delete((void*)*(int*)vector);
        }
        *(int*)vector = 0;
        *(int*)((IntPtr)vector + 4) = 0;
        *(int*)((IntPtr)vector + 8) = 0;
    }

    /// <summary>
    /// count is not used; the block is freed by its address alone.
    /// </summary>
    internal static void DeallocateInt(IntAllocator* allocator, int* _Ptr, uint count)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// count is ignored here too; only the address goes to delete.
    /// </summary>
    internal static void DeallocateEdgePointer(EdgePointerAllocator* allocator, MeshFace** _Ptr, uint count)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// Same append logic as AppendValue, including the index-based re-read when _Val points inside
    /// the vector.
    /// </summary>
    internal static void PushValue(IntVector* vector, int* _Val)
    {
        uint last = (uint)(*(int*)((IntPtr)vector + 4));
        bool inside = (nuint)_Val < last && (uint)(*(int*)vector) <= (nuint)_Val;
        if (inside)
        {
            nint index = (nint)_Val - *(int*)vector >> 2;
            if ((int)last == *(int*)((IntPtr)vector + 8))
            {
                arh(vector, 1U);
            }
            int* source = (int*)(index * 4 + *(int*)vector);
            int* target = (int*)*(int*)((IntPtr)vector + 4);
            bool constructed = false;
            try
            {
                if (target != null)
                {
                    *target = *source;
                }
                constructed = true;
            }
            finally
            {
                if (!constructed)
                {
                    delete((void*)target, (void*)target);
                }
            }
            *(int*)((IntPtr)vector + 4) = *(int*)((IntPtr)vector + 4) + 4;
        }
        else
        {
            if ((int)last == *(int*)((IntPtr)vector + 8))
            {
                arh(vector, 1U);
            }
            // Outside case: *_Val is read after any arh call.
            int* target = (int*)*(int*)((IntPtr)vector + 4);
            bool constructed = false;
            try
            {
                if (target != null)
                {
                    *target = *_Val;
                }
                constructed = true;
            }
            finally
            {
                if (!constructed)
                {
                    delete((void*)target, (void*)target);
                }
            }
            *(int*)((IntPtr)vector + 4) = *(int*)((IntPtr)vector + 4) + 4;
        }
    }

    /// <summary>
    /// Compares only the first 32-bit word of each handle.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool IsDifferentHandle(HandleKey* handle, HandleKey* _Right)
    {
        return *(int*)handle != *(int*)_Right;
    }

    /// <summary>
    /// Forwards to ars with the allocator stored at vector + 12 and a default
    /// _Nonscalar_ptr_iterator_tag, returning what ars returns.
    /// </summary>
    internal static MeshFace** CopyPointerRange(MeshVector* vector, PointerIterator _First, PointerIterator _Last, MeshFace** _Ptr)
    {
        std._Nonscalar_ptr_iterator_tag tag = default(std._Nonscalar_ptr_iterator_tag);
        return ars(_First, _Last, _Ptr, (EdgePointerAllocator*)((IntPtr)vector + 12), tag);
    }

    /// <summary>
    /// Copies the ints from _First up to _Last to _Ptr with memmove, which allows the ranges to
    /// overlap. Returns _Ptr advanced past the copied data; e.g. 3 ints move 12 bytes and the
    /// result is _Ptr + 3.
    /// </summary>
    internal static int* CopyIntRange(IntVector* vector, int* _First, int* _Last, int* _Ptr)
    {
        // The byte count is rebuilt as element count times 4, so any bytes short of a whole int
        // between the two pointers are not copied.
        uint byteCount = (uint)(int)(((nint)_Last - (nint)_First >> 2) * 4);
        return (int*)((nint)memmove((void*)_Ptr, (void*)_First, byteCount) + (int)byteCount);
    }

    /// <summary>
    /// Copies *_Src into *_Pdest only when _Pdest is non-null; the allocator argument is not read.
    /// </summary>
    internal static void ConstructInt(IntAllocator* _Alval, int* _Pdest, int* _Src)
    {
        int* target = _Pdest;
        bool constructed = false;
        try
        {
            if (_Pdest != null)
            {
                *_Pdest = *_Src;
            }
            constructed = true;
        }
        finally
        {
            if (!constructed)
            {
                delete((void*)target, (void*)_Pdest);
            }
        }
    }

    /// <summary>
    /// Same write as ConstructInt; the finally branch runs only if the write throws.
    /// </summary>
    internal static void CopyConstructInt(IntAllocator* _Alval, int* _Pdest, int* _Src)
    {
        void* slot = (void*)_Pdest;
        int* target = _Pdest;
        bool constructed = false;
        try
        {
            if (_Pdest != null)
            {
                *_Pdest = *_Src;
            }
            constructed = true;
        }
        finally
        {
            if (!constructed)
            {
                delete((void*)target, slot);
            }
        }
    }

    /// <summary>
    /// Iterators are equal exactly when their first 32-bit words match.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool IsDifferentIterator(PointerIterator* iterator, PointerIterator* _Right)
    {
        return *(int*)iterator != *(int*)_Right;
    }

    /// <summary>
    /// Copies one 32-bit face pointer from _Src to _Pdest when _Pdest is non-null.
    /// </summary>
    internal static void ConstructEdgePointer(EdgePointerAllocator* _Alval, MeshFace** _Pdest, MeshFace** _Src)
    {
        void* slot = (void*)_Pdest;
        MeshFace** target = _Pdest;
        bool constructed = false;
        try
        {
            if (_Pdest != null)
            {
                *(int*)_Pdest = *(int*)_Src;
            }
            constructed = true;
        }
        finally
        {
            if (!constructed)
            {
                delete((void*)target, slot);
            }
        }
    }

    /// <summary>
    /// Returns the address start + _Pos * 4 with no bounds check.
    /// </summary>
    internal static MeshFace** GetPointerSlot(MeshVector* vector, uint _Pos)
    {
        return (MeshFace**)((int)(_Pos * 4u) + *(int*)vector);
    }

    /// <summary>
    /// Compares only the first 32-bit word of each cursor.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool IsDifferentCursor(CursorIterator* cursor, CursorIterator* _Right)
    {
        return *(int*)cursor != *(int*)_Right;
    }

    /// <summary>
    /// Hashes key's two pointers, maps the hash to a bucket and writes a pair of (bucket, node)
    /// into result, which is also the return value. On a miss it writes the table's end position
    /// instead.
    /// </summary>
    internal static HashTableBase3.iterator_base* FindBucketIterator(HashTableData* table, HashTableBase3.iterator_base* result, KeyPair* key)
    {
        int first = *(int*)key;
        // First stage: the first word plus itself shifted right by 3, plus a fixed constant.
        uint seed = (uint)(first + (int)((uint)first >> 3) - 1640531527);
        uint second = (uint)(*(int*)((IntPtr)key + 4));
        // The second word is mixed the same way together with seed * 64 and seed >> 2, then XORed
        // with seed. The remainder by the bucket count at +24 selects a 4-byte slot in the array
        // at +20.
        HashTableBase3.bucket* bucket = (HashTableBase3.bucket*)((int)((seed * 64u + second + (second >> 3) + (seed >> 2) - 1640531527u ^ seed) % (uint)(*(int*)((IntPtr)table + 24)) * 4u) + *(int*)((IntPtr)table + 20));
        HashTableBase3.bucket* found = FindInBucketChain(table, bucket, key);
        if (found != null)
        {
            *(int*)result = (int)bucket;
            *(int*)((IntPtr)result + 4) = (int)found;
            return result;
        }

        // The end position is the slot just past the last bucket (array at +20 plus count at +24
        // times 4), paired with the word stored there.
        HashTableBase3.bucket* end = (HashTableBase3.bucket*)(*(int*)((IntPtr)table + 16 + 8) * 4 + *(int*)((IntPtr)table + 16 + 4));
        *(int*)result = (int)end;
        *(int*)((IntPtr)result + 4) = *(int*)end;
        return result;
    }

    internal static void DeallocateNode(NodeAllocator2* allocator, NodeList._Node* _Ptr, uint count)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// Returns true when n has reached the threshold at +12, and in that case calls aso with a new
    /// bucket count; otherwise the table is left unchanged.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool ShouldRehash(HashTableData* table, uint n)
    {
        bool needed = n >= (uint)(*(int*)((IntPtr)table + 12));
        if (needed)
        {
            uint grown = (uint)(*(int*)((IntPtr)table + 32));
            // The size word at +32 grows by half, and the larger of that and n is divided by the
            // float at +8 and floored. E.g. size 10, n 12 and divisor 1.0: 15 beats 12,
            // floor(15/1.0) is 15, so aso receives 16.
            grown = (grown >> 1) + grown;
            uint wanted;
            if (grown > n)
            {
                wanted = grown;
            }
            else
            {
                wanted = n;
            }

            double buckets = System.Math.Floor((double)wanted / (double)(*(float*)((IntPtr)table + 8)));
            uint bucketCount;
            // Quotients at or above uint.MaxValue are clamped before the conversion to uint.
            if (buckets >= 4294967295.0)
            {
                bucketCount = uint.MaxValue;
            }
            else
            {
                bucketCount = (uint)buckets;
            }

            aso(table, bucketCount + 1u);
        }

        return needed;
    }

    /// <summary>
    /// Walks the singly linked chain that starts at the word in bucket; each link's first word
    /// points to the next link. Returns the matching link, or null when the chain ends without a
    /// match.
    /// </summary>
    internal static HashTableBase3.bucket* FindInBucketChain(HashTableData* table, HashTableBase3.bucket* bucket, KeyPair* key)
    {
        HashTableBase3.bucket* node = (HashTableBase3.bucket*)*(int*)bucket;
        if (node != null)
        {
            uint first = (uint)(*(int*)key);
            do
            {
                HashTableBase3.bucket* entry;
                if (node != null)
                {
                    // An entry begins 20 bytes before its link; its first two words must equal
                    // both words of key for a match.
                    entry = (HashTableBase3.bucket*)((IntPtr)node - 20);
                }
                else
                {
                    entry = null;
                }

                if ((int)first == *(int*)entry && *(int*)((IntPtr)key + 4) == *(int*)((IntPtr)entry + 4))
                {
                    break;
                }

                node = (HashTableBase3.bucket*)*(int*)node;
            }
            while (node != null);
        }

        return node;
    }

    /// <summary>
    /// Frees the block whose address is the handle's first word.
    /// </summary>
    internal static void ReleaseBucketHandle(BucketHandle* handle)
    {
        delete((void*)*(int*)handle);
    }

    /// <summary>
    /// Frees the node at +4 only when that word is non-zero. When the byte at +9 is also set, asd
    /// is called on the node's part at +8 first.
    /// </summary>
    internal static void DestroyNodeConstructor(HashTableBase3.node_constructor* constructor)
    {
        uint node = (uint)(*(int*)((IntPtr)constructor + 4));
        if (node != 0u)
        {
            if (*(byte*)((IntPtr)constructor + 9) != 0)
            {
                NodeBase* value = (NodeBase*)node;
                asd((NodeAllocatorBase*)((IntPtr)value + 8));
            }

            delete((void*)*(int*)((IntPtr)constructor + 4));
        }
    }

    /// <summary>
    /// Forwards to DestroyTable with no other work.
    /// </summary>
    internal static void ClearTable(HashTableBase3* table)
    {
        DestroyTable(table);
    }

    /// <summary>
    /// Does nothing when the word at +4 is zero. Otherwise it walks 4-byte bucket slots from the
    /// pointer at +12 up to the computed end, passes each slot's chain head to asv, and finally
    /// frees the block at +4.
    /// </summary>
    internal static void DestroyTable(HashTableBase3* table)
    {
        uint buckets = (uint)(*(int*)((IntPtr)table + 4));
        if (buckets != 0u)
        {
            HashTableBase3.bucket* current = (HashTableBase3.bucket*)*(int*)((IntPtr)table + 12);
            HashTableBase3.bucket* end = (HashTableBase3.bucket*)(*(int*)((IntPtr)table + 8) * 4 + (int)buckets);
            if (current != end)
            {
                do
                {
                    HashTableBase3.bucket* node = (HashTableBase3.bucket*)*(int*)current;
                    *(int*)current = 0;
                    // The slot was zeroed just before this call, so it no longer refers to the
                    // chain handed to asv.
                    asv(table, node);
                    current = (HashTableBase3.bucket*)((IntPtr)current + 4);
                }
                while (current != end);
            }

            delete((void*)*(int*)((IntPtr)table + 4));
        }
    }

    /// <summary>
    /// Frees the storage at +4 only when it is non-zero.
    /// </summary>
    internal static void ReleaseBucketArray(BucketArray* buckets)
    {
        uint storage = (uint)(*(int*)((IntPtr)buckets + 4));
        if (storage != 0u)
        {
            delete((void*)storage);
        }
    }

    /// <summary>
    /// Swaps two 32-bit values through a temporary.
    /// </summary>
    internal static void SwapValues(uint* _Left, uint* _Right)
    {
        uint a = (uint)((*(int*)_Left));
        *(int*)_Left = *(int*)_Right;
        *(int*)_Right = (int)a;
    }

    /// <summary>
    /// Stores _Val1 then _Val2 as the key; order matters because FindInBucketChain compares the two
    /// words position by position.
    /// </summary>
    internal static KeyPair* MakeKeyPair(KeyPair* pair, MeshFace** _Val1, MeshFace** _Val2)
    {
        *(int*)pair = *(int*)_Val1;
        *(int*)((IntPtr)pair + 4) = *(int*)_Val2;
        return pair;
    }

    /// <summary>
    /// Copies one FaceLoop pointer into _Pdest when _Pdest is non-null.
    /// </summary>
    internal static void CopyFaceLoopPointer(FaceLoopAllocator* _Alval, carve.csg.FaceLoop** _Pdest, carve.csg.FaceLoop** _Src)
    {
        void* slot = (void*)_Pdest;
        carve.csg.FaceLoop** target = _Pdest;
        bool constructed = false;
        try
        {
            if (_Pdest != null)
            {
                *(int*)_Pdest = *(int*)_Src;
            }
            constructed = true;
        }
        finally
        {
            if (!constructed)
            {
                delete((void*)target, slot);
            }
        }
    }

    /// <summary>
    /// Records count at +12, gets storage from ate and stores its start at +4. It then fills every
    /// 4-byte slot with the prototype's first word, using +8 as the fill cursor; afterwards +8
    /// equals the end. A count of zero writes nothing and leaves the cursor at the start.
    /// </summary>
    internal static void AllocateBuckets(BucketArray* buckets, HashTableBase3.bucket* prototype, uint count)
    {
        *(int*)((IntPtr)buckets + 12) = (int)count;
        HashTableBase3.bucket* begin = ate(count, null);
        *(int*)((IntPtr)buckets + 4) = (int)begin;
        HashTableBase3.bucket* end = (HashTableBase3.bucket*)(*(int*)((IntPtr)buckets + 12) * 4 + (nint)begin);
        *(int*)((IntPtr)buckets + 8) = (int)begin;
        if (begin != end)
        {
            do
            {
                void* slot = (void*)*(int*)((IntPtr)buckets + 8);
                HashTableBase3.bucket* target = (HashTableBase3.bucket*)slot;
                bool constructed = false;
                try
                {
                    if (slot != null)
                    {
                        *(int*)slot = *(int*)prototype;
                    }
                    constructed = true;
                }
                finally
                {
                    if (!constructed)
                    {
                        delete((void*)target, slot);
                    }
                }
                *(int*)((IntPtr)buckets + 8) = *(int*)((IntPtr)buckets + 8) + 4;
            }
            while ((nint)(nuint)(uint)(*(int*)((IntPtr)buckets + 8)) != (nint)end);
        }
    }

    /// <summary>
    /// Binary search over ascending unsigned values from _First to _Last for the first element not
    /// less than *_Val; returns _Last when all are smaller. distanceTag is not read. E.g. [1,3,5,7]
    /// with 5: count 4, middle 5 is not less, so count becomes 2. Then middle 3 is less, first
    /// moves to index 2 and count becomes 0, so index 2 is returned.
    /// </summary>
    internal static uint* FindLowerBound(uint* _First, uint* _Last, uint* _Val, int* distanceTag)
    {
        int count = (int)((nint)_Last - (nint)_First >> 2);
        if (0 < count)
        {
            uint value = (uint)(*(int*)_Val);
            do
            {
                int half = count / 2;
                uint* middle = (uint*)(half * 4 + (nint)_First);
                if ((uint)(*(int*)middle) < value)
                {
                    _First = (uint*)((nint)middle + 4);
                    // Drops the middle element and everything before it, so the remaining count
                    // shrinks by half plus one.
                    count = -1 - half + count;
                }
                else
                {
                    count = half;
                }
            }
            while (0 < count);
        }

        return _First;
    }

    /// <summary>
    /// Empty body.
    /// </summary>
    internal static void DoNothing(std._Bool_struct* value)
    {
    }

    /// <summary>
    /// Same release pattern as ReleaseIntVector, applied to the disjoint-set storage.
    /// </summary>
    internal static void ReleaseDisjointSet(carve.djset.djset* set)
    {
        if (*(int*)set != 0)
        {
            edh((std._Container_base0*)set);
            delete((void*)*(int*)set);
        }
        *(int*)set = 0;
        *(int*)((IntPtr)set + 4) = 0;
        *(int*)((IntPtr)set + 8) = 0;
    }

    /// <summary>
    /// Keeps every face: all arguments go to atn unchanged.
    /// </summary>
    internal static void CollectAll(carve.csg.q.AllCollector* collector, Face* orig_face, MeshVector* vertices, Vector3 normal, [MarshalAs(UnmanagedType.U1)] bool poly_a, carve.csg.FaceClass face_class, carve.csg.CSG.Hooks* hooks)
    {
        atn((carve.csg.q.BaseCollector*)collector, orig_face, vertices, normal, poly_a, face_class, hooks);
    }

    /// <summary>
    /// Keeps FACE_OUT faces from either input, plus FACE_ON_ORIENT_OUT faces only when poly_a is
    /// true, so such faces come from A alone.
    /// </summary>
    internal static void CollectUnion(carve.csg.q.UnionCollector* collector, Face* orig_face, MeshVector* vertices, Vector3 normal, [MarshalAs(UnmanagedType.U1)] bool poly_a, carve.csg.FaceClass face_class, carve.csg.CSG.Hooks* hooks)
    {
        if (face_class == carve.csg.FaceClass.FACE_OUT || (poly_a && face_class == carve.csg.FaceClass.FACE_ON_ORIENT_OUT))
        {
            atn((carve.csg.q.BaseCollector*)collector, orig_face, vertices, normal, poly_a, face_class, hooks);
        }
    }

    /// <summary>
    /// Keeps FACE_IN faces from either input, plus FACE_ON_ORIENT_OUT faces only from A.
    /// </summary>
    internal static void CollectIntersection(carve.csg.q.IntersectionCollector* collector, Face* orig_face, MeshVector* vertices, Vector3 normal, [MarshalAs(UnmanagedType.U1)] bool poly_a, carve.csg.FaceClass face_class, carve.csg.CSG.Hooks* hooks)
    {
        if (face_class == carve.csg.FaceClass.FACE_IN || (poly_a && face_class == carve.csg.FaceClass.FACE_ON_ORIENT_OUT))
        {
            atn((carve.csg.q.BaseCollector*)collector, orig_face, vertices, normal, poly_a, face_class, hooks);
        }
    }

    /// <summary>
    /// FACE_OUT faces go to atn and FACE_IN faces go to ato, from both inputs; every other class,
    /// including the ON classes, is dropped.
    /// </summary>
    internal static void CollectSymmetricDifference(carve.csg.q.SymmetricDifferenceCollector* collector, Face* orig_face, MeshVector* vertices, Vector3 normal, [MarshalAs(UnmanagedType.U1)] bool poly_a, carve.csg.FaceClass face_class, carve.csg.CSG.Hooks* hooks)
    {
        if (face_class == carve.csg.FaceClass.FACE_OUT)
        {
            atn((carve.csg.q.BaseCollector*)collector, orig_face, vertices, normal, poly_a, carve.csg.FaceClass.FACE_OUT, hooks);
        }
        else if (face_class == carve.csg.FaceClass.FACE_IN)
        {
            ato((carve.csg.q.BaseCollector*)collector, orig_face, vertices, normal, poly_a, carve.csg.FaceClass.FACE_IN, hooks);
        }
    }

    /// <summary>
    /// From A it keeps FACE_OUT and FACE_ON_ORIENT_IN through atn; from B it keeps FACE_IN through
    /// ato with poly_a passed as false. A's FACE_IN faces and B's FACE_OUT faces are dropped.
    /// </summary>
    internal static void CollectAMinusB(carve.csg.q.AMinusBCollector* collector, Face* orig_face, MeshVector* vertices, Vector3 normal, [MarshalAs(UnmanagedType.U1)] bool poly_a, carve.csg.FaceClass face_class, carve.csg.CSG.Hooks* hooks)
    {
        if ((face_class == carve.csg.FaceClass.FACE_OUT || face_class == carve.csg.FaceClass.FACE_ON_ORIENT_IN) && poly_a)
        {
            atn((carve.csg.q.BaseCollector*)collector, orig_face, vertices, normal, poly_a, face_class, hooks);
        }
        else if (face_class == carve.csg.FaceClass.FACE_IN && !poly_a)
        {
            ato((carve.csg.q.BaseCollector*)collector, orig_face, vertices, normal, false, carve.csg.FaceClass.FACE_IN, hooks);
        }
    }

    /// <summary>
    /// Mirror of CollectAMinusB: B's FACE_OUT and FACE_ON_ORIENT_IN go to atn, and A's FACE_IN
    /// faces go to ato.
    /// </summary>
    internal static void CollectBMinusA(carve.csg.q.BMinusACollector* collector, Face* orig_face, MeshVector* vertices, Vector3 normal, [MarshalAs(UnmanagedType.U1)] bool poly_a, carve.csg.FaceClass face_class, carve.csg.CSG.Hooks* hooks)
    {
        if ((face_class == carve.csg.FaceClass.FACE_OUT || face_class == carve.csg.FaceClass.FACE_ON_ORIENT_IN) && !poly_a)
        {
            atn((carve.csg.q.BaseCollector*)collector, orig_face, vertices, normal, false, face_class, hooks);
        }
        else if (face_class == carve.csg.FaceClass.FACE_IN && poly_a)
        {
            ato((carve.csg.q.BaseCollector*)collector, orig_face, vertices, normal, poly_a, carve.csg.FaceClass.FACE_IN, hooks);
        }
    }

    internal static carve.csg.CSG.Collector* CreateCollector(carve.csg.CSG.OP op, MeshPolyhedron* poly_a, MeshPolyhedron* poly_b)
    {
        switch (op)
        {
            case carve.csg.CSG.OP.UNION:
            {
                carve.csg.q.UnionCollector* memory = (carve.csg.q.UnionCollector*)@new(24u);
                carve.csg.q.UnionCollector* collector;
                bool built = false;
                try
                {
                    collector = memory != null ? atw(memory, poly_a, poly_b) : null;
                    built = true;
                }
                finally
                {
                    // built is set only after the constructor returns, so the 24 bytes are freed
                    // only when the constructor throws; each case below uses the same guard.
                    if (!built)
                    {
                        delete((void*)memory);
                    }
                }
                return (carve.csg.CSG.Collector*)collector;
            }
            case carve.csg.CSG.OP.INTERSECTION:
            {
                carve.csg.q.IntersectionCollector* memory = (carve.csg.q.IntersectionCollector*)@new(24u);
                carve.csg.q.IntersectionCollector* collector;
                bool built = false;
                try
                {
                    collector = memory != null ? aua(memory, poly_a, poly_b) : null;
                    built = true;
                }
                finally
                {
                    if (!built)
                    {
                        delete((void*)memory);
                    }
                }
                return (carve.csg.CSG.Collector*)collector;
            }
            case carve.csg.CSG.OP.A_MINUS_B:
            {
                carve.csg.q.AMinusBCollector* memory = (carve.csg.q.AMinusBCollector*)@new(24u);
                carve.csg.q.AMinusBCollector* collector;
                bool built = false;
                try
                {
                    collector = memory != null ? aui(memory, poly_a, poly_b) : null;
                    built = true;
                }
                finally
                {
                    if (!built)
                    {
                        delete((void*)memory);
                    }
                }
                return (carve.csg.CSG.Collector*)collector;
            }
            case carve.csg.CSG.OP.B_MINUS_A:
            {
                carve.csg.q.BMinusACollector* memory = (carve.csg.q.BMinusACollector*)@new(24u);
                carve.csg.q.BMinusACollector* collector;
                bool built = false;
                try
                {
                    collector = memory != null ? aum(memory, poly_a, poly_b) : null;
                    built = true;
                }
                finally
                {
                    if (!built)
                    {
                        delete((void*)memory);
                    }
                }
                return (carve.csg.CSG.Collector*)collector;
            }
            case carve.csg.CSG.OP.SYMMETRIC_DIFFERENCE:
            {
                carve.csg.q.SymmetricDifferenceCollector* memory = (carve.csg.q.SymmetricDifferenceCollector*)@new(24u);
                carve.csg.q.SymmetricDifferenceCollector* collector;
                bool built = false;
                try
                {
                    collector = memory != null ? aue(memory, poly_a, poly_b) : null;
                    built = true;
                }
                finally
                {
                    if (!built)
                    {
                        delete((void*)memory);
                    }
                }
                return (carve.csg.CSG.Collector*)collector;
            }
            case carve.csg.CSG.OP.ALL:
            {
                carve.csg.q.AllCollector* memory = (carve.csg.q.AllCollector*)@new(24u);
                carve.csg.q.AllCollector* collector;
                bool built = false;
                try
                {
                    collector = memory != null ? ats(memory, poly_a, poly_b) : null;
                    built = true;
                }
                finally
                {
                    if (!built)
                    {
                        delete((void*)memory);
                    }
                }
                return (carve.csg.CSG.Collector*)collector;
            }
        }

        // Reached for any op value outside the six handled cases.
        return null;
    }

    /// <summary>
    /// Writes 0.0 to the three doubles at offsets 0, 8 and 16 and returns the same pointer.
    /// </summary>
    internal static Vector3* ZeroVector3(Vector3* vector)
    {
        *(double*)vector = 0;
        *(double*)((IntPtr)vector + 8) = 0;
        *(double*)((IntPtr)vector + 16) = 0;
        return vector;
    }

    /// <summary>
    /// Same release pattern as ReleaseIntVector, applied to a face list.
    /// </summary>
    internal static void ReleaseFaceList(AllocatorTag* list)
    {
        if (*(int*)list != 0)
        {
            edh((std._Container_base0*)list);
            delete((void*)*(int*)list);
        }
        *(int*)list = 0;
        *(int*)((IntPtr)list + 4) = 0;
        *(int*)((IntPtr)list + 8) = 0;
    }

    /// <summary>
    /// Returns the item's word at +4 as a face pointer.
    /// </summary>
    internal static MeshFace* GetFirstEdge(MeshItem* item)
    {
        return (MeshFace*)*(int*)((IntPtr)item + 4);
    }

    /// <summary>
    /// Same append logic as AppendValue for face pointers, growing through avi instead of arh.
    /// </summary>
    internal static void AppendFacePointer(VectorSlot* vector, Face** _Val)
    {
        uint last = (uint)(*(int*)((IntPtr)vector + 4));
        bool inside = (nuint)_Val < last && (uint)(*(int*)vector) <= (nuint)_Val;
        if (inside)
        {
            nint index = (nint)_Val - *(int*)vector >> 2;
            if ((int)last == *(int*)((IntPtr)vector + 8))
            {
                avi(vector, 1U);
            }
            Face** source = (Face**)(index * 4 + *(int*)vector);
            Face** target = (Face**)*(int*)((IntPtr)vector + 4);
            bool constructed = false;
            try
            {
                if (target != null)
                {
                    *(int*)target = *(int*)source;
                }
                constructed = true;
            }
            finally
            {
                if (!constructed)
                {
                    delete((void*)target, (void*)target);
                }
            }
            *(int*)((IntPtr)vector + 4) = *(int*)((IntPtr)vector + 4) + 4;
        }
        else
        {
            if ((int)last == *(int*)((IntPtr)vector + 8))
            {
                avi(vector, 1U);
            }
            Face** target = (Face**)*(int*)((IntPtr)vector + 4);
            bool constructed = false;
            try
            {
                if (target != null)
                {
                    *(int*)target = *(int*)_Val;
                }
                constructed = true;
            }
            finally
            {
                if (!constructed)
                {
                    delete((void*)target, (void*)target);
                }
            }
            *(int*)((IntPtr)vector + 4) = *(int*)((IntPtr)vector + 4) + 4;
        }
    }

    /// <summary>
    /// Same release pattern as ReleaseIntVector for the face-pointer vector.
    /// </summary>
    internal static void ReleaseFacePointerVector(VectorSlot* vector)
    {
        if (*(int*)vector != 0)
        {
            edh((std._Container_base0*)vector);
            delete((void*)*(int*)vector);
        }
        *(int*)vector = 0;
        *(int*)((IntPtr)vector + 4) = 0;
        *(int*)((IntPtr)vector + 8) = 0;
    }

    /// <summary>
    /// Returns the address start + _Pos * 4 with no bounds check.
    /// </summary>
    internal static Face** GetFacePointerSlot(VectorSlot* vector, uint _Pos)
    {
        return (Face**)((int)(_Pos * 4u) + *(int*)vector);
    }

    /// <summary>
    /// Same logic as AppendFacePointer, including the index-based re-read when _Val points inside
    /// the vector.
    /// </summary>
    internal static void PushFacePointer(VectorSlot* vector, Face** _Val)
    {
        uint last = (uint)(*(int*)((IntPtr)vector + 4));
        bool inside = (nuint)_Val < last && (uint)(*(int*)vector) <= (nuint)_Val;
        if (inside)
        {
            nint index = (nint)_Val - *(int*)vector >> 2;
            if ((int)last == *(int*)((IntPtr)vector + 8))
            {
                avi(vector, 1U);
            }
            Face** source = (Face**)(index * 4 + *(int*)vector);
            Face** target = (Face**)*(int*)((IntPtr)vector + 4);
            bool constructed = false;
            try
            {
                if (target != null)
                {
                    *(int*)target = *(int*)source;
                }
                constructed = true;
            }
            finally
            {
                if (!constructed)
                {
                    delete((void*)target, (void*)target);
                }
            }
            *(int*)((IntPtr)vector + 4) = *(int*)((IntPtr)vector + 4) + 4;
        }
        else
        {
            if ((int)last == *(int*)((IntPtr)vector + 8))
            {
                avi(vector, 1U);
            }
            void* slot = (void*)*(int*)((IntPtr)vector + 4);
            Face** target = (Face**)slot;
            bool constructed = false;
            try
            {
                if (slot != null)
                {
                    *(int*)slot = *(int*)_Val;
                }
                constructed = true;
            }
            finally
            {
                if (!constructed)
                {
                    delete((void*)target, slot);
                }
            }
            *(int*)((IntPtr)vector + 4) = *(int*)((IntPtr)vector + 4) + 4;
        }
    }

    /// <summary>
    /// count is ignored; the block is freed by address.
    /// </summary>
    internal static void DeallocateDisjointElement(DisjointAllocator* allocator, DisjointElement* _Ptr, uint count)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// count is ignored; the block is freed by address.
    /// </summary>
    internal static void DeallocateFacePointer(FaceAllocator* allocator, Face** _Ptr, uint count)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// Frees the block addressed by the holder's first word.
    /// </summary>
    internal static void ReleaseHolder(HolderBase* holder)
    {
        delete((void*)*(int*)holder);
    }
}
