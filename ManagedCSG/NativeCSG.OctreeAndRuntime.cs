/*
 * Low-level helpers for NativeCSG that work directly on raw memory laid out in three forms:
 * containers of three pointers (first, last, end of storage), search-tree nodes addressed by byte
 * offset, and small geometry records of doubles. The append, move and copy routines keep the
 * first/last/end triple consistent. They grow storage through a separate call before writing, and
 * they null a source triple once its buffer has been taken over. The sort helpers only split a
 * range into groups of three positions and hand each group to a predicate-specific routine, while
 * the heap and comparison helpers order records by packed unsigned keys or 2D coordinates. The
 * octree routines set up, build and tear down the octree embedded in a polyhedron, and the last
 * group checks native module startup state and raises module-load errors.
 */
using System;
using System.Runtime.InteropServices;
using System.Security;

internal partial class NativeCSG {

    /// <summary>
    /// Releases the buffer owned by _Pdest and leaves all three pointers null, so the container
    /// reads as empty with no capacity. A container whose first pointer is already null skips the
    /// release and is only reset.
    /// </summary>
    internal static unsafe void ClearBuffer(std.ListItemAllocator* _Alval, std.ListItem* _Pdest) {
        if (_Pdest->@_Myfirst != null) {
            // edh is called while the pointers still refer to the old buffer. The pointers are
            // cleared only after the delete.
            edh((std._Container_base0*)_Pdest);
            delete(_Pdest->@_Myfirst);
        }
        _Pdest->@_Myfirst = null;
        _Pdest->@_Mylast = null;
        _Pdest->@_Myend = null;
    }

    /// <summary>
    /// Copies the single pointer at _Src into the slot at _Pdest, and a null _Pdest does nothing.
    /// The flag named _1_has_exception is set true on each normal return, so the finally block
    /// deletes the slot only when the copy throws.
    /// </summary>
    internal static unsafe void CopyPointerSlot(std.FnAllocator* _Alval, carve.poly.FaceBlockN** _Pdest, carve.poly.FaceBlockN** _Src) {
        void* _Ptr = _Pdest;
        carve.poly.FaceBlockN** _Uninit = _Pdest;
        var _1_has_exception = false;
        try {
            if (_Pdest == null) {
                _1_has_exception = true;
                return;
            }

            *_Pdest = *_Src;

            _1_has_exception = true;
            return;
        }
        finally {
            if (!_1_has_exception) {
                delete(_Uninit, _Ptr);
            }
        }
    }

    /// <summary>
    /// Appends *_Val at the end of the vector and grows storage through dtk when last has reached
    /// end. When _Val points into the vector's own elements, its position is saved as an index
    /// first and the source is re-addressed after dtk. The value is then still read correctly if
    /// growth moves the buffer: _Val at first + 12 bytes gives index 3 and is read back from the
    /// current first + 12.
    /// </summary>
    internal static unsafe void AppendPointer(std.BlockVector* a, carve.mesh.MeshItem** _Val) {
        int _Diff;
        // The range test first <= _Val < last decides whether the value lives inside this vector.
        if ((((nuint)_Val < (nuint)a->@_Mylast) && ((nuint)a->@_Myfirst <= (nuint)_Val))) {
            _Diff = 1;
        } else {
            _Diff = 0;
        }

        if ((byte)_Diff != 0) {
            // The byte distance divided by 4, the slot size used for each element here.
            nint _Off = (nint)_Val - (nint)a->@_Myfirst >> 2;

            if (a->@_Mylast == a->@_Myend) {
                dtk(a, 1u);
            }

            carve.mesh.MeshItem** _1_Val = (carve.mesh.MeshItem**)((nint)a->@_Myfirst + _Off * 4);

            var _3_has_exception = false;
            carve.mesh.MeshItem** _4_ptr = (carve.mesh.MeshItem**)a->@_Mylast;
            carve.mesh.MeshItem** _5_ptr = _4_ptr;
            try {
                if (_4_ptr != null) {
                    *_4_ptr = *_1_Val;
                }

                // Set on normal completion, so the finally block deletes the slot only if the copy
                // throws.
                _3_has_exception = true;
            }
            finally {
                if (!_3_has_exception) {
                    delete(_5_ptr, (void*)_4_ptr);
                }
            }

            // Advancing last only after the write keeps [first, last) limited to constructed
            // elements.
            a->@_Mylast = (carve.mesh.MeshItem**)((nint)a->@_Mylast + 4);
        } else {
            // _Val lies outside the vector, so it stays valid across growth and is read directly.
            if (a->@_Mylast == a->@_Myend) {
                dtk(a, 1u);
            }

            void* _Ptr = a->@_Mylast;
            carve.mesh.MeshItem** _Uninit = (carve.mesh.MeshItem**)_Ptr;
            var _7_has_exception = false;
            try {
                if (_Ptr != null) {
                    *(carve.mesh.MeshItem**)_Ptr = *_Val;
                }

                _7_has_exception = true;
            }
            finally {
                if (!_7_has_exception) {
                    delete(_Uninit, _Ptr);
                }
            }

            a->@_Mylast = (carve.mesh.MeshItem**)((nint)a->@_Mylast + 4);
        }
    }

    /// <summary>
    /// Moves the buffer of _Right into a. The buffer a owns is released, its three pointers take
    /// _Right's values, and _Right is left empty, so exactly one container owns the storage
    /// afterwards. Assigning a container to itself does nothing, which keeps the buffer from being
    /// freed and then taken over.
    /// </summary>
    internal static unsafe void MoveAssignContainer(std.VectorPtrs* a, std.VectorPtrs* _Right) {
        if (a != _Right) {
            if (a->@_Myfirst != null) {
                edh((std._Container_base0*)a);
                delete(a->@_Myfirst);
            }

            a->@_Myfirst = null;
            a->@_Mylast = null;
            a->@_Myend = null;

            edi((std._Container_base0*)a, (std._Container_base0*)_Right);

            a->@_Myfirst = _Right->@_Myfirst;
            a->@_Mylast = _Right->@_Mylast;
            a->@_Myend = _Right->@_Myend;

            // Nulling the source keeps a later clear of _Right, which deletes only a non-null
            // first pointer, from releasing the same buffer a second time.
            _Right->@_Myfirst = null;
            _Right->@_Mylast = null;
            _Right->@_Myend = null;
        }
    }

