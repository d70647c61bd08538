/*
 * Low-level helpers that work on raw memory layouts with 4-byte pointers: in-place copy
 * construction that frees its slot if the copy throws, pivot selection and heap steps for sorting
 * 4-, 12- and 16-byte records, face-loop clearing, and relinking hash-table nodes into new
 * buckets. Further helpers do vector geometry: cross and triple products, ordering edges around an
 * axis, picking two components of a vector, and solving a plane equation for one coordinate. The
 * rest free, append to and index three-word vectors laid out as begin, end and capacity at offsets
 * 0, 4 and 8. The VertexKey helpers share one ordering: the double at offset 0 first, then the
 * unsigned word at offset 8 as a tiebreak. EdgeOrderLess builds on CompareEdgeOrder, which builds
 * on TripleProduct, and SiftDownKey finishes by calling SiftUpKey.
 */
using System.Runtime.InteropServices;

internal partial class NativeCSG
{
    /// <summary>
    /// Empties a three-word vector: if begin is set, edh is called on the container and the block
    /// at begin is deleted; then begin, end and capacity are all zeroed, so a second call finds
    /// begin zero and frees nothing.
    /// </summary>
    internal static unsafe void ResetBuffer(std.IntAllocator* allocator, std.IntVector* vector)
    {
        // A zero begin means no block is held, so nothing is deleted, but the three words are
        // still zeroed below.
        if (*(int*)vector != 0)
        {
            edh((std._Container_base0*)vector);
            delete((void*)*(int*)vector);
        }
        *(int*)vector = 0;
        *(int*)((byte*)vector + 4) = 0;
        *(int*)((byte*)vector + 8) = 0;
    }

    /// <summary>
    /// Copy-constructs a pair record in place at dest: the first word is copied directly and the
    /// part starting 4 bytes in is copied by CopyPairNode. A null dest copies nothing but still
    /// counts as constructed.
    /// </summary>
    internal static unsafe void ConstructPair(std.AllocatorBase* allocator, std.PairSlot* dest, std.PairSlot* source)
    {
        std.PairSlot* placement = dest;
        bool constructed = false;
        try
        {
            if (dest != null)
            {
                *(int*)dest = *(int*)source;
                std.PairValue* value = (std.PairValue*)((byte*)dest + 4);
                CopyPairNode((std.PairNode*)value, (std.PairNode*)((byte*)source + 4));
            }
            // Set only after the copy returns; if CopyPairNode throws, the flag stays false and
            // the finally block runs the placement delete for the slot before the exception
            // continues.
            constructed = true;
        }
        finally
        {
            if (!constructed)
            {
                // placement and dest are never reassigned, so both arguments name the same
                // address.
                delete((void*)placement, (void*)dest);
            }
        }
    }

    /// <summary>
    /// Copy-constructs a three-word record in place, copying the head word at offset 0 and the two
    /// key words at offsets 4 and 8 from source, with the same constructed flag and finally block
    /// as ConstructPair.
    /// </summary>
    internal static unsafe void ConstructPairCopy(std.PairAllocator2* allocator, std.PairHolder* dest, std.PairHolder* source)
    {
        std.PairHolder* placement = dest;
        bool constructed = false;
        try
        {
            if (dest != null)
            {
                *(int*)dest = *(int*)source;
                std.PairKey* key = (std.PairKey*)((byte*)dest + 4);
                *(int*)key = *(int*)((byte*)source + 4);
                *(int*)((byte*)key + 4) = *(int*)((byte*)source + 8);
            }
            constructed = true;
        }
        finally
        {
            if (!constructed)
            {
                delete((void*)placement, (void*)dest);
            }
        }
    }

    /// <summary>
    /// Places a pivot candidate at mid for a quicksort over 4-byte elements, where last points at
    /// the final element, not one past it. Up to 40 elements between first and last, one median of
    /// three on first, mid and last is used. Above that, three spaced triples are each ordered and
    /// then their middles are ordered, so mid ends near the median of nine samples.
    /// </summary>
    internal static unsafe void MedianOfThreeSort(uint* first, uint* mid, uint* last, carve.SortPredicate pred)
    {
        int count = (int)(((byte*)last - (byte*)first) >> 2);
        if (40 < count)
        {
            // Example: first and last 47 elements apart gives step 48/8 = 6, so the triples are
            // offsets 0, 6, 12; mid-6, mid, mid+6; and 35, 41, 47, and the final pass uses 6, mid
            // and 41.
            uint step = (uint)((count + 1) / 8);
            uint* lowMid = first + step;
            MedianOfThreeIndices(first, lowMid, first + 2 * step, pred);
            MedianOfThreeIndices(mid - step, mid, mid + step, pred);
            uint* highMid = last - step;
            MedianOfThreeIndices(last - 2 * step, highMid, last, pred);
            // This pass reorders the three middles so the middle value among lowMid, mid and
            // highMid ends at mid.
            MedianOfThreeIndices(lowMid, mid, highMid, pred);
        }
        else
        {
            MedianOfThreeIndices(first, mid, last, pred);
        }
    }

    /// <summary>
    /// Same median-of-nine pivot choice as MedianOfThreeSort, for 12-byte crossing_data records;
    /// offsets are kept in bytes, so one step is step*12 bytes and two steps are step*24.
    /// </summary>
    internal static unsafe void MedianOfNineCrossings(j.crossing_data* first, j.crossing_data* mid, j.crossing_data* last)
    {
        // The byte gap divided by 12 is the element gap; for example 600 bytes gives 50, above the
        // threshold, and step (50+1)/8 = 6, which is 72 bytes.
        int count = (int)(((byte*)last - (byte*)first) / 12);
        if (40 < count)
        {
            uint step = (uint)((count + 1) / 8);
            int twoSteps = (int)step * 24;
            int oneStep = (int)step * 12;
            MedianOfThreeCrossings(first, (j.crossing_data*)((byte*)first + oneStep), (j.crossing_data*)((byte*)first + twoSteps));
            MedianOfThreeCrossings((j.crossing_data*)((byte*)mid - oneStep), mid, (j.crossing_data*)((byte*)mid + oneStep));
            j.crossing_data* highMid = (j.crossing_data*)((byte*)last - oneStep);
            MedianOfThreeCrossings((j.crossing_data*)((byte*)last - twoSteps), highMid, last);
            MedianOfThreeCrossings((j.crossing_data*)((byte*)first + oneStep), mid, highMid);
        }
        else
        {
            MedianOfThreeCrossings(first, mid, last);
        }
    }

    /// <summary>
    /// Median-of-nine pivot choice for 16-byte VertexKey records ordered by MedianOfThreeKeys; the
    /// shift by 4 turns the byte gap into an element gap, and one step is step*16 bytes.
    /// </summary>
    internal static unsafe void MedianOfNineKeys(std.VertexKey* first, std.VertexKey* mid, std.VertexKey* last)
    {
        int count = (int)(((byte*)last - (byte*)first) >> 4);
        if (40 < count)
        {
            uint step = (uint)((count + 1) / 8);
            int twoSteps = (int)step * 32;
            int oneStep = (int)step * 16;
            MedianOfThreeKeys(first, (std.VertexKey*)((byte*)first + oneStep), (std.VertexKey*)((byte*)first + twoSteps));
            MedianOfThreeKeys((std.VertexKey*)((byte*)mid - oneStep), mid, (std.VertexKey*)((byte*)mid + oneStep));
            std.VertexKey* highMid = (std.VertexKey*)((byte*)last - oneStep);
            MedianOfThreeKeys((std.VertexKey*)((byte*)last - twoSteps), highMid, last);
            MedianOfThreeKeys((std.VertexKey*)((byte*)first + oneStep), mid, highMid);
        }
        else
        {
            MedianOfThreeKeys(first, mid, last);
        }
    }

    /// <summary>
    /// Exchanges the double at offset 0 and the 4-byte word at offset 8 of two VertexKey records;
    /// bytes 12 to 15 stay where they are. Equal pointers are skipped, since a record swapped with
    /// itself is unchanged.
    /// </summary>
    internal static unsafe void SwapKeys(std.VertexKey* left, std.VertexKey* right)
    {
        if (left != right)
        {
            double key = *(double*)left;
            *(double*)left = *(double*)right;
            *(double*)right = key;
            // The word at offset 8 is held in a pointer-typed local only as a 4-byte value before
            // being written into right.
            std.MeshVector* mesh = (std.MeshVector*)*(int*)((byte*)left + 8);
            *(int*)((byte*)left + 8) = *(int*)((byte*)right + 8);
            *(int*)((byte*)right + 8) = (int)mesh;
        }
    }

    /// <summary>
    /// Sorts three VertexKey records in place so that first &lt;= mid &lt;= last: the doubles are
    /// compared first, and only when neither is less than the other are the unsigned words at
    /// offset 8 compared.
    /// </summary>
    internal static unsafe void MedianOfThreeKeys(std.VertexKey* first, std.VertexKey* mid, std.VertexKey* last)
    {
        // Example of the order: (2.0, 7) is less than (3.0, 1) by the doubles, and (2.0, 1) is
        // less than (2.0, 7) by the tiebreak.
        bool midLess = *(double*)mid < *(double*)first
            || (!(*(double*)first < *(double*)mid) && *(uint*)((byte*)mid + 8) < *(uint*)((byte*)first + 8));
        if (midLess)
        {
            SwapKeys(mid, first);
        }

        // After the first step mid is not below first; this step moves the largest of the three
        // into last.
        bool lastLess = *(double*)last < *(double*)mid
            || (!(*(double*)mid < *(double*)last) && *(uint*)((byte*)last + 8) < *(uint*)((byte*)mid + 8));
        if (lastLess)
        {
            SwapKeys(last, mid);
        }

        // The previous swap may have put a smaller record into mid, so first and mid are compared
        // again; the input 3, 2, 1 becomes 2, 3, 1, then 2, 1, 3, and only this step yields 1, 2,
        // 3.
        midLess = *(double*)mid < *(double*)first
            || (!(*(double*)first < *(double*)mid) && *(uint*)((byte*)mid + 8) < *(uint*)((byte*)first + 8));
        if (midLess)
        {
            SwapKeys(mid, first);
        }
    }

    /// <summary>
    /// Fills an empty slot at hole in a max-heap of VertexKey records held in indices 0 to
    /// bottom-1, where the children of i are 2i+1 and 2i+2. The hole is walked down by moving the
    /// larger child up each time until it reaches the bottom row, then SiftUpKey inserts value,
    /// climbing no higher than the starting hole.
    /// </summary>
    internal static unsafe void SiftDownKey(std.VertexKey* first, int hole, int bottom, std.VertexKey* value)
    {
        int top = hole;
        // child starts as the right child; the left child is at child-1.
        int child = hole * 2 + 2;
        while (child < bottom)
        {
            std.VertexKey* right = (std.VertexKey*)((byte*)first + child * 16);
            std.VertexKey* left = (std.VertexKey*)((byte*)right - 16);
            bool rightLess = *(double*)right < *(double*)left
                || (!(*(double*)left < *(double*)right) && *(uint*)((byte*)right + 8) < *(uint*)((byte*)left + 8));
            // When the right child is less than the left, the left is larger and is moved up
            // instead; on a tie the right child is kept.
            if (rightLess)
            {
                child = child - 1;
            }
            std.VertexKey* source = (std.VertexKey*)((byte*)first + child * 16);
            std.VertexKey* target = (std.VertexKey*)((byte*)first + hole * 16);
            *(double*)target = *(double*)source;
            *(int*)((byte*)target + 8) = *(int*)((byte*)source + 8);
            hole = child;
            child = child * 2 + 2;
        }
        // child equal to bottom means the hole has a left child at bottom-1 and no right child, so
        // that lone child moves up. Example: bottom 4 and hole 1 give child 4, so element 3 moves
        // to slot 1 and the hole becomes 3.
        if (child == bottom)
        {
            std.VertexKey* source = (std.VertexKey*)((byte*)first + bottom * 16 - 16);
            std.VertexKey* target = (std.VertexKey*)((byte*)first + hole * 16);
            *(double*)target = *(double*)source;
            *(int*)((byte*)target + 8) = *(int*)((byte*)source + 8);
            hole = bottom - 1;
        }
        // value is sifted up from the final hole, stopping at top so the heap above the starting
        // hole is left alone.
        SiftUpKey(first, hole, top, value);
    }