    /// <summary>
    /// Splits [_First, _Last) of 40-byte records around _Mid and passes triples of positions to duc
    /// with _Pred. Up to 40 records use one triple (_First, _Mid, _Last). Larger ranges use four
    /// triples spaced by step = (count + 1) / 8: one at each end, one around _Mid, and a final one
    /// over the middle positions. For 100 records step is 12, giving _First + 0/12/24, _Mid -
    /// 12/_Mid/_Mid + 12, and _Last - 24/_Last - 12/_Last.
    /// </summary>
    internal static unsafe void SortEdgeOrder(carve.mesh.detail.FaceStitcher.EdgeOrderData* _First, carve.mesh.detail.FaceStitcher.EdgeOrderData* _Mid, carve.mesh.detail.FaceStitcher.EdgeOrderData* _Last, carve.mesh.detail.FaceStitcher.EdgeOrderData.Cmp _Pred) {
        // The byte span divided by the record size of 40 gives the record count.
        int _Count = (int)(((nint)_Last - (nint)_First) / 40);
        if (40 < _Count) {
            uint _Step = (uint)((_Count + 1) / 8);

            int _OneStep = (int)_Step;
            int _2Steps = (int)_Step << 1;

            duc(_First, _First + _OneStep, _First + _2Steps, _Pred);
            duc(_Mid - _OneStep, _Mid, _Mid + _OneStep, _Pred);

            var _LastIter = _Last - _OneStep;
            duc(_Last - _2Steps, _LastIter, _Last, _Pred);
            // Runs after the three outer calls, on the middle position of each of those triples.
            duc(_First + _OneStep, _Mid, _LastIter, _Pred);
        } else {
            duc(_First, _Mid, _Last, _Pred);
        }
    }

    /// <summary>
    /// Lexicographic less-than over three unsigned 32-bit fields at byte offsets 0, 4 and 8. The
    /// first field that differs decides, and equal keys return false. For example, (2, 5, 1)
    /// against (2, 7, 0) is decided by 5 &lt; 7 and returns true.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsLessThanKey(std.PairItem* _Left, std.PairItem* _Right) {
        uint _X = *(uint*)_Left;
        uint _Y = *(uint*)_Right;
        if (_X != _Y) {
            return _X < _Y;
        }

        uint _LeftMid = *(uint*)((nint)_Left + 4);
        uint _RightMid = *(uint*)((nint)_Right + 4);
        if (_LeftMid != _RightMid) {
            return _LeftMid < _RightMid;
        }