    /// <summary>
    /// Moves value up from hole toward top in a max-heap: while the parent compares less than value
    /// under the key order, the parent is copied down into the hole and the hole moves to the
    /// parent; then value is written into the final hole. Only the double and the word at offset 8
    /// are written.
    /// </summary>
    internal static unsafe void SiftUpKey(std.VertexKey* first, int hole, int top, std.VertexKey* value)
    {
        // Parents are found by (i-1)/2; for example hole 5 has parent 2, whose parent is 0.
        int parent = (hole - 1) / 2;
        while (top < hole)
        {
            std.VertexKey* parentKey = (std.VertexKey*)((byte*)first + parent * 16);
            bool parentLess = *(double*)parentKey < *(double*)value
                || (!(*(double*)value < *(double*)parentKey) && *(uint*)((byte*)parentKey + 8) < *(uint*)((byte*)value + 8));
            // A parent not less than value, including an equal one, already keeps the heap order,
            // so the climb stops.
            if (!parentLess)
            {
                break;
            }
            std.VertexKey* target = (std.VertexKey*)((byte*)first + hole * 16);
            *(double*)target = *(double*)parentKey;
            *(int*)((byte*)target + 8) = *(int*)((byte*)parentKey + 8);
            hole = parent;
            parent = (parent - 1) / 2;
        }
        std.VertexKey* slot = (std.VertexKey*)((byte*)first + hole * 16);
        *(double*)slot = *(double*)value;
        *(int*)((byte*)slot + 8) = *(int*)((byte*)value + 8);
    }

    /// <summary>
    /// Walks the intrusive list of face loops whose head is the first word of loops and whose next
    /// pointer is each loop's first word, removing each loop from edgeMap and zeroing the word at
    /// offset 28 of the loop. The loops stay linked and allocated.
    /// </summary>
    internal static unsafe void ClearFaceLoops(carve.csg.CSG* csg, carve.csg.FaceLoopList* loops, uint edgeCount, carve.csg.detail.LoopEdges* edgeMap)
    {
        carve.csg.FaceLoop* loop = (carve.csg.FaceLoop*)*(int*)loops;
        // An empty list has a null head, so the body never runs.
        while (loop != null)
        {
            RemoveLoopFromEdgeMap(edgeMap, loop);
            *(int*)((byte*)loop + 28) = 0;
            loop = (carve.csg.FaceLoop*)*(int*)loop;
        }
    }

    /// <summary>
    /// In-place copy construction of a face loop group through CopyFaceLoopGroup, with the same
    /// null-dest skip and the same placement delete in the finally block if the copy throws.
    /// </summary>
    internal static unsafe void ConstructFaceLoopGroup(std.FaceLoopAllocator2* allocator, carve.csg.FaceLoopGroup* dest, carve.csg.FaceLoopGroup* source)
    {
        carve.csg.FaceLoopGroup* placement = dest;
        bool constructed = false;
        try
        {
            if (dest != null)
            {
                CopyFaceLoopGroup(dest, source);
            }
            constructed = true;
        }
        finally
        {
            if (!constructed)
            {
                delete((void*)placement, (void*)dest);
            }
        }
    }

    /// <summary>
    /// Moves every node of a chained hash table into the buckets of destination without allocating.
    /// Source buckets are 4-byte head pointers, walked from the bucket pointer at offset 28 to the
    /// end of the array whose base is at offset 20 and whose count is at offset 24. Each node's
    /// hash is recomputed from two words of its value and reduced modulo the destination bucket
    /// count, which must therefore be nonzero.
    /// </summary>
    internal static unsafe void RehashBuckets(boost.unordered_detail.HashTable* table, boost.unordered_detail.DsTable* destination)
    {
        // End is the base plus count*4 bytes; a count of 16 puts end 64 bytes past the base.
        boost.unordered_detail.DsTable.bucket* end = (boost.unordered_detail.DsTable.bucket*)(*(int*)((byte*)table + 24) * 4 + *(int*)((byte*)table + 20));
        boost.unordered_detail.DsTable.bucket* bucket = (boost.unordered_detail.DsTable.bucket*)*(int*)((byte*)table + 28);
        while (bucket != end)
        {
            boost.unordered_detail.DsTable.bucket* node = (boost.unordered_detail.DsTable.bucket*)*(int*)bucket;
            if (node != null)
            {
                int* bucketCount = (int*)((byte*)destination + 8);
                int* buckets = (int*)((byte*)destination + 4);
                do
                {
                    boost.unordered_detail.DsTable.bucket* value;
                    // The next link is read before LinkNodeToBucket rewrites it.
                    boost.unordered_detail.DsTable.bucket* next = (boost.unordered_detail.DsTable.bucket*)*(int*)node;
                    if (node != null)
                    {
                        // The chain link sits 8 bytes into a node, so stepping back 8 bytes
                        // reaches the two value words that are hashed.
                        value = (boost.unordered_detail.DsTable.bucket*)((byte*)node - 8);
                    }
                    else
                    {
                        value = null;
                    }
                    uint firstHash = *(uint*)value;
                    // The first word is added to itself shifted right by 3 and to a fixed
                    // constant; the second word is then folded into that seed with a left shift by
                    // 6 (the multiply by 64), a right shift by 2 and an exclusive or, all wrapping
                    // in 32 bits.
                    uint seed = firstHash + (firstHash >> 3) - 1640531527u;
                    uint second = *(uint*)((byte*)value + 4);
                    // The mixed value is taken modulo the destination bucket count at offset 8,
                    // and index*4 bytes is added to the bucket array base at offset 4; for example
                    // index 5 selects the bucket 20 bytes past that base.
                    uint index = (seed * 64u + second + (second >> 3) + (seed >> 2) - 1640531527u ^ seed) % (uint)*bucketCount;
                    LinkNodeToBucket(destination, node, (boost.unordered_detail.DsTable.bucket*)((int)(index * 4u) + *buckets));
                    node = next;
                }
                while (node != null);
            }
            // Buckets are 4 bytes wide; empty ones are passed over without touching destination.
            bucket = (boost.unordered_detail.DsTable.bucket*)((byte*)bucket + 4);
        }
    }

    /// <summary>
    /// Inserts [first, last) before where by passing a default forward_iterator_tag, which selects
    /// the forward-iterator overload of InsertRangeTagged.
    /// </summary>
    internal static unsafe void InsertRange(std.SequenceBase* sequence, std.CursorIterator where, std.CursorIterator first, std.CursorIterator last)
    {
        std.forward_iterator_tag category = default(std.forward_iterator_tag);
        InsertRangeTagged(sequence, where, first, last, category);
    }

    /// <summary>
    /// Writes the cross product a × b into result and returns result; for a = (1,0,0) and b =
    /// (0,1,0) it gives (0,0,1). All three components are computed before any write, so result may
    /// share memory with a or b.
    /// </summary>
    internal static unsafe carve.geom.Vector3* CrossProduct(carve.geom.Vector3* result, carve.geom.Vector3* a, carve.geom.Vector3* b)
    {
        double* left = (double*)a;
        double* right = (double*)b;
        double* output = (double*)result;
        double x = right[2] * left[1] - left[2] * right[1];
        // y is the negation of a.x*b.z - a.z*b.x, which equals a.z*b.x - a.x*b.z.
        double y = -(right[2] * left[0] - left[2] * right[0]);
        double z = right[1] * left[0] - right[0] * left[1];
        output[0] = 0;
        output[1] = 0;
        output[2] = 0;
        output[0] = x;
        output[1] = y;
        output[2] = z;
        return result;
    }

    /// <summary>
    /// Returns the determinant of the 3x3 matrix with rows a, b and c, equal to a · (b × c). For a
    /// = (1,0,0), b = (0,1,0), c = (0,0,1) it is 1; swapping any two arguments flips its sign, and
    /// it is zero when the three vectors lie in one plane.
    /// </summary>
    internal static unsafe double TripleProduct(carve.geom.Vector3* a, carve.geom.Vector3* b, carve.geom.Vector3* c)
    {
        double* va = (double*)a;
        double* vb = (double*)b;
        double* vc = (double*)c;
        return va[0] * vb[1] * vc[2] + vb[2] * va[1] * vc[0] + va[2] * vb[0] * vc[1]
            - (vc[1] * va[0] * vb[2] + va[1] * vc[2] * vb[0] + va[2] * vc[0] * vb[1]);
    }

    /// <summary>
    /// Returns -1 when a sorts before b around the axis direction, 1 when b sorts first, and 0 only
    /// when a and b lie in one plane with direction and have a positive dot product. The side of a
    /// vector x means the sign of TripleProduct(direction, x, origin); the branches below choose
    /// the order from those signs, using dot products with origin for vectors in the origin plane.
    /// </summary>
    internal static unsafe int CompareEdgeOrder(carve.geom.Vector3* direction, carve.geom.Vector3* origin, carve.geom.Vector3* a, carve.geom.Vector3* b)
    {
        double tripleBA = TripleProduct(direction, b, a);
        double tripleAOrigin = TripleProduct(direction, a, origin);
        double tripleBOrigin = TripleProduct(direction, b, origin);
        double* va = (double*)a;
        double* vb = (double*)b;
        double* vo = (double*)origin;

        // A zero det(direction, b, a) means a, b and direction lie in one plane.
        if (tripleBA == 0)
        {
            double dotAB = va[0] * vb[0] + 0 + vb[1] * va[1] + vb[2] * va[2];
            if (dotAB > 0)
            {
                return 0;
            }
            // a lies in the plane of direction and origin; a positive dot product with origin
            // sorts it first, otherwise last.
            if (tripleAOrigin == 0)
            {
                double dotOriginA = vo[0] * va[0] + 0 + vo[1] * va[1] + vo[2] * va[2];
                return dotOriginA > 0 ? -1 : 1;
            }
            // Likewise for b: b with a positive dot product with origin sorts first, so a gets 1.
            if (tripleBOrigin == 0)
            {
                return DotVec3(b, origin) > 0 ? 1 : -1;
            }
            // Neither vector lies in the origin plane. Opposite sides decide directly; when both
            // sides match, the dot product of a with origin breaks the tie.
            if (tripleAOrigin < 0 && tripleBOrigin > 0)
            {
                return -1;
            }
            if (tripleAOrigin > 0)
            {
                if (tripleBOrigin < 0)
                {
                    return 1;
                }
                return DotVec3(a, origin) > 0 ? 1 : -1;
            }
            return DotVec3(a, origin) > 0 ? -1 : 1;
        }

        // From here a, b and direction do not share a plane. With a on the negative side, a sorts
        // first when b is on the positive side or det(direction, b, a) is negative.
        if (tripleAOrigin < 0)
        {
            return (!(tripleBOrigin > 0) && !(tripleBA < 0)) ? 1 : -1;
        }
        // a in the origin plane sorts first when it has a positive dot product with origin or b is
        // on the positive side.
        if (tripleAOrigin == 0)
        {
            double dotOriginA = vo[1] * va[1] + (vo[0] * va[0] + 0) + vo[2] * va[2];
            return (!(dotOriginA > 0) && !(tripleBOrigin > 0)) ? 1 : -1;
        }
        // a on the positive side sorts first only when b is also on the positive side and
        // det(direction, b, a) is negative.
        return (tripleBOrigin > 0 && tripleBA < 0) ? -1 : 1;
    }