        return *(uint*)((nint)_Left + 8) < *(uint*)((nint)_Right + 8);
    }

    /// <summary>
    /// Places *_Val into the heap stored at _First, starting from the free position _Hole and
    /// moving up toward index _Top. Each parent (i - 1) / 2 that compares less than _Val by
    /// IsLessThanKey is shifted down into the hole, so larger keys end nearer the root. From hole 6
    /// the parents checked are 2 and then 0; the walk stops at the first parent that is not less,
    /// or when the hole reaches _Top.
    /// </summary>
    internal static unsafe void SiftUpHeap(std.PairItem* _First, int _Hole, int _Top, std.PairItem* _Val) {
        int _Idx = (_Hole - 1) / 2;

        std.PairItem* _1_Src;
        if (_Top < _Hole) {
            do {
                _1_Src = _First + _Idx;
                if (!IsLessThanKey(_1_Src, _Val)) {
                    break;
                }

                _First[_Hole] = *_1_Src;

                _Hole = _Idx;
                _Idx = (_Idx - 1) / 2;
            } while (_Top < _Hole);
        }

        // The value is written once at the final hole instead of being swapped at each level.
        _First[_Hole] = *_Val;
    }

    /// <summary>
    /// Copies the 4-byte slots of [_First, _Last) to _Ptr with memmove, so overlapping ranges are
    /// copied correctly, and returns the address just past the last slot written. The byte count is
    /// the slot count times 4, so 5 slots move 20 bytes and the result is _Ptr + 20 bytes.
    /// </summary>
    internal static unsafe carve.mesh.MeshItem** CopyPointerRange(std.BlockVector* a, carve.mesh.MeshItem** _First, carve.mesh.MeshItem** _Last, carve.mesh.MeshItem** _Ptr) {
        void* _Dest = _Ptr;
        void* _Src = _First;
        uint _Count = (uint)((int)((nint)_Last - (nint)_First >> 2) * 4);

        return (carve.mesh.MeshItem**)((nint)memmove(_Dest, _Src, _Count) + (int)_Count);
    }

    /// <summary>
    /// Uses the same triple split as SortEdgeOrder, here for 32-byte face records passed to dve
    /// with the aan predicate. The count is the byte span shifted right by 5, and more than 40
    /// records use the four spaced triples.
    /// </summary>
    internal static unsafe void SortByAanPredicate(std.FaceRecord* _First, std.FaceRecord* _Mid, std.FaceRecord* _Last, carve.geom3d.aan _Pred) {
        nint _Count = (nint)_Last - (nint)_First >> 5;
        if (40 < _Count) {
            uint _Step = (uint)((_Count + 1) / 8);

            int _OneStep = (int)_Step;
            int _2Steps = (int)_Step << 1;

            dve(_First, _First + _OneStep, _First + _2Steps, _Pred);
            dve(_Mid - _OneStep, _Mid, _Mid + _OneStep, _Pred);

            var _LastIter = _Last - _OneStep;
            dve(_Last - _2Steps, _LastIter, _Last, _Pred);
            dve(_First + _OneStep, _Mid, _LastIter, _Pred);
        } else {
            dve(_First, _Mid, _Last, _Pred);
        }
    }

    /// <summary>
    /// Same split as SortByAanPredicate over 32-byte records, with triples handed to dvg and the
    /// aao predicate.
    /// </summary>
    internal static unsafe void SortByAaoPredicate(std.FaceRecord* _First, std.FaceRecord* _Mid, std.FaceRecord* _Last, carve.geom3d.aao _Pred) {
        nint _Count = (nint)_Last - (nint)_First >> 5;
        if (40 < _Count) {
            uint _Step = (uint)((_Count + 1) / 8);

            int _OneStep = (int)_Step;
            int _2Steps = (int)_Step << 1;

            dvg(_First, _First + _OneStep, _First + _2Steps, _Pred);
            dvg(_Mid - _OneStep, _Mid, _Mid + _OneStep, _Pred);

            var _LastIter = _Last - _OneStep;
            dvg(_Last - _2Steps, _LastIter, _Last, _Pred);
            dvg(_First + _OneStep, _Mid, _LastIter, _Pred);
        } else {
            dvg(_First, _Mid, _Last, _Pred);
        }
    }

    /// <summary>
    /// Same split as SortByAanPredicate over 32-byte records, with triples handed to dvi and the
    /// aap predicate.
    /// </summary>
    internal static unsafe void SortByAapPredicate(std.FaceRecord* _First, std.FaceRecord* _Mid, std.FaceRecord* _Last, carve.geom3d.aap _Pred) {
        nint _Count = (nint)_Last - (nint)_First >> 5;
        if (40 < _Count) {
            uint _Step = (uint)((_Count + 1) / 8);

            int _OneStep = (int)_Step;
            int _2Steps = (int)_Step << 1;

            dvi(_First, _First + _OneStep, _First + _2Steps, _Pred);
            dvi(_Mid - _OneStep, _Mid, _Mid + _OneStep, _Pred);

            var _LastIter = _Last - _OneStep;
            dvi(_Last - _2Steps, _LastIter, _Last, _Pred);
            dvi(_First + _OneStep, _Mid, _LastIter, _Pred);
        } else {
            dvi(_First, _Mid, _Last, _Pred);
        }
    }

    /// <summary>
    /// Same split as SortByAanPredicate over 32-byte records, with triples handed to dvk and the
    /// aaq predicate.
    /// </summary>
    internal static unsafe void SortByAaqPredicate(std.FaceRecord* _First, std.FaceRecord* _Mid, std.FaceRecord* _Last, carve.geom3d.aaq _Pred) {
        nint _Count = (nint)_Last - (nint)_First >> 5;
        if (40 < _Count) {
            uint _Step = (uint)((_Count + 1) / 8);

            int _OneStep = (int)_Step;
            int _2Steps = (int)_Step << 1;

            dvk(_First, _First + _OneStep, _First + _2Steps, _Pred);
            dvk(_Mid - _OneStep, _Mid, _Mid + _OneStep, _Pred);

            var _LastIter = _Last - _OneStep;
            dvk(_Last - _2Steps, _LastIter, _Last, _Pred);
            dvk(_First + _OneStep, _Mid, _LastIter, _Pred);
        } else {
            dvk(_First, _Mid, _Last, _Pred);
        }
    }

    /// <summary>
    /// Same split as SortByAanPredicate over 32-byte records, with triples handed to dvm and the
    /// aar predicate.
    /// </summary>
    internal static unsafe void SortByAarPredicate(std.FaceRecord* _First, std.FaceRecord* _Mid, std.FaceRecord* _Last, carve.geom3d.aar _Pred) {
        nint _Count = (nint)_Last - (nint)_First >> 5;
        if (40 < _Count) {
            uint _Step = (uint)((_Count + 1) / 8);

            int _OneStep = (int)_Step;
            int _2Steps = (int)_Step << 1;

            dvm(_First, _First + _OneStep, _First + _2Steps, _Pred);
            dvm(_Mid - _OneStep, _Mid, _Mid + _OneStep, _Pred);

            var _LastIter = _Last - _OneStep;
            dvm(_Last - _2Steps, _LastIter, _Last, _Pred);
            dvm(_First + _OneStep, _Mid, _LastIter, _Pred);
        } else {
            dvm(_First, _Mid, _Last, _Pred);
        }
    }

    /// <summary>
    /// Same split as SortByAanPredicate over 32-byte records, with triples handed to dvo and the
    /// aas predicate.
    /// </summary>
    internal static unsafe void SortByAasPredicate(std.FaceRecord* _First, std.FaceRecord* _Mid, std.FaceRecord* _Last, carve.geom3d.aas _Pred) {
        nint _Count = (nint)_Last - (nint)_First >> 5;
        if (40 < _Count) {
            uint _Step = (uint)((_Count + 1) / 8);

            int _OneStep = (int)_Step;
            int _2Steps = (int)_Step << 1;

            dvo(_First, _First + _OneStep, _First + _2Steps, _Pred);
            dvo(_Mid - _OneStep, _Mid, _Mid + _OneStep, _Pred);

            var _LastIter = _Last - _OneStep;
            dvo(_Last - _2Steps, _LastIter, _Last, _Pred);
            dvo(_First + _OneStep, _Mid, _LastIter, _Pred);
        } else {
            dvo(_First, _Mid, _Last, _Pred);
        }
    }

    /// <summary>
    /// Only sets the root to null, so DestroyOctree on a freshly initialized octree releases
    /// nothing. The same octree pointer is returned.
    /// </summary>
    internal static unsafe carve.csg.Octree* InitOctree(carve.csg.Octree* a) {
        a->@root = null;
        return a;
    }

    /// <summary>
    /// Releases the root node when present: dvx runs on the node first, then the node memory is
    /// deleted. The root field keeps its old value afterwards, so the octree must not be destroyed
    /// twice.
    /// </summary>
    internal static unsafe void DestroyOctree(carve.csg.Octree* a) {
        if ((void*)a->root != null) {
            carve.csg.Octree.Node* _1_Ptr;
            _1_Ptr = (carve.csg.Octree.Node*)a->@root;
            dvx(_1_Ptr);
            delete(_1_Ptr);
        }
    }

    internal static unsafe void ResetOctree(carve.csg.Octree* a) {
    }

    /// <summary>
    /// Builds the octree stored inside the polyhedron at byte offset 184. dwa receives the value at
    /// offset 136, then dwc gets the vector at 80, then dwb the vector at 64, and ResetOctree runs
    /// last. The global anh gets its lowest bit set on the first call, and later calls leave it
    /// unchanged. The result is always true.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool BuildPolyhedronOctree(carve.poly.Polyhedron* a) {
        if ((anh & 1u) == 0u) {
            anh = anh | 1u;
        }

        carve.csg.Octree* _1_This = (carve.csg.Octree*)((nint)a + 184);
        dwa(_1_This, *(carve.geom.at*)((nint)a + 136));
        dwc(_1_This, (std.FaceVector*)((nint)a + 80));
        dwb(_1_This, (std.VectorFaces*)((nint)a + 64));
        ResetOctree(_1_This);
        return true;
    }

    /// <summary>
    /// Passes t as a byte string to avx together with the field at byte offset 32 of the exception,
    /// then returns the same exception pointer.
    /// </summary>
    internal static unsafe carve.exception* ConstructCarveException(carve.exception* a, d.aej* t) {
        avx((std.aw*)((nint)a + 32), (sbyte*)t);
        return a;
    }

    /// <summary>
    /// Copies 16-byte records from [_First, _Last) to _Dest by writing the 32-bit fields at byte
    /// offsets 4, 8 and 12 of each record; the field at offset 0 of each destination record keeps
    /// its old value. Returns the address just past the last record written. The loop stops only
    /// when the source cursor lands exactly on _Last, so the range must be a non-negative multiple
    /// of 16 bytes.
    /// </summary>
    internal static unsafe carve.poly.FaceBlockN* CopyFaces(carve.poly.FaceBlockN* _First, carve.poly.FaceBlockN* _Last, carve.poly.FaceBlockN* _Dest) {
        carve.poly.FaceBlockN* _Next;
        nint _Diff;
        var result = _Dest;
        if (_First != _Last) {
            // _Next starts at byte 12 of the current source record, and _Next - 1 reads byte 8.
            _Next = (carve.poly.FaceBlockN*)((int*)_First + 3);
            // _Diff is the fixed distance from destination to source, so result + _Diff + 4 reads
            // the source's offset-4 field while result advances.
            _Diff = (int)((nint)_First - (nint)_Dest);
            do {
                *(int*)((nint)result + 4) = *(int*)((nint)result + _Diff + 4);
                *(int*)((nint)result + 8) = *((int*)_Next - 1);
                *(int*)((nint)result + 12) = *(int*)_Next;
                result = (carve.poly.FaceBlockN*)((int*)result + 4);
                _Next = (carve.poly.FaceBlockN*)((int*)_Next + 4);
            } while ((nint)_Next - 12 != (nint)_Last);
        }
        return result;
    }

    /// <summary>
    /// Forwards the copy of [_First, _Last) into raw storage at _Ptr to dxf, passing the allocator
    /// at byte offset 12 of the vector, and returns dxf's result.
    /// </summary>
    internal static unsafe std.ListItem* UninitCopyHandles(std.ListItemVector* a, std.ListItem* _First, std.ListItem* _Last, std.ListItem* _Ptr) {
        std._Nonscalar_ptr_iterator_tag _7 = default(std._Nonscalar_ptr_iterator_tag);
        return dxf(_First, _Last, _Ptr, (std.ListItemAllocator*)((nint)a + 12), 0, _7);
    }

    /// <summary>
    /// Move-assigns each 16-byte container from [_First, _Last) onto the matching one at _Dest,
    /// with the same steps as MoveAssignContainer: free the target's buffer, take the source's
    /// three pointers, then null the source. A slot whose target and source share an address is
    /// skipped but still advanced past. Returns _Dest after the last slot, or the original _Dest
    /// for an empty range.
    /// </summary>
    internal static unsafe std.ListItem* MoveRange(std.ListItem* _First, std.ListItem* _Last, std.ListItem* _Dest, std._Nonscalar_ptr_iterator_tag __unnamed003) {
        std.ListItem* _Src;
        if (_First != _Last) {
            _Src = _First;
            do {
                if (_Dest != _Src) {
                    if (_Dest->@_Myfirst != null) {
                        edh((std._Container_base0*)_Dest);
                        delete(_Dest->@_Myfirst);
                    }

                    _Dest->@_Myfirst = null;
                    _Dest->@_Mylast = null;
                    _Dest->@_Myend = null;

                    edi((std._Container_base0*)_Dest, (std._Container_base0*)_Src);

                    _Dest->@_Myfirst = _Src->@_Myfirst;
                    _Dest->@_Mylast = _Src->@_Mylast;
                    _Dest->@_Myend = _Src->@_Myend;

                    _Src->@_Myfirst = null;
                    _Src->@_Mylast = null;
                    _Src->@_Myend = null;
                }
                _Dest = (std.ListItem*)((int*)_Dest + 4);
                _Src = (std.ListItem*)((int*)_Src + 4);
            } while (_Src != _Last);
        }
        return _Dest;
    }

    /// <summary>
    /// Writes ani - 1 into the leading 32-bit field and zeros the three doubles at byte offsets 8,
    /// 16 and 24, then returns the same pointer.
    /// </summary>
    internal static unsafe carve.poly.FaceBlock* ResetVector3(carve.poly.FaceBlock* a) {
        *(int*)a = ani - 1;
        *(double*)((nint)a + 8) = 0d;
        *(double*)((nint)a + 16) = 0d;
        *(double*)((nint)a + 24) = 0d;
        return a;
    }

    /// <summary>
    /// Starts _Pdest as an empty container with three null pointers, then move-assigns _Src into it
    /// through MoveAssignIndexVector, so the target holds no stale pointers when the move begins. A
    /// null _Pdest does nothing. The finally block deletes _Pdest only if the move throws, since
    /// the flag is set true on both normal returns.
    /// </summary>
    internal static unsafe void ConstructElement(std.ListItemAllocator* _Alval, std.ListItem* _Pdest, std.ListItem* _Src) {
        std.ListItem* _Uninit = _Pdest;
        var _1_has_exception = false;
        try {
            if (_Pdest == null) {
                _1_has_exception = true;
                return;
            }

            _Pdest->@_Myfirst = null;
            _Pdest->@_Mylast = null;
            _Pdest->@_Myend = null;

            MoveAssignIndexVector(_Pdest, _Src);

            _1_has_exception = true;
            return;
        }
        finally {
            if (!_1_has_exception) {
                delete(_Uninit, (void*)_Pdest);
            }
        }
    }

    /// <summary>
    /// Compares two 2D points along one axis and breaks ties with the other coordinate. The offset
    /// is axis * 8 bytes, and a - offset + 8 picks the other double, so axis 0 compares x then y
    /// and axis 1 compares y then x. For a = (1, 3) and b = (2, 0), axis 0 gives true, while axis 1
    /// compares 3 &lt; 0 and gives false. Only axis values 0 and 1 stay within the two doubles.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsLessOnAxis(carve.geom.Vec2* a, carve.geom.Vec2* b, int axis) {
        int _1_cond;
        nint _Offset = (nint)(axis << 3);

        if (*(double*)((nint)a + _Offset) < *(double*)((nint)b + _Offset) || *(double*)((nint)a + _Offset) == *(double*)((nint)b + _Offset) && *(double*)((nint)a - _Offset + 8) < *(double*)((nint)b - _Offset + 8)) {
            _1_cond = 1;
        } else {
            _1_cond = 0;
        }
        return (byte)_1_cond != 0;
    }

    /// <summary>
    /// Drops the last 4-byte slot by moving the last pointer at offset 4 back by 4 bytes. Nothing
    /// is destroyed, and an empty vector (first equal to last) is left unchanged.
    /// </summary>
    internal static unsafe void PopBackPointer(std.VectorBase* a) {
        int _Idxlast = *(int*)((nint)a + 4);

        if (*(int*)a != _Idxlast) {
            *(int*)((nint)a + 4) = _Idxlast - 4;
        }
    }

    /// <summary>
    /// Returns the address of element _Pos as the buffer start read from offset 0 plus _Pos * 16
    /// bytes, so _Pos 3 gives start + 48. The caller must keep _Pos within the element count, since
    /// it is not checked.
    /// </summary>
    internal static unsafe std.CrVector* GetElementAt(std.xn* a, uint _Pos) {
        return (std.CrVector*)(nint)((int)(_Pos * 16u) + *(int*)a);
    }

    /// <summary>
    /// Appends the 8-byte pair *_Val, made of two 32-bit fields, and grows storage through dxs when
    /// the vector is full. As in AppendPointer, a _Val inside the vector becomes an index (byte
    /// distance / 8) before growth and is re-read from the current buffer afterwards. Appending one
    /// of the vector's own elements therefore stays correct if dxs moves the storage.
    /// </summary>
    internal static unsafe void AppendPair(std.xz* a, std.PairKey* _Val) {
        int _1;
        if ((((nuint)_Val < (nuint)a->@_Mylast) && ((nuint)a->@_Myfirst <= (nuint)_Val))) {
            _1 = 1;
        } else {
            _1 = 0;
        }
        if ((byte)_1 != 0) {
            var _Off = (nint)_Val - (nint)a->@_Myfirst >> 3;

            if (a->@_Mylast == a->@_Myend) {
                dxs(a, 1u);
            }

            std.PairKey* _Src = (std.PairKey*)((nint)a->@_Myfirst + _Off * 8);
            std.PairKey* _Ptr = (std.PairKey*)a->@_Mylast;

            std.PairKey* _Uninit = _Ptr;
            bool _3_has_exception = false;
            try {
                if (_Ptr != null) {
                    *(int*)_Ptr = *(int*)_Src;
                    *(int*)((nint)_Ptr + 4) = *(int*)((nint)_Src + 4);
                }

                _3_has_exception = true;
            }
            finally {
                if (!_3_has_exception) {
                    delete(_Uninit, (void*)_Ptr);
                }
            }

            // last moves by one pair only after the copy has finished.
            a->@_Mylast = (std.PairKey*)((nint)a->@_Mylast + 8);
        } else {
            if (a->@_Mylast == a->@_Myend) {
                dxs(a, 1u);
            }

            std.PairKey* _Ptr = (std.PairKey*)a->@_Mylast;

            std.PairKey* _Uninit = _Ptr;
            bool _6_has_exception = false;
            try {
                if (_Ptr != null) {
                    *(int*)_Ptr = *(int*)_Val;
                    *(int*)((nint)_Ptr + 4) = *(int*)((nint)_Val + 4);
                }

                _6_has_exception = true;
            }
            finally {
                if (!_6_has_exception) {
                    delete(_Uninit, (void*)_Ptr);
                }
            }

            a->@_Mylast = (std.PairKey*)((nint)a->@_Mylast + 8);
        }
    }

    /// <summary>
    /// Proposes a new capacity in 8-byte elements: the current capacity plus half of it, or 0 when
    /// that sum would exceed 536870911. It returns _Count instead if the proposal is smaller.
    /// Capacity 10 gives 15, so a request of 12 returns 15 and a request of 20 returns 20. Capacity
    /// 0 or 1 proposes no growth, so any larger requested count wins.
    /// </summary>
    internal static unsafe uint GrowCapacity(std.xz* a, uint _Count) {
        var _Ssize = (uint)((int)((nint)a->@_Myend - (nint)a->@_Myfirst) >> 3);
        var _Geometric = _Ssize >> 1;

        uint _Masked;
        // Written as a subtraction so the test cannot wrap around before the sum is formed.
        if (536870911u - _Geometric < _Ssize) {
            _Masked = 0u;
        } else {
            _Masked = _Geometric + _Ssize;
        }

        if (_Masked < _Count) {
            return _Count;
        }

        return _Masked;
    }

    /// <summary>
    /// Has dyg fill _Count pairs starting at _Ptr from *_Pval, using the allocator at byte offset
    /// 12. Returns _Ptr advanced by _Count pairs of 8 bytes each.
    /// </summary>
    internal static unsafe std.PairKey* FillRange(std.xz* a, std.PairKey* _Ptr, uint _Count, std.PairKey* _Pval) {
        std._Nonscalar_ptr_iterator_tag _4 = default(std._Nonscalar_ptr_iterator_tag);
        dyg(_Ptr, _Count, _Pval, (std.zl*)((nint)a + 12), 0, _4);
        return (std.PairKey*)((int*)_Ptr + _Count * 2);
    }

    /// <summary>
    /// Compares the two doubles of each point exactly, with no tolerance, and returns false on the
    /// first coordinate that differs. Under IEEE rules a NaN coordinate makes points unequal, while
    /// 0.0 and -0.0 compare equal.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool ArePointsEqual(carve.geom.Vec2* a, carve.geom.Vec2* b) {
        double* _Left = (double*)a;
        double* _Right = (double*)b;
        for (uint _Idx = 0; _Idx < 2u; _Idx++) {
            if (_Left[_Idx] != _Right[_Idx]) {
                return false;
            }
        }
        return true;
    }

    /// <summary>
    /// Same construction as ConstructCarveException, for a message given as d.kg.
    /// </summary>
    internal static unsafe carve.exception* ConstructKgException(carve.exception* a, d.kg* t) {
        avx((std.aw*)((nint)a + 32), (sbyte*)t);
        return a;
    }

    /// <summary>
    /// Copies both 32-bit fields of *_Src into _Pdest when it is not null. The finally block
    /// deletes _Pdest only if the copy throws, because the flag is set true on both normal returns.
    /// </summary>
    internal static unsafe void ConstructPair(std.zl* _Alval, std.PairKey* _Pdest, std.PairKey* _Src) {
        std.PairKey* _Uninit = _Pdest;
        var _1_has_exception = false;
        try {
            if (_Pdest == null) {
                _1_has_exception = true;
                return;
            }

            *(int*)_Pdest = *(int*)_Src;
            *(int*)((nint)_Pdest + 4) = *(int*)((nint)_Src + 4);

            _1_has_exception = true;
            return;
        }
        finally {
            if (!_1_has_exception) {
                delete(_Uninit, (void*)_Pdest);
            }
        }
    }

    /// <summary>
    /// Hands the copy of [_First, _Last) into raw storage at _Ptr to dyj, with the allocator at
    /// byte offset 12 of the vector, and returns dyj's result.
    /// </summary>
    internal static unsafe std.PairKey* CopyPairRange(std.xz* a, std.PairKey* _First, std.PairKey* _Last, std.PairKey* _Ptr) {
        std._Nonscalar_ptr_iterator_tag _7 = default(std._Nonscalar_ptr_iterator_tag);
        return dyj(_First, _Last, _Ptr, (std.zl*)((nint)a + 12), 0, _7);
    }

    /// <summary>
    /// Writes the two 32-bit fields of *_Val into every 8-byte slot from _First up to _Last; an
    /// empty range writes nothing. Both fields are read again for each slot.
    /// </summary>
    internal static unsafe void FillPairs(std.PairKey* _First, std.PairKey* _Last, std.PairKey* _Val) {
        std.PairKey* _Next;
        var _Dest = _First;
        if (_First != _Last) {
            _Next = (std.PairKey*)((int*)_Val + 1);

            do {
                *(int*)_Dest = *(int*)_Val;
                *(int*)((nint)_Dest + 4) = *(int*)_Next;
                _Dest = (std.PairKey*)((int*)_Dest + 2);
            } while (_Dest != _Last);
        }
    }

    /// <summary>
    /// Copies pairs from [_First, _Last) so that they end at _Dest, walking from the back. This
    /// keeps the copy correct when the ranges overlap and _Dest lies after _Last. Returns the start
    /// of the written range, so three pairs give _Dest - 24 bytes.
    /// </summary>
    internal static unsafe std.PairKey* CopyPairsBackward(std.PairKey* _First, std.PairKey* _Last, std.PairKey* _Dest) {
        std.PairKey* _Tmp;
        _Tmp = _Dest;
        if (_First != _Last) {
            // _Diff is the constant distance between the source and destination cursors, so _Tmp +
            // _Diff + 4 reads the second field of the current source pair.
            var _Diff = (int)((nint)_Last - (nint)_Dest);

            do {
                _Last = (std.PairKey*)((int*)_Last - 2);
                _Tmp = (std.PairKey*)((int*)_Tmp - 2);
                *(int*)_Tmp = *(int*)_Last;
                *(int*)((nint)_Tmp + 4) = *(int*)((nint)_Tmp + _Diff + 4);
            } while (_Last != _First);
        }
        return _Tmp;
    }

    /// <summary>
    /// Same copy of two 32-bit fields into _Pdest as ConstructPair, with the same null check and
    /// delete-on-throw.
    /// </summary>
    internal static unsafe void ConstructPairAt(std.zl* _Alval, std.PairKey* _Pdest, std.PairKey* _Src) {
        void* _Ptr = _Pdest;
        std.PairKey* _Uninit = _Pdest;
        var _1_has_exception = false;
        try {
            if (_Pdest == null) {
                _1_has_exception = true;
                return;
            }

            *(int*)_Pdest = *(int*)_Src;
            *(int*)((nint)_Pdest + 4) = *(int*)((nint)_Src + 4);

            _1_has_exception = true;
            return;
        }
        finally {
            if (!_1_has_exception) {
                delete(_Uninit, _Ptr);
            }
        }
    }

    /// <summary>
    /// Same triple split as the other sort helpers, here for 8-byte pairs handed to dyp with the
    /// order_h_loops_2d predicate. For 41 or more pairs, step = (count + 1) / 8 spaces the four
    /// triples.
    /// </summary>
    internal static unsafe void SortPairs(std.PairKey* _First, std.PairKey* _Mid, std.PairKey* _Last, m.order_h_loops_2d _Pred) {
        var _Count = (nint)_Last - (nint)_First >> 3;
        if (40 < _Count) {
            var _Step = (uint)((_Count + 1) / 8);

            int _OneStep = (int)_Step;
            int _2Steps = (int)_Step * 2;
            std.PairKey* _StepIter = _First + _OneStep;
            var _LastIter = _Last - _OneStep;

            dyp(_First, _StepIter, _First + _2Steps, _Pred);
            dyp(_Mid - _OneStep, _Mid, _Mid + _OneStep, _Pred);
            dyp(_Last - _2Steps, _LastIter, _Last, _Pred);
            dyp(_StepIter, _Mid, _LastIter, _Pred);
        } else {
            dyp(_First, _Mid, _Last, _Pred);
        }
    }

    /// <summary>
    /// Applies matrix A to point b and stores the result in a, reading the matrix in column order:
    /// x' = m0*x + m4*y + m8*z + m12, and likewise for y' and z' with translation in m13 and m14.
    /// The bottom row is not read, so no perspective division takes place. All three results are
    /// computed before a is written, so a and b may be the same vector. With the identity matrix
    /// and m12 = 5, the point (1, 2, 3) becomes (6, 2, 3).
    /// </summary>
    internal static unsafe carve.geom.Vector3* TransformPoint(carve.geom.Vector3* a, carve.math.Matrix* A, carve.geom.Vector3* b) {
        double* m = (double*)A;
        double* v = (double*)b;
        double _1;
        double _2;
        double _3;
        _1 = m[4] * v[1] + m[0] * v[0] + m[8] * v[2] + m[12];
        _2 = m[5] * v[1] + m[1] * v[0] + m[9] * v[2] + m[13];
        _3 = m[6] * v[1] + m[2] * v[0] + m[10] * v[2] + m[14];
        *(double*)a = 0;
        *(double*)((nint)a + 8) = 0;
        *(double*)((nint)a + 16) = 0;
        *(double*)a = _1;
        *(double*)((nint)a + 8) = _2;
        *(double*)((nint)a + 16) = _3;
        return a;
    }

    internal static unsafe void ReleaseNode(std.aet* a) {
        dzf((std.aeu*)a);
    }

    internal static unsafe void ResetInputData(carve.input.Data* a, carve.math.Matrix* b) {
    }

    /// <summary>
    /// Deletes the block whose address is stored as a 32-bit value at byte offset 4.
    /// </summary>
    internal static unsafe void FreeAfd(std.afd* a) {
        delete((void*)*(int*)((nint)a + 4));
    }

    /// <summary>
    /// The node value starts at byte offset 12, after the three 4-byte link fields at offsets 0, 4
    /// and 8 that the link accessors below return.
    /// </summary>
    internal static unsafe std.aev* GetNodeValue(std.afe._Node* _Pnode) {
        return (std.aev*)((nint)_Pnode + 12);
    }

    internal static unsafe void DeallocateVertex(std.ValueSwapper* a, carve.geom.Vector3* _Ptr, uint __unnamed001) {
        delete(_Ptr);
    }

    internal static unsafe void DeallocateNode(std.afg* a, std.afe._Node* _Ptr, uint __unnamed001) {
        delete(_Ptr);
    }

    /// <summary>
    /// Reads the head node address stored at offset 4 of the tree and returns the address of that
    /// node's link at byte 4.
    /// </summary>
    internal static unsafe std.afe._Node** GetHeadLink(std.aeu* a) {
        return (std.afe._Node**)((nint)(*(int*)((nint)a + 4)) + 4);
    }

    /// <summary>
    /// Flag byte at offset 68 of a node.
    /// </summary>
    internal static unsafe sbyte* GetIsNilFlag2(std.afe._Node* _Pnode) {
        return (sbyte*)((nint)_Pnode + 68);
    }

    /// <summary>
    /// Flag byte at offset 69; DestroyTree treats a nonzero value here as the end marker.
    /// </summary>
    internal static unsafe sbyte* GetIsNilFlagAt(std.afe._Node* _Pnode) {
        return (sbyte*)((nint)_Pnode + 69);
    }

    internal static unsafe std.afe._Node** GetLeftLink2(std.afe._Node* _Pnode) {
        return (std.afe._Node**)_Pnode;
    }

    internal static unsafe std.afe._Node** GetRightLink2(std.afe._Node* _Pnode) {
        return (std.afe._Node**)((nint)_Pnode + 4);
    }

    internal static unsafe std.afe._Node** GetParentLink(std.afe._Node* _Pnode) {
        return (std.afe._Node**)((nint)_Pnode + 8);
    }

    /// <summary>
    /// Frees the subtree under _Rootnode. For each node it first recurses into the link at byte 8,
    /// then follows the link at byte 0, runs dzj on the value at byte 12 and deletes the node. Only
    /// the byte-8 side recurses while the other side is walked in a loop, so recursion depth
    /// follows byte-8 links alone. A node whose byte 69 is nonzero ends the walk and is not freed.
    /// </summary>
    internal static unsafe void DestroyTree(std.aeu* a, std.afe._Node* _Rootnode) {
        std.afe._Node* _Pnext = _Rootnode;

        if (*(sbyte*)((nint)_Rootnode + 69) == 0) {
            do {
                DestroyTree(a, *(std.afe._Node**)((nint)_Pnext + 8));

                // The next node is read before the current one is deleted, because its memory is
                // gone afterwards.
                _Pnext = *(std.afe._Node**)_Pnext;
                dzj((std.aey*)((nint)_Rootnode + 12));
                delete(_Rootnode);

                _Rootnode = _Pnext;
            } while (*(sbyte*)((nint)_Pnext + 69) == 0);
        }
    }

    /// <summary>
    /// Forwards the raw copy to eai with the allocator at byte offset 12 of the vector.
    /// </summary>
    internal static unsafe carve.geom.Vector3* UninitCopyVertices(std.adz* a, carve.geom.Vector3* _First, carve.geom.Vector3* _Last, carve.geom.Vector3* _Ptr) {
        std._Nonscalar_ptr_iterator_tag _7 = default(std._Nonscalar_ptr_iterator_tag);
        return eai(_First, _Last, _Ptr, (std.ValueSwapper*)((nint)a + 12), 0, _7);
    }

    /// <summary>
    /// Forwards the raw copy of the handle range to eaj with the allocator at byte offset 12 of the
    /// vector.
    /// </summary>
    internal static unsafe int* UninitCopyInts(std.IntVector* a, std.HandleKey _First, std.HandleKey _Last, int* _Ptr) {
        std._Nonscalar_ptr_iterator_tag _7 = default(std._Nonscalar_ptr_iterator_tag);
        return eaj(_First, _Last, _Ptr, (std.IntAllocator*)((nint)a + 12), _7);
    }

    internal static unsafe std.aev* Identity(std.aev* _Val) {
        return _Val;
    }

    /// <summary>
    /// Destroys the value in place with dzj, the same step DestroyTree applies before freeing a
    /// node.
    /// </summary>
    internal static unsafe void DestroyValue(std.RefSwapper* _Alval, std.aev* _Pdest) {
        dzj((std.aey*)_Pdest);
    }

    /// <summary>
    /// Returns true when the native DLL entry reason is uint.MaxValue, or when the CLR-side reason
    /// differs from uint.MaxValue. Otherwise it returns true only if the entry reason is neither 1
    /// nor 0.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool IsRuntimeActive() {
        if (__native_dllmain_reason == uint.MaxValue) {
            return true;
        }

        if (__native_vcclrit_reason != uint.MaxValue) {
            return true;
        }

        return (__native_dllmain_reason != 1u) && (__native_dllmain_reason != 0u);
    }

    /// <summary>
    /// Reports a second failure raised while handling the primary module-load failure, and carries
    /// both exceptions in the thrown one.
    /// </summary>
    internal static void ThrowNestedException(Exception innerException, Exception nestedException) {
        throw new g.ModuleLoadExceptionHandlerException("A "
                                                      + "nested exception occurred after the primary exception that "
                                                      + "caused the C++ module to fail to load.\n", innerException, nestedException);
    }

    internal static void ThrowModuleLoadException(string errorMessage) {
        throw new g.ModuleLoadException(errorMessage);
    }

    internal static void ThrowModuleLoadException(string errorMessage, Exception innerException) {
        throw new g.ModuleLoadException(errorMessage, innerException);
    }

    internal static void RegisterUninitializer(EventHandler handler) {
        g.ModuleUninitializer._ModuleUninitializer.AddHandler(handler);
    }

    /// <summary>
    /// Builds a managed Guid from the native fields in order: Data1, Data2, Data3 and then the
    /// eight bytes of Data4, so the value matches the native one field by field.
    /// </summary>
    [SecuritySafeCritical]
    internal static unsafe Guid ToGuid(_GUID* guid) {
        var g = new Guid(guid->Data1, guid->Data2, guid->Data3,
             guid->Data4[0], guid->Data4[1], guid->Data4[2], guid->Data4[3],
             guid->Data4[4], guid->Data4[5], guid->Data4[6], guid->Data4[7]);
        return g;
    }

    /// <summary>
    /// Calls GC.KeepAlive on the constant int.MaxValue and returns 0 whatever cookie is passed.
    /// </summary>
    [SecuritySafeCritical]
    internal static unsafe int KeepAliveCookie(void* cookie) {
        GC.KeepAlive(int.MaxValue);
        return 0;
    }

    /// <summary>
    /// True when eat() holds and aow is false, or when eau() holds, aoy is false and the native
    /// startup state is 0; otherwise false.
    /// </summary>
    [SecuritySafeCritical]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool IsStartupComplete() {
        if ((eat() && !aow) || (eau() && !aoy && ((int)__native_startup_state == 0))) {
            return true;
        } else {
            return false;
        }
    }
}