    /// <summary>
    /// Converts a pointer into the 40-byte record array whose base pointer is at offset 48 of poly
    /// into an index; a record 120 bytes past the base has index 3.
    /// </summary>
    internal static unsafe int VertexIndexOf(carve.poly.PolyhedronBase* poly, carve.poly.FaceBlock* vertex)
    {
        return (int)(((byte*)vertex - (byte*)*(int*)((byte*)poly + 48)) / 40);
    }

    /// <summary>
    /// Copies components 2 and 1 of v, in that order, into result and returns result; both are read
    /// before any write, so result may share memory with v.
    /// </summary>
    internal static unsafe carve.geom.Vec2* ProjectToXY(carve.geom.Vec2* result, carve.geom.Vector3* v)
    {
        double* source = (double*)v;
        double* output = (double*)result;
        double first = source[2];
        double second = source[1];
        output[0] = 0;
        output[1] = 0;
        output[0] = first;
        output[1] = second;
        return result;
    }

    /// <summary>
    /// Copies components 0 and 2 of v into result, in that order, reading both before writing.
    /// </summary>
    internal static unsafe carve.geom.Vec2* ProjectToXZ(carve.geom.Vec2* result, carve.geom.Vector3* v)
    {
        double* source = (double*)v;
        double* output = (double*)result;
        double first = source[0];
        double second = source[2];
        output[0] = 0;
        output[1] = 0;
        output[0] = first;
        output[1] = second;
        return result;
    }

    /// <summary>
    /// Copies components 1 and 0 of v into result, in that order.
    /// </summary>
    internal static unsafe carve.geom.Vec2* ProjectToYX(carve.geom.Vec2* result, carve.geom.Vector3* v)
    {
        double* source = (double*)v;
        double* output = (double*)result;
        double first = source[1];
        double second = source[0];
        output[0] = 0;
        output[1] = 0;
        output[0] = first;
        output[1] = second;
        return result;
    }

    /// <summary>
    /// Copies components 1 and 2 of v into result, in that order.
    /// </summary>
    internal static unsafe carve.geom.Vec2* ProjectToYZ(carve.geom.Vec2* result, carve.geom.Vector3* v)
    {
        double* source = (double*)v;
        double* output = (double*)result;
        double first = source[1];
        double second = source[2];
        output[0] = 0;
        output[1] = 0;
        output[0] = first;
        output[1] = second;
        return result;
    }

    /// <summary>
    /// Copies components 2 and 0 of v into result, in that order.
    /// </summary>
    internal static unsafe carve.geom.Vec2* ProjectToZX(carve.geom.Vec2* result, carve.geom.Vector3* v)
    {
        double* source = (double*)v;
        double* output = (double*)result;
        double first = source[2];
        double second = source[0];
        output[0] = 0;
        output[1] = 0;
        output[0] = first;
        output[1] = second;
        return result;
    }

    /// <summary>
    /// Copies components 0 and 1 of v into result, in that order.
    /// </summary>
    internal static unsafe carve.geom.Vec2* ProjectToZY(carve.geom.Vec2* result, carve.geom.Vector3* v)
    {
        double* source = (double*)v;
        double* output = (double*)result;
        double first = source[0];
        double second = source[1];
        output[0] = 0;
        output[1] = 0;
        output[0] = first;
        output[1] = second;
        return result;
    }

    /// <summary>
    /// Solves a*x + b*y + c*z + d = 0 for x, with a, b, c and d read in that order from plane, y
    /// taken from p[1] and z from p[0]. The coefficient a must be nonzero; with a zero divisor the
    /// double division gives infinity or NaN instead of throwing.
    /// </summary>
    internal static unsafe carve.geom.Vector3* IntersectPlaneX(carve.geom.Vector3* result, carve.geom.Vec2* p, carve.geom.Plane* plane)
    {
        double* point = (double*)p;
        double* coefficients = (double*)plane;
        double* output = (double*)result;
        double x = -((coefficients[1] * point[1] + coefficients[3] + coefficients[2] * point[0]) / coefficients[0]);
        double y = point[1];
        double z = point[0];
        output[0] = 0;
        output[1] = 0;
        output[2] = 0;
        output[0] = x;
        output[1] = y;
        output[2] = z;
        return result;
    }

    /// <summary>
    /// Solves the plane for y with x = p[0] and z = p[1], dividing by the coefficient at index 1.
    /// </summary>
    internal static unsafe carve.geom.Vector3* IntersectPlaneY(carve.geom.Vector3* result, carve.geom.Vec2* p, carve.geom.Plane* plane)
    {
        double* point = (double*)p;
        double* coefficients = (double*)plane;
        double* output = (double*)result;
        double x = point[0];
        double y = -((point[0] * coefficients[0] + coefficients[3] + coefficients[2] * point[1]) / coefficients[1]);
        double z = point[1];
        output[0] = 0;
        output[1] = 0;
        output[2] = 0;
        output[0] = x;
        output[1] = y;
        output[2] = z;
        return result;
    }

    /// <summary>
    /// Solves the plane for z with x = p[1] and y = p[0], dividing by the coefficient at index 2.
    /// </summary>
    internal static unsafe carve.geom.Vector3* IntersectPlaneZ(carve.geom.Vector3* result, carve.geom.Vec2* p, carve.geom.Plane* plane)
    {
        double* point = (double*)p;
        double* coefficients = (double*)plane;
        double* output = (double*)result;
        double x = point[1];
        double y = point[0];
        double z = -((coefficients[0] * point[1] + coefficients[3] + coefficients[1] * point[0]) / coefficients[2]);
        output[0] = 0;
        output[1] = 0;
        output[2] = 0;
        output[0] = x;
        output[1] = y;
        output[2] = z;
        return result;
    }

    /// <summary>
    /// Like IntersectPlaneX with y = p[0] and z = p[1]; for the plane x = 4, stored as (1, 0, 0,
    /// -4), and p = (7, 9) the result is (4, 7, 9).
    /// </summary>
    internal static unsafe carve.geom.Vector3* IntersectPlaneXAlt(carve.geom.Vector3* result, carve.geom.Vec2* p, carve.geom.Plane* plane)
    {
        double* point = (double*)p;
        double* coefficients = (double*)plane;
        double* output = (double*)result;
        double x = -((coefficients[1] * point[0] + coefficients[3] + coefficients[2] * point[1]) / coefficients[0]);
        double y = point[0];
        double z = point[1];
        output[0] = 0;
        output[1] = 0;
        output[2] = 0;
        output[0] = x;
        output[1] = y;
        output[2] = z;
        return result;
    }

    /// <summary>
    /// Like IntersectPlaneY with the inputs swapped: x = p[1] and z = p[0].
    /// </summary>
    internal static unsafe carve.geom.Vector3* IntersectPlaneYAlt(carve.geom.Vector3* result, carve.geom.Vec2* p, carve.geom.Plane* plane)
    {
        double* point = (double*)p;
        double* coefficients = (double*)plane;
        double* output = (double*)result;
        double x = point[1];
        double y = -((coefficients[0] * point[1] + coefficients[3] + coefficients[2] * point[0]) / coefficients[1]);
        double z = point[0];
        output[0] = 0;
        output[1] = 0;
        output[2] = 0;
        output[0] = x;
        output[1] = y;
        output[2] = z;
        return result;
    }

    /// <summary>
    /// Like IntersectPlaneZ with x = p[0] and y = p[1]; for the plane z = 5, stored as (0, 0, 1,
    /// -5), and p = (2, 3) the result is (2, 3, 5).
    /// </summary>
    internal static unsafe carve.geom.Vector3* IntersectPlaneZAlt(carve.geom.Vector3* result, carve.geom.Vec2* p, carve.geom.Plane* plane)
    {
        double* point = (double*)p;
        double* coefficients = (double*)plane;
        double* output = (double*)result;
        double x = point[0];
        double y = point[1];
        double z = -((point[0] * coefficients[0] + coefficients[3] + coefficients[1] * point[1]) / coefficients[2]);
        output[0] = 0;
        output[1] = 0;
        output[2] = 0;
        output[0] = x;
        output[1] = y;
        output[2] = z;
        return result;
    }

    /// <summary>
    /// Strict less-than for edge records around the comparer's axis: the comparer holds the
    /// direction vector at offset 0 and the reference vector at offset 24, and each record's vector
    /// is at offset 8. A negative CompareEdgeOrder result puts a first; on a tie the byte at offset
    /// 4 and then the unsigned word at offset 0 decide.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool EdgeOrderLess(carve.mesh.detail.FaceStitcher.EdgeOrderData.Cmp* comparer, carve.mesh.detail.FaceStitcher.EdgeOrderData* a, carve.mesh.detail.FaceStitcher.EdgeOrderData* b)
    {
        int order = CompareEdgeOrder((carve.geom.Vector3*)comparer, (carve.geom.Vector3*)((byte*)comparer + 24), (carve.geom.Vector3*)((byte*)a + 8), (carve.geom.Vector3*)((byte*)b + 8));
        if (order < 0)
        {
            return true;
        }
        // Tie examples: bytes 1 and 0 give true; bytes 0 and 1 give false; both bytes 0 with words
        // 3 and 8 give true.
        if (order == 0)
        {
            byte flagA = *((byte*)a + 4);
            if (flagA != 0 && *((byte*)b + 4) == 0)
            {
                return true;
            }
            if (flagA == *((byte*)b + 4))
            {
                return *(uint*)a < *(uint*)b;
            }
        }
        return false;
    }

    /// <summary>
    /// Tears down the hash table stored 16 bytes into the holder; DisposeListB, C and D do the same
    /// for their table kinds at the same offset.
    /// </summary>
    internal static unsafe void DisposeListA(std.ListHolderA* holder)
    {
        DestroyBucketSetTable((boost.unordered_detail.BucketSetTable*)((byte*)holder + 16));
    }

    internal static unsafe void DisposeListB(std.ListHolderB* holder)
    {
        DestroyChainedSetTable((boost.unordered_detail.ChainedSetTable*)((byte*)holder + 16));
    }

    internal static unsafe void DisposeListC(std.ListHolderC* holder)
    {
        DestroyChainedMapTable((boost.unordered_detail.ChainedMapTable*)((byte*)holder + 16));
    }

    internal static unsafe void DisposeListD(std.ListHolderD* holder)
    {
        DestroyChainedMultiTable((boost.unordered_detail.ChainedMultiTable*)((byte*)holder + 16));
    }

    /// <summary>
    /// Here the tree starts at offset 0 of the holder, not at offset 16.
    /// </summary>
    internal static unsafe void DisposeListE(std.ListHolderE* holder)
    {
        DestroyTree((std.TreeBase*)holder);
    }

    /// <summary>
    /// Same free-and-zero sequence as ResetBuffer; only the array block is deleted, not the objects
    /// its pointers refer to.
    /// </summary>
    internal static unsafe void ReleaseVectorPtrs(std.VectorPtrs* vector)
    {
        if (*(int*)vector != 0)
        {
            edh((std._Container_base0*)vector);
            delete((void*)*(int*)vector);
        }
        *(int*)vector = 0;
        *(int*)((byte*)vector + 4) = 0;
        *(int*)((byte*)vector + 8) = 0;
    }

    /// <summary>
    /// Appends the 4-byte pointer *value, growing the vector through ReserveEdgeRefs when end
    /// equals capacity. value may point into the vector's own elements, which growth can move, so
    /// in that case its index is taken first and the source is found again from the new begin.
    /// </summary>
    internal static unsafe void PushBackEdgeRef(std.VectorPtrs* vector, carve.mesh.MeshFace** value)
    {
        uint last = *(uint*)((byte*)vector + 4);
        // value counts as inside when begin <= value < end, compared as unsigned addresses.
        bool inside = !((uint)value >= last) && !(*(uint*)vector > (uint)value);
        if (inside)
        {
            // Example: value 8 bytes past begin gives index 2, so after growth the source is read
            // from the new begin plus 8 bytes.
            int index = (int)(((byte*)value - (byte*)*(int*)vector) >> 2);
            if ((int)last == *(int*)((byte*)vector + 8))
            {
                ReserveEdgeRefs(vector, 1u);
            }
            carve.mesh.MeshFace** source = (carve.mesh.MeshFace**)(index * 4 + *(int*)vector);
            carve.mesh.MeshFace** slot = (carve.mesh.MeshFace**)*(int*)((byte*)vector + 4);
            carve.mesh.MeshFace** placement = slot;
            bool constructed = false;
            try
            {
                // The slot at end is written before end advances by 4 bytes; if the write fails,
                // the finally block deletes the slot and end is not moved.
                if (slot != null)
                {
                    *(int*)slot = *(int*)source;
                }
                constructed = true;
            }
            finally
            {
                if (!constructed)
                {
                    delete((void*)placement, (void*)slot);
                }
            }
            *(int*)((byte*)vector + 4) = *(int*)((byte*)vector + 4) + 4;
        }
        else
        {
            // A value outside the storage is unaffected by growth, so it is read directly after
            // ReserveEdgeRefs.
            if ((int)last == *(int*)((byte*)vector + 8))
            {
                ReserveEdgeRefs(vector, 1u);
            }
            void* slot = (void*)*(int*)((byte*)vector + 4);
            carve.mesh.MeshFace** placement = (carve.mesh.MeshFace**)slot;
            bool constructed = false;
            try
            {
                if (slot != null)
                {
                    *(int*)slot = *(int*)value;
                }
                constructed = true;
            }
            finally
            {
                if (!constructed)
                {
                    delete((void*)placement, slot);
                }
            }
            *(int*)((byte*)vector + 4) = *(int*)((byte*)vector + 4) + 4;
        }
    }

    /// <summary>
    /// Empties a vector of 16-byte records: DestroyFaceKeyRange runs over [begin, end) before the
    /// block is deleted, then begin, end and capacity are zeroed.
    /// </summary>
    internal static unsafe void ReleaseFaceKeys(std.FaceListVector* vector)
    {
        if (*(int*)vector != 0)
        {
            edh((std._Container_base0*)vector);
            DestroyFaceKeyRange(vector, (std.ItemVector*)*(int*)vector, (std.ItemVector*)*(int*)((byte*)vector + 4));
            delete((void*)*(int*)vector);
        }
        *(int*)vector = 0;
        *(int*)((byte*)vector + 4) = 0;
        *(int*)((byte*)vector + 8) = 0;
    }

    /// <summary>
    /// Returns begin + position*16 bytes; nothing compares position with the size, so it must be
    /// below the element count. Position 3 is 48 bytes past begin.
    /// </summary>
    internal static unsafe std.ItemVector* FaceKeyAt(std.FaceListVector* vector, uint position)
    {
        return (std.ItemVector*)((int)(position * 16u) + *(int*)vector);
    }

    /// <summary>
    /// Same teardown as ReleaseFaceKeys for 16-byte ListItem records, each destroyed by
    /// DestroyAnyNodeRange before the block is freed.
    /// </summary>
    internal static unsafe void ReleaseAnyNodes(std.ListItemVector* vector)
    {
        if (*(int*)vector != 0)
        {
            edh((std._Container_base0*)vector);
            DestroyAnyNodeRange(vector, (std.ListItem*)*(int*)vector, (std.ListItem*)*(int*)((byte*)vector + 4));
            delete((void*)*(int*)vector);
        }
        *(int*)vector = 0;
        *(int*)((byte*)vector + 4) = 0;
        *(int*)((byte*)vector + 8) = 0;
    }

    /// <summary>
    /// Record at position in 16-byte steps from begin; position must be below the element count.
    /// </summary>
    internal static unsafe std.ListItem* AnyNodeAt(std.ListItemVector* vector, uint position)
    {
        return (std.ListItem*)((int)(position * 16u) + *(int*)vector);
    }

    /// <summary>
    /// Same teardown for 16-byte PointerVector2 records, destroyed by DestroyIterNodeRange.
    /// </summary>
    internal static unsafe void ReleaseIterNodes(std.PointerVectorHolder* vector)
    {
        if (*(int*)vector != 0)
        {
            edh((std._Container_base0*)vector);
            DestroyIterNodeRange(vector, (std.PointerVector2*)*(int*)vector, (std.PointerVector2*)*(int*)((byte*)vector + 4));
            delete((void*)*(int*)vector);
        }
        *(int*)vector = 0;
        *(int*)((byte*)vector + 4) = 0;
        *(int*)((byte*)vector + 8) = 0;
    }

    /// <summary>
    /// Record at position in 16-byte steps from begin; position must be below the element count.
    /// </summary>
    internal static unsafe std.PointerVector2* IterNodeAt(std.PointerVectorHolder* vector, uint position)
    {
        return (std.PointerVector2*)((int)(position * 16u) + *(int*)vector);
    }

    /// <summary>
    /// Frees the block and zeroes the three words with no per-element destroy step.
    /// </summary>
    internal static unsafe void ReleaseIndexBlock(std.VectorIndexBlock* vector)
    {
        if (*(int*)vector != 0)
        {
            edh((std._Container_base0*)vector);
            delete((void*)*(int*)vector);
        }
        *(int*)vector = 0;
        *(int*)((byte*)vector + 4) = 0;
        *(int*)((byte*)vector + 8) = 0;
    }

    /// <summary>
    /// Appends a copy of the 16-byte face record *value, growing with GrowFaces when end equals
    /// capacity. As in PushBackEdgeRef, a value inside [begin, end) is kept as an index and read
    /// again after growth. The new record's first word is set from FaceBlockVtable - 1 rather than
    /// copied, the words at offsets 4, 8 and 12 come from the source, and end then advances 16
    /// bytes.
    /// </summary>
    internal static unsafe void EmplaceBackFace(std.VectorFaces* vector, carve.poly.FaceBlockN* value)
    {
        uint last = *(uint*)((byte*)vector + 4);
        bool inside = !((uint)value >= last) && !(*(uint*)vector > (uint)value);
        if (inside)
        {
            // The byte gap shifted right by 4 is the index; value 32 bytes past begin is index 2,
            // read again at the new begin plus 32 bytes.
            int index = (int)(((byte*)value - (byte*)*(int*)vector) >> 4);
            if ((int)last == *(int*)((byte*)vector + 8))
            {
                GrowFaces(vector, 1u);
            }
            carve.poly.FaceBlockN* source = (carve.poly.FaceBlockN*)(index * 16 + *(int*)vector);
            carve.poly.FaceBlockN* slot = (carve.poly.FaceBlockN*)*(int*)((byte*)vector + 4);
            carve.poly.FaceBlockN* placement = slot;
            bool constructed = false;
            try
            {
                if (slot != null)
                {
                    *(int*)slot = FaceBlockVtable - 1;
                    *(int*)((byte*)slot + 4) = *(int*)((byte*)source + 4);
                    *(int*)((byte*)slot + 8) = *(int*)((byte*)source + 8);
                    *(int*)((byte*)slot + 12) = *(int*)((byte*)source + 12);
                }
                constructed = true;
            }
            finally
            {
                if (!constructed)
                {
                    delete((void*)placement, (void*)slot);
                }
            }
            *(int*)((byte*)vector + 4) = *(int*)((byte*)vector + 4) + 16;
        }
        else
        {
            // value lies outside the storage, so growth cannot move it and it is read directly.
            if ((int)last == *(int*)((byte*)vector + 8))
            {
                GrowFaces(vector, 1u);
            }
            carve.poly.FaceBlockN* slot = (carve.poly.FaceBlockN*)*(int*)((byte*)vector + 4);
            carve.poly.FaceBlockN* placement = slot;
            bool constructed = false;
            try
            {
                if (slot != null)
                {
                    *(int*)slot = FaceBlockVtable - 1;
                    *(int*)((byte*)slot + 4) = *(int*)((byte*)value + 4);
                    *(int*)((byte*)slot + 8) = *(int*)((byte*)value + 8);
                    *(int*)((byte*)slot + 12) = *(int*)((byte*)value + 12);
                }
                constructed = true;
            }
            finally
            {
                if (!constructed)
                {
                    delete((void*)placement, (void*)slot);
                }
            }
            *(int*)((byte*)vector + 4) = *(int*)((byte*)vector + 4) + 16;
        }
    }

    /// <summary>
    /// Same free-and-zero sequence as ResetBuffer for the face vector; the records get no destroy
    /// step.
    /// </summary>
    internal static unsafe void ReleaseFaces(std.VectorFaces* vector)
    {
        if (*(int*)vector != 0)
        {
            edh((std._Container_base0*)vector);
            delete((void*)*(int*)vector);
        }
        *(int*)vector = 0;
        *(int*)((byte*)vector + 4) = 0;
        *(int*)((byte*)vector + 8) = 0;
    }

    /// <summary>
    /// Number of 16-byte records, (end - begin) &gt;&gt; 4; 64 bytes gives 4, and an empty or reset
    /// vector gives 0.
    /// </summary>
    internal static unsafe uint FaceCount(std.VectorFaces* vector)
    {
        return (uint)((*(int*)((byte*)vector + 4) - *(int*)vector) >> 4);
    }

    /// <summary>
    /// Record at begin + position*16 bytes; position must be below FaceCount, since nothing here
    /// checks it.
    /// </summary>
    internal static unsafe carve.poly.FaceBlockN* FaceAt(std.VectorFaces* vector, uint position)
    {
        return (carve.poly.FaceBlockN*)((int)(position * 16u) + *(int*)vector);
    }
}
