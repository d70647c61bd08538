/*
 * Low-level helpers that work directly on native memory laid out with 32-bit pointers. One group
 * does double-precision 3D vector math, projects points onto 2D coordinate pairs, and lifts 2D
 * pairs back onto a plane by solving the plane equation for the missing coordinate. A second group
 * manages vector-like containers stored as three ints (begin, end and capacity end) holding 4-byte
 * elements: it copies, moves, grows, appends and releases them, and resets the three fields after
 * freeing. A third group tears down CSG bookkeeping, including linked face-loop lists and hash
 * tables or trees found at fixed offsets inside their owners.
 */
using System.Runtime.InteropServices;

internal partial class NativeCSG
{
	/// <summary>
	/// Writes left × right into result, reading components at offsets 0, 8 and 16. All three
	/// components go into locals before anything is written, so result may be the same memory as
	/// left or right. Example: (1,0,0) × (0,1,0) gives x = 0·0 − 0·1 = 0, y = 0·0 − 1·0 = 0, z =
	/// 1·1 − 0·0 = 1, so (0,0,1).
	/// </summary>
	internal unsafe static carve.geom.Vector3* CrossVec3(carve.geom.Vector3* result, carve.geom.Vector3* left, carve.geom.Vector3* right)
	{
		double x = *(double*)((nint)right + 16) * *(double*)((nint)left + 8) - *(double*)((nint)left + 16) * *(double*)((nint)right + 8);
		double y = -(*(double*)((nint)right + 16) * *(double*)left - *(double*)((nint)left + 16) * *(double*)right);
		double z = *(double*)((nint)right + 8) * *(double*)left - *(double*)right * *(double*)((nint)left + 8);
		*(double*)result = 0.0;
		*(double*)((nint)result + 8) = 0.0;
		*(double*)((nint)result + 16) = 0.0;
		*(double*)result = x;
		*(double*)((nint)result + 8) = y;
		*(double*)((nint)result + 16) = z;
		return result;
	}

	/// <summary>
	/// Projects a 3D point to the pair (z, y). EvalPlaneXFromYZ reads its 2D point in this same
	/// order, so that method undoes this projection for points on a plane.
	/// </summary>
	internal unsafe static carve.geom.Vec2* ToVec2ZY(carve.geom.Vec2* result, carve.geom.Vector3* vector)
	{
		double first = *(double*)((nint)vector + 16);
		double second = *(double*)((nint)vector + 8);
		*(double*)result = 0.0;
		*(double*)((nint)result + 8) = 0.0;
		*(double*)result = first;
		*(double*)((nint)result + 8) = second;
		return result;
	}

	/// <summary>
	/// Projects to (x, z), the order EvalPlaneYFromXZ reads back.
	/// </summary>
	internal unsafe static carve.geom.Vec2* ToVec2XZ(carve.geom.Vec2* result, carve.geom.Vector3* vector)
	{
		double first = *(double*)vector;
		double second = *(double*)((nint)vector + 16);
		*(double*)result = 0.0;
		*(double*)((nint)result + 8) = 0.0;
		*(double*)result = first;
		*(double*)((nint)result + 8) = second;
		return result;
	}

	/// <summary>
	/// Projects to (y, x), the order EvalPlaneZFromXY reads back.
	/// </summary>
	internal unsafe static carve.geom.Vec2* ToVec2YX(carve.geom.Vec2* result, carve.geom.Vector3* vector)
	{
		double first = *(double*)((nint)vector + 8);
		double second = *(double*)vector;
		*(double*)result = 0.0;
		*(double*)((nint)result + 8) = 0.0;
		*(double*)result = first;
		*(double*)((nint)result + 8) = second;
		return result;
	}

	/// <summary>
	/// Projects to (y, z), the order EvalPlaneXFromZY reads back.
	/// </summary>
	internal unsafe static carve.geom.Vec2* ToVec2YZ(carve.geom.Vec2* result, carve.geom.Vector3* vector)
	{
		double first = *(double*)((nint)vector + 8);
		double second = *(double*)((nint)vector + 16);
		*(double*)result = 0.0;
		*(double*)((nint)result + 8) = 0.0;
		*(double*)result = first;
		*(double*)((nint)result + 8) = second;
		return result;
	}

	/// <summary>
	/// Projects to (z, x), the order EvalPlaneYFromZX reads back.
	/// </summary>
	internal unsafe static carve.geom.Vec2* ToVec2ZX(carve.geom.Vec2* result, carve.geom.Vector3* vector)
	{
		double first = *(double*)((nint)vector + 16);
		double second = *(double*)vector;
		*(double*)result = 0.0;
		*(double*)((nint)result + 8) = 0.0;
		*(double*)result = first;
		*(double*)((nint)result + 8) = second;
		return result;
	}

	/// <summary>
	/// Projects to (x, y), the order EvalPlaneZFromYX reads back.
	/// </summary>
	internal unsafe static carve.geom.Vec2* ToVec2XY(carve.geom.Vec2* result, carve.geom.Vector3* vector)
	{
		double first = *(double*)vector;
		double second = *(double*)((nint)vector + 8);
		*(double*)result = 0.0;
		*(double*)((nint)result + 8) = 0.0;
		*(double*)result = first;
		*(double*)((nint)result + 8) = second;
		return result;
	}

	/// <summary>
	/// Treats the plane as doubles a, b, c, d at offsets 0, 8, 16 and 24, with a·x + b·y + c·z + d
	/// = 0. The 2D point is read as (z, y), and the method solves x = −(b·y + d + c·z)/a. If a is
	/// zero, IEEE division gives an infinite or NaN x.
	/// </summary>
	internal unsafe static carve.geom.Vector3* EvalPlaneXFromYZ(carve.geom.Vector3* result, carve.geom.Vec2* point, carve.geom.Plane* plane)
	{
		double x = -((*(double*)((nint)plane + 8) * *(double*)((nint)point + 8) + *(double*)((nint)plane + 24) + *(double*)((nint)plane + 16) * *(double*)point) / *(double*)plane);
		double y = *(double*)((nint)point + 8);
		double z = *(double*)point;
		*(double*)result = 0.0;
		*(double*)((nint)result + 8) = 0.0;
		*(double*)((nint)result + 16) = 0.0;
		*(double*)result = x;
		*(double*)((nint)result + 8) = y;
		*(double*)((nint)result + 16) = z;
		return result;
	}

	/// <summary>
	/// Reads the point as (x, z) and solves y = −(a·x + d + c·z)/b. A zero b gives an infinite or
	/// NaN y. Example: plane (0,1,0,−2) with point (5,7) gives (5, 2, 7).
	/// </summary>
	internal unsafe static carve.geom.Vector3* EvalPlaneYFromXZ(carve.geom.Vector3* result, carve.geom.Vec2* point, carve.geom.Plane* plane)
	{
		double x = *(double*)point;
		double y = -((*(double*)point * *(double*)plane + *(double*)((nint)plane + 24) + *(double*)((nint)plane + 16) * *(double*)((nint)point + 8)) / *(double*)((nint)plane + 8));
		double z = *(double*)((nint)point + 8);
		*(double*)result = 0.0;
		*(double*)((nint)result + 8) = 0.0;
		*(double*)((nint)result + 16) = 0.0;
		*(double*)result = x;
		*(double*)((nint)result + 8) = y;
		*(double*)((nint)result + 16) = z;
		return result;
	}

	/// <summary>
	/// Reads the point as (y, x), the reverse of its name, and solves z = −(a·x + d + b·y)/c. This
	/// inverts ToVec2YX.
	/// </summary>
	internal unsafe static carve.geom.Vector3* EvalPlaneZFromXY(carve.geom.Vector3* result, carve.geom.Vec2* point, carve.geom.Plane* plane)
	{
		double x = *(double*)((nint)point + 8);
		double y = *(double*)point;
		double z = -((*(double*)plane * *(double*)((nint)point + 8) + *(double*)((nint)plane + 24) + *(double*)((nint)plane + 8) * *(double*)point) / *(double*)((nint)plane + 16));
		*(double*)result = 0.0;
		*(double*)((nint)result + 8) = 0.0;
		*(double*)((nint)result + 16) = 0.0;
		*(double*)result = x;
		*(double*)((nint)result + 8) = y;
		*(double*)((nint)result + 16) = z;
		return result;
	}

	/// <summary>
	/// Reads the point as (y, z) and solves for x with divisor a. This inverts ToVec2YZ.
	/// </summary>
	internal unsafe static carve.geom.Vector3* EvalPlaneXFromZY(carve.geom.Vector3* result, carve.geom.Vec2* point, carve.geom.Plane* plane)
	{
		double x = -((*(double*)((nint)plane + 8) * *(double*)point + *(double*)((nint)plane + 24) + *(double*)((nint)plane + 16) * *(double*)((nint)point + 8)) / *(double*)plane);
		double y = *(double*)point;
		double z = *(double*)((nint)point + 8);
		*(double*)result = 0.0;
		*(double*)((nint)result + 8) = 0.0;
		*(double*)((nint)result + 16) = 0.0;
		*(double*)result = x;
		*(double*)((nint)result + 8) = y;
		*(double*)((nint)result + 16) = z;
		return result;
	}

	/// <summary>
	/// Reads the point as (z, x) and solves for y with divisor b. This inverts ToVec2ZX.
	/// </summary>
	internal unsafe static carve.geom.Vector3* EvalPlaneYFromZX(carve.geom.Vector3* result, carve.geom.Vec2* point, carve.geom.Plane* plane)
	{
		double x = *(double*)((nint)point + 8);
		double y = -((*(double*)plane * *(double*)((nint)point + 8) + *(double*)((nint)plane + 24) + *(double*)((nint)plane + 16) * *(double*)point) / *(double*)((nint)plane + 8));
		double z = *(double*)point;
		*(double*)result = 0.0;
		*(double*)((nint)result + 8) = 0.0;
		*(double*)((nint)result + 16) = 0.0;
		*(double*)result = x;
		*(double*)((nint)result + 8) = y;
		*(double*)((nint)result + 16) = z;
		return result;
	}

	/// <summary>
	/// Reads the point as (x, y) and solves for z with divisor c. This inverts ToVec2XY.
	/// </summary>
	internal unsafe static carve.geom.Vector3* EvalPlaneZFromYX(carve.geom.Vector3* result, carve.geom.Vec2* point, carve.geom.Plane* plane)
	{
		double x = *(double*)point;
		double y = *(double*)((nint)point + 8);
		double z = -((*(double*)point * *(double*)plane + *(double*)((nint)plane + 24) + *(double*)((nint)plane + 8) * *(double*)((nint)point + 8)) / *(double*)((nint)plane + 16));
		*(double*)result = 0.0;
		*(double*)((nint)result + 8) = 0.0;
		*(double*)((nint)result + 16) = 0.0;
		*(double*)result = x;
		*(double*)((nint)result + 8) = y;
		*(double*)((nint)result + 16) = z;
		return result;
	}

	internal unsafe static carve.geom.Vec2* ZeroVec2(carve.geom.Vec2* result)
	{
		*(double*)result = 0.0;
		*(double*)((nint)result + 8) = 0.0;
		return result;
	}

	/// <summary>
	/// Releases a container made of three ints: begin pointer, end pointer and capacity end.
	/// Nothing is freed when begin is zero. The fields are zeroed in every case, so a second call
	/// does nothing and the container reads as empty.
	/// </summary>
	internal unsafe static void ReleaseFaceStorage(std.VectorProxy* vector)
	{
		if (*(int*)vector != 0)
		{
			edh((std._Container_base0*)vector);
			delete((void*)*(int*)vector);
		}
		*(int*)vector = 0;
		*(int*)((nint)vector + 4) = 0;
		*(int*)((nint)vector + 8) = 0;
	}

	/// <summary>
	/// Puts a vector in the empty state (all three pointers zero) without touching any old storage.
	/// Anything it pointed to before is not freed here.
	/// </summary>
	internal unsafe static std.ListItem* InitEmptyIndexVector(std.ListItem* vector)
	{
		*(int*)vector = 0;
		*(int*)((nint)vector + 4) = 0;
		*(int*)((nint)vector + 8) = 0;
		return vector;
	}

	internal unsafe static void ReleaseIndexStorage(std.ListItem* vector)
	{
		if (*(int*)vector != 0)
		{
			edh((std._Container_base0*)vector);
			delete((void*)*(int*)vector);
		}
		*(int*)vector = 0;
		*(int*)((nint)vector + 4) = 0;
		*(int*)((nint)vector + 8) = 0;
	}

	/// <summary>
	/// Returns an iterator holding the begin pointer. CopyEndIndex below returns the end pointer.
	/// Together they bound the live elements.
	/// </summary>
	internal unsafe static std.IndexRef* CopyBeginIndex(std.ListItem* vector, std.IndexRef* result)
	{
		*(int*)result = *(int*)vector;
		return result;
	}

	internal unsafe static std.IndexRef* CopyEndIndex(std.ListItem* vector, std.IndexRef* result)
	{
		*(int*)result = *(int*)((nint)vector + 4);
		return result;
	}

	internal unsafe static void ReleaseFaceListStorage(std.VectorProxy* vector)
	{
		if (*(int*)vector != 0)
		{
			edh((std._Container_base0*)vector);
			delete((void*)*(int*)vector);
		}
		*(int*)vector = 0;
		*(int*)((nint)vector + 4) = 0;
		*(int*)((nint)vector + 8) = 0;
	}

	internal unsafe static void ReleaseIndexListStorage(std.ListItem* vector)
	{
		if (*(int*)vector != 0)
		{
			edh((std._Container_base0*)vector);
			delete((void*)*(int*)vector);
		}
		*(int*)vector = 0;
		*(int*)((nint)vector + 4) = 0;
		*(int*)((nint)vector + 8) = 0;
	}

	/// <summary>
	/// Frees the pointer array with delete. The allocator and element count are not consulted.
	/// </summary>
	internal unsafe static void DeallocateFacePointers(std.FaceAllocator3* allocator, carve.poly.FaceBlock** _Ptr, uint count)
	{
		delete((void*)_Ptr);
	}

	internal unsafe static void DeallocateFnPointers(std.FnAllocator* allocator, carve.poly.FaceBlockN** _Ptr, uint count)
	{
		delete((void*)_Ptr);
	}

	/// <summary>
	/// Sets all three components to 0.0 and returns the same pointer, so it can be used inline.
	/// </summary>
	internal unsafe static carve.geom.Vector3* ZeroVec3(carve.geom.Vector3* result)
	{
		*(double*)result = 0.0;
		*(double*)((nint)result + 8) = 0.0;
		*(double*)((nint)result + 16) = 0.0;
		*(double*)result = 0.0;
		*(double*)((nint)result + 8) = 0.0;
		*(double*)((nint)result + 16) = 0.0;
		return result;
	}

	/// <summary>
	/// Component-wise left − right. Each component reads and writes only its own offset, so result
	/// may be the same memory as either input.
	/// </summary>
	internal unsafe static carve.geom.Vector3* SubtractVec3(carve.geom.Vector3* result, carve.geom.Vector3* left, carve.geom.Vector3* right)
	{
		*(double*)result = *(double*)left - *(double*)right;
		*(double*)((nint)result + 8) = *(double*)((nint)left + 8) - *(double*)((nint)right + 8);
		*(double*)((nint)result + 16) = *(double*)((nint)left + 16) - *(double*)((nint)right + 16);
		return result;
	}

	/// <summary>
	/// Returns x·x' + y·y' + z·z'. The added 0.0 does not change the value.
	/// </summary>
	internal unsafe static double DotVec3(carve.geom.Vector3* left, carve.geom.Vector3* right)
	{
		double dot = *(double*)((nint)left + 8) * *(double*)((nint)right + 8) + (*(double*)left * *(double*)right + 0.0) + *(double*)((nint)left + 16) * *(double*)((nint)right + 16);
		return dot;
	}

	/// <summary>
	/// Returns the address of slot index in the 4-byte pointer array whose begin is stored at
	/// offset 4 of face. Example: index 3 gives begin + 12. There is no bounds check.
	/// </summary>
	internal unsafe static carve.poly.FaceBlock** GetFaceAt(carve.poly.PolyFace* face, uint index)
	{
		return (carve.poly.FaceBlock**)((int)(index * 4u) + *(int*)((nint)face + 4));
	}

	/// <summary>
	/// Same as GetFaceAt, but for the array whose begin is stored at offset 20 of face.
	/// </summary>
	internal unsafe static carve.poly.FaceBlockN** GetFnAt(carve.poly.PolyFace* face, uint index)
	{
		return (carve.poly.FaceBlockN**)((int)(index * 4u) + *(int*)((nint)face + 20));
	}

	/// <summary>
	/// Copy-assigns one face-pointer vector into another and returns target. Which path runs
	/// depends on how the source count compares with the target's size and capacity.
	/// </summary>
	internal unsafe static std.VectorProxy* AssignFaceVector(std.VectorProxy* target, std.VectorProxy* _Right)
	{
		// Self-assignment is skipped, since the memmove and delete paths below would otherwise act
		// on the source's own storage.
		if ((nint)target != (nint)_Right)
		{
			edh((std._Container_base0*)target);
			int sourceEnd = *(int*)((nint)_Right + 4);
			int sourceBegin = *(int*)_Right;
			// Byte distance shifted right by 2 gives the element count, for example 12 bytes gives
			// 3 pointers.
			int sourceCount = sourceEnd - sourceBegin >> 2;
			// An empty source hands off to TidyFaceVector instead of copying zero bytes.
			if (sourceCount == 0)
			{
				TidyFaceVector(target);
			}
			else
			{
				int targetBegin = *(int*)target;
				int targetCount = *(int*)((nint)target + 4) - targetBegin >> 2;
				// The source fits inside the current size. Everything is copied over the existing
				// elements, and end is set to begin + count·4.
				if ((uint)sourceCount <= (uint)targetCount)
				{
					memmove((void*)targetBegin, (void*)sourceBegin, (uint)(sourceEnd - sourceBegin >> 2 << 2));
					*(int*)((nint)target + 4) = (*(int*)((nint)_Right + 4) - *(int*)_Right >> 2) * 4 + *(int*)target;
				}
				else if ((uint)sourceCount <= (uint)(*(int*)((nint)target + 8) - targetBegin >> 2))
				{
					// The source fits in capacity but is longer than the current size. Example:
					// target size 2, capacity 5, source 4. The first 2 source elements overwrite
					// the target's existing slots, then the remaining 2 (8 bytes, from middle) are
					// appended after the old end, and end moves 8 bytes further.
					carve.poly.FaceBlock** middle = (carve.poly.FaceBlock**)(targetCount * 4 + sourceBegin);
					CopyFaceRange((carve.poly.FaceBlock**)sourceBegin, middle, (carve.poly.FaceBlock**)targetBegin);
					carve.poly.FaceBlock** targetEnd = (carve.poly.FaceBlock**)*(int*)((nint)target + 4);
					uint tailSize = (uint)((*(int*)((nint)_Right + 4) - (int)middle >> 2) * 4);
					*(int*)((nint)target + 4) = (int)((nint)memmove((void*)targetEnd, (void*)middle, tailSize) + (int)tailSize);
				}
				else
				{
					// The source is larger than capacity. The old block is freed, then
					// BuyFaceVector allocates newCount slots, and the copy happens only if it
					// reports success.
					if (targetBegin != 0)
					{
						delete((void*)targetBegin);
					}
					uint newCount = (uint)(*(int*)((nint)_Right + 4) - *(int*)_Right >> 2);
					if (BuyFaceVector(target, newCount))
					{
						*(int*)((nint)target + 4) = (int)CopyFaceRangeTo(target, (carve.poly.FaceBlock**)*(int*)_Right, (carve.poly.FaceBlock**)*(int*)((nint)_Right + 4), (carve.poly.FaceBlock**)*(int*)target);
					}
				}
			}
		}
		return target;
	}

	/// <summary>
	/// Releases a CrVector with the same begin, end and capacity handling as ReleaseFaceStorage.
	/// </summary>
	internal unsafe static void ReleaseCrStorage(std.CrVector* vector)
	{
		if (*(int*)vector != 0)
		{
			edh((std._Container_base0*)vector);
			delete((void*)*(int*)vector);
		}
		*(int*)vector = 0;
		*(int*)((nint)vector + 4) = 0;
		*(int*)((nint)vector + 8) = 0;
	}

	/// <summary>
	/// Move-assigns: frees target's storage, runs edi on both container bases, takes over the
	/// source's three pointers and zeroes the source. The zeroed source frees nothing when it is
	/// later released, so the block has a single owner.
	/// </summary>
	internal unsafe static void MoveAssignCrVector(std.CrVector* target, std.CrVector* _Right)
	{
		if ((nint)target != (nint)_Right)
		{
			if (*(int*)target != 0)
			{
				edh((std._Container_base0*)target);
				delete((void*)*(int*)target);
			}
			*(int*)target = 0;
			*(int*)((nint)target + 4) = 0;
			*(int*)((nint)target + 8) = 0;
			edi((std._Container_base0*)target, (std._Container_base0*)_Right);
			*(int*)target = *(int*)_Right;
			*(int*)((nint)target + 4) = *(int*)((nint)_Right + 4);
			*(int*)((nint)target + 8) = *(int*)((nint)_Right + 8);
			*(int*)_Right = 0;
			*(int*)((nint)_Right + 4) = 0;
			*(int*)((nint)_Right + 8) = 0;
		}
	}

	/// <summary>
	/// Frees the point array with delete. The allocator and count are not consulted.
	/// </summary>
	internal unsafe static void DeallocatePointPointers(std.PointAllocator* allocator, carve.geom.Vec2* _Ptr, uint count)
	{
		delete((void*)_Ptr);
	}

	/// <summary>
	/// Returns the new capacity, in 4-byte elements, to request when growing to at least _Count. It
	/// tries capacity + capacity/2 and uses _Count when that is larger. Example: capacity 10 gives
	/// 15; with _Count 20 it returns 20.
	/// </summary>
	internal unsafe static uint CalculateGrowth(std.ListItem* vector, uint _Count)
	{
		uint capacity = (uint)(*(int*)((nint)vector + 8) - *(int*)vector >> 2);
		uint half = capacity >> 1;
		uint grown;
		// If adding half would pass 1073741823 elements, grown becomes 0, so the result falls back
		// to _Count.
		if (1073741823u - half < capacity)
		{
			grown = 0u;
		}
		else
		{
			grown = half + capacity;
		}
		uint result = grown;
		if (grown < _Count)
		{
			result = _Count;
		}
		return result;
	}

	/// <summary>
	/// Writes the pointer value *_Pval into _Count consecutive 4-byte slots starting at _Ptr, and
	/// returns the address just past the last slot. With _Count zero nothing is written and _Ptr is
	/// returned.
	/// </summary>
	internal unsafe static carve.poly.FaceBlockN** UninitFillFn(std.ListItem* vector, carve.poly.FaceBlockN** _Ptr, uint _Count, carve.poly.FaceBlockN** _Pval)
	{
		uint remaining = _Count;
		carve.poly.FaceBlockN** current = _Ptr;
		if (0u < _Count)
		{
			do
			{
				*(int*)current = *(int*)_Pval;
				remaining -= 1u;
				current = (carve.poly.FaceBlockN**)((nint)current + 4);
			}
			while (remaining > 0u);
		}
		return (carve.poly.FaceBlockN**)((int)(_Count * 4u) + (nint)_Ptr);
	}

	/// <summary>
	/// Iterator inequality that compares only the 4-byte value at offset 0.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsNotEqualIntHandle(std.IntHandle* handle, std.IntHandle* _Right)
	{
		return *(int*)handle != *(int*)_Right;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsNotEqualIntHandleB(std.IntHandleB* handle, std.IntHandleB* _Right)
	{
		return *(int*)handle != *(int*)_Right;
	}

	/// <summary>
	/// Returns an iterator holding the CrVector's begin pointer. CopyEndCr below returns its end
	/// pointer.
	/// </summary>
	internal unsafe static std.CrRef* CopyBeginCr(std.CrVector* vector, std.CrRef* result)
	{
		*(int*)result = *(int*)vector;
		return result;
	}

	internal unsafe static std.CrRef* CopyEndCr(std.CrVector* vector, std.CrRef* result)
	{
		*(int*)result = *(int*)((nint)vector + 4);
		return result;
	}

	/// <summary>
	/// Fills only the message string at offset 32 from text. Other fields of error are left as they
	/// are.
	/// </summary>
	internal unsafe static carve.exception* InitException(carve.exception* error, d.MessageText* text)
	{
		AssignString((std.NativeString*)((nint)error + 32), (sbyte*)text);
		return error;
	}

	/// <summary>
	/// Returns true when the vector stored at offset 72 has squared length at least Epsilon², so
	/// true means not near zero. Squares are compared to avoid a square root. A NaN component makes
	/// the comparison false, which yields true.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsNearZeroVertexData(carve.geom.VertexData* data)
	{
		double x = *(double*)((nint)data + 72);
		double y = *(double*)((nint)data + 72 + 8);
		double z = *(double*)((nint)data + 72 + 16);
		double lengthSquared = x * x + 0.0 + y * y + z * z;
		double epsilon = Epsilon;
		return !(lengthSquared < epsilon * epsilon);
	}

	/// <summary>
	/// Moves the bytes of [_First, _Last) to _Dest and returns the address just past the copied
	/// block. memmove allows the ranges to overlap.
	/// </summary>
	internal unsafe static carve.poly.FaceBlock** CopyFaceRange(carve.poly.FaceBlock** _First, carve.poly.FaceBlock** _Last, carve.poly.FaceBlock** _Dest)
	{
		uint size = (uint)(int)(((nint)_Last - (nint)_First >> 2) * 4);
		memmove((void*)_Dest, (void*)_First, size);
		return (carve.poly.FaceBlock**)((int)size + (nint)_Dest);
	}

	/// <summary>
	/// Same move as CopyFaceRange, used when filling a vector's storage. The vector argument is not
	/// read. AssignFaceVector uses the return value as the new end pointer.
	/// </summary>
	internal unsafe static carve.poly.FaceBlock** CopyFaceRangeTo(std.VectorProxy* vector, carve.poly.FaceBlock** _First, carve.poly.FaceBlock** _Last, carve.poly.FaceBlock** _Ptr)
	{
		uint size = (uint)(int)(((nint)_Last - (nint)_First >> 2) * 4);
		return (carve.poly.FaceBlock**)((nint)memmove((void*)_Ptr, (void*)_First, size) + (int)size);
	}

	internal unsafe static carve.poly.FaceBlock** CopyFaceRangeInto(std.VectorProxy* vector, carve.poly.FaceBlock** _First, carve.poly.FaceBlock** _Last, carve.poly.FaceBlock** _Ptr)
	{
		uint size = (uint)(int)(((nint)_Last - (nint)_First >> 2) * 4);
		return (carve.poly.FaceBlock**)((nint)memmove((void*)_Ptr, (void*)_First, size) + (int)size);
	}

	/// <summary>
	/// Copies the pointer at _Src into _Pdest unless _Pdest is null.
	/// </summary>
	internal unsafe static void ConstructFacePtr(std.FaceAllocator3* _Alval, carve.poly.FaceBlock** _Pdest, carve.poly.FaceBlock** _Src)
	{
		carve.poly.FaceBlock** target = _Pdest;
		void* place = (void*)_Pdest;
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
			// The flag is set only after the copy finishes, so this delete runs only if the copy
			// threw.
			if (!constructed)
			{
				delete((void*)target, place);
			}
		}
	}

	/// <summary>
	/// Forwards to UninitializedMovePoints with the allocator stored at offset 12 of the vector and
	/// a non-scalar iterator tag.
	/// </summary>
	internal unsafe static carve.geom.Vec2* UninitCopyPoints(std.CrVector* vector, carve.geom.Vec2* _First, carve.geom.Vec2* _Last, carve.geom.Vec2* _Ptr)
	{
		std._Nonscalar_ptr_iterator_tag tag = default(std._Nonscalar_ptr_iterator_tag);
		return UninitializedMovePoints(_First, _Last, _Ptr, (std.PointAllocator*)((nint)vector + 12), 0, tag);
	}

	internal unsafe static carve.poly.FaceBlockN** CopyFnRangeTo(std.ListItem* vector, carve.poly.FaceBlockN** _First, carve.poly.FaceBlockN** _Last, carve.poly.FaceBlockN** _Ptr)
	{
		uint size = (uint)(int)(((nint)_Last - (nint)_First >> 2) * 4);
		return (carve.poly.FaceBlockN**)((nint)memmove((void*)_Ptr, (void*)_First, size) + (int)size);
	}

	/// <summary>
	/// Copies [_First, _Last) so that it ends at _Dest, and returns the new start. Example: 3
	/// pointers (12 bytes) with _Dest = D land at D − 12 and return D − 12.
	/// </summary>
	internal unsafe static carve.poly.FaceBlockN** CopyFnRangeBackward(carve.poly.FaceBlockN** _First, carve.poly.FaceBlockN** _Last, carve.poly.FaceBlockN** _Dest)
	{
		uint size = (uint)(int)(((nint)_Last - (nint)_First >> 2) * 4);
		carve.poly.FaceBlockN** start = (carve.poly.FaceBlockN**)((nint)_Dest - (int)size);
		memmove((void*)start, (void*)_First, size);
		return start;
	}

	/// <summary>
	/// Move-assigns index vectors with the same free, steal and zero sequence as
	/// MoveAssignCrVector.
	/// </summary>
	internal unsafe static void MoveAssignIndexVector(std.ListItem* target, std.ListItem* _Right)
	{
		if ((nint)target != (nint)_Right)
		{
			if (*(int*)target != 0)
			{
				edh((std._Container_base0*)target);
				delete((void*)*(int*)target);
			}
			*(int*)target = 0;
			*(int*)((nint)target + 4) = 0;
			*(int*)((nint)target + 8) = 0;
			edi((std._Container_base0*)target, (std._Container_base0*)_Right);
			*(int*)target = *(int*)_Right;
			*(int*)((nint)target + 4) = *(int*)((nint)_Right + 4);
			*(int*)((nint)target + 8) = *(int*)((nint)_Right + 8);
			*(int*)_Right = 0;
			*(int*)((nint)_Right + 4) = 0;
			*(int*)((nint)_Right + 8) = 0;
		}
	}

	/// <summary>
	/// Appends one face pointer, growing capacity by at least one slot when end has reached
	/// capacity end.
	/// </summary>
	internal unsafe static void PushBackFace(std.VectorProxy* vector, carve.poly.FaceBlock** _Val)
	{
		uint end = (uint)*(int*)((nint)vector + 4);
		// Detects whether _Val points into this vector's own storage (begin ≤ _Val < end).
		bool inside = !((nuint)(nint)_Val >= end) && !((uint)*(int*)vector > (nuint)(nint)_Val);
		if (inside)
		{
			// The element index is saved before reserving, because ReserveFaceVector may move the
			// storage and leave _Val pointing at freed memory. The source is then found again from
			// the index in the new block.
			nint index = (nint)_Val - *(int*)vector >> 2;
			if ((int)end == *(int*)((nint)vector + 8))
			{
				ReserveFaceVector(vector, 1u);
			}
			carve.poly.FaceBlock** source = (carve.poly.FaceBlock**)(index * 4 + *(int*)vector);
			carve.poly.FaceBlock** slot = (carve.poly.FaceBlock**)*(int*)((nint)vector + 4);
			bool constructed = false;
			try
			{
				// The value is written only when the slot is non-null. End advances by 4 bytes
				// either way.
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
					delete((void*)slot, (void*)slot);
				}
			}
			*(int*)((nint)vector + 4) = *(int*)((nint)vector + 4) + 4;
		}
		else
		{
			// _Val is outside the vector, so it stays valid after a reallocation and is read
			// directly.
			if ((int)end == *(int*)((nint)vector + 8))
			{
				ReserveFaceVector(vector, 1u);
			}
			carve.poly.FaceBlock** slot = (carve.poly.FaceBlock**)*(int*)((nint)vector + 4);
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
					delete((void*)slot, (void*)slot);
				}
			}
			*(int*)((nint)vector + 4) = *(int*)((nint)vector + 4) + 4;
		}
	}

	/// <summary>
	/// The same append logic as PushBackFace for FaceBlockN pointers, reserving through
	/// ReserveIndexVector.
	/// </summary>
	internal unsafe static void PushBackFn(std.ListItem* vector, carve.poly.FaceBlockN** _Val)
	{
		uint end = (uint)*(int*)((nint)vector + 4);
		bool inside = !((nuint)(nint)_Val >= end) && !((uint)*(int*)vector > (nuint)(nint)_Val);
		if (inside)
		{
			nint index = (nint)_Val - *(int*)vector >> 2;
			if ((int)end == *(int*)((nint)vector + 8))
			{
				ReserveIndexVector(vector, 1u);
			}
			carve.poly.FaceBlockN** source = (carve.poly.FaceBlockN**)(index * 4 + *(int*)vector);
			carve.poly.FaceBlockN** slot = (carve.poly.FaceBlockN**)*(int*)((nint)vector + 4);
			bool constructed = false;
			try
			{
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
					delete((void*)slot, (void*)slot);
				}
			}
			*(int*)((nint)vector + 4) = *(int*)((nint)vector + 4) + 4;
		}
		else
		{
			if ((int)end == *(int*)((nint)vector + 8))
			{
				ReserveIndexVector(vector, 1u);
			}
			carve.poly.FaceBlockN** slot = (carve.poly.FaceBlockN**)*(int*)((nint)vector + 4);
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
					delete((void*)slot, (void*)slot);
				}
			}
			*(int*)((nint)vector + 4) = *(int*)((nint)vector + 4) + 4;
		}
	}

	/// <summary>
	/// Divides each component in place by the Euclidean length and returns the same pointer.
	/// Example: (3,4,0) becomes (0.6,0.8,0). A zero vector divides 0 by 0 and becomes NaN.
	/// </summary>
	internal unsafe static carve.geom.Vector3* NormalizeVec3(carve.geom.Vector3* vector)
	{
		double x = *(double*)vector;
		double y = *(double*)((nint)vector + 8);
		double z = *(double*)((nint)vector + 16);
		double lengthSquared = x * x + 0.0 + y * y + z * z;
		double length = System.Math.Sqrt(lengthSquared);
		*(double*)vector = *(double*)vector / length;
		*(double*)((nint)vector + 8) = *(double*)((nint)vector + 8) / length;
		*(double*)((nint)vector + 16) = *(double*)((nint)vector + 16) / length;
		return vector;
	}

	internal unsafe static carve.geom.Vector3* AddVec3(carve.geom.Vector3* result, carve.geom.Vector3* left, carve.geom.Vector3* right)
	{
		*(double*)result = *(double*)left + *(double*)right;
		*(double*)((nint)result + 8) = *(double*)((nint)left + 8) + *(double*)((nint)right + 8);
		*(double*)((nint)result + 16) = *(double*)((nint)left + 16) + *(double*)((nint)right + 16);
		return result;
	}

	/// <summary>
	/// Component-wise maximum of first and second. On a tie, or when a comparison involves NaN,
	/// first's component is taken.
	/// </summary>
	internal unsafe static carve.geom.Vector3* MaxVec3(carve.geom.Vector3* result, carve.geom.Vector3* first, carve.geom.Vector3* second, carve.util.max_functor op)
	{
		double* maxX = (*(double*)first < *(double*)second) ? ((double*)second) : ((double*)first);
		*(double*)result = *maxX;
		double* secondY = (double*)((nint)second + 8);
		double* firstY = (double*)((nint)first + 8);
		double* maxY = (*firstY < *secondY) ? secondY : firstY;
		*(double*)((nint)result + 8) = *maxY;
		double* secondZ = (double*)((nint)second + 16);
		double* firstZ = (double*)((nint)first + 16);
		double* maxZ = (*firstZ < *secondZ) ? secondZ : firstZ;
		*(double*)((nint)result + 16) = *maxZ;
		return result;
	}

	/// <summary>
	/// Component-wise minimum. second is taken only when it is strictly smaller, so ties and NaN
	/// comparisons keep first.
	/// </summary>
	internal unsafe static carve.geom.Vector3* MinVec3(carve.geom.Vector3* result, carve.geom.Vector3* first, carve.geom.Vector3* second, carve.util.min_functor op)
	{
		double* minX = (*(double*)second < *(double*)first) ? ((double*)second) : ((double*)first);
		*(double*)result = *minX;
		double* secondY = (double*)((nint)second + 8);
		double* firstY = (double*)((nint)first + 8);
		double* minY = (*secondY < *firstY) ? secondY : firstY;
		*(double*)((nint)result + 8) = *minY;
		double* secondZ = (double*)((nint)second + 16);
		double* firstZ = (double*)((nint)first + 16);
		double* minZ = (*secondZ < *firstZ) ? secondZ : firstZ;
		*(double*)((nint)result + 16) = *minZ;
		return result;
	}

	internal unsafe static carve.geom.Vec2* ClearVec2Slot(carve.geom.Vec2* result)
	{
		*(double*)result = 0.0;
		*(double*)((nint)result + 8) = 0.0;
		*(double*)result = 0.0;
		*(double*)((nint)result + 8) = 0.0;
		return result;
	}

	/// <summary>
	/// Each SegmentPair holds two Vec2 endpoints at offsets 0 and 16. They are unpacked and passed
	/// to the four-point overload.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool SegmentsIntersect(carve.geom.SegmentPair* l1, carve.geom.SegmentPair* l2)
	{
		return SegmentsIntersect((carve.geom.Vec2*)l1, (carve.geom.Vec2*)((nint)l1 + 16), (carve.geom.Vec2*)l2, (carve.geom.Vec2*)((nint)l2 + 16));
	}

	/// <summary>
	/// Computes left × right with the same formula and alias-tolerant ordering as CrossVec3.
	/// </summary>
	internal unsafe static carve.geom.Vector3* CrossVec3Duplicate(carve.geom.Vector3* result, carve.geom.Vector3* left, carve.geom.Vector3* right)
	{
		double x = *(double*)((nint)right + 16) * *(double*)((nint)left + 8) - *(double*)((nint)left + 16) * *(double*)((nint)right + 8);
		double y = -(*(double*)((nint)right + 16) * *(double*)left - *(double*)((nint)left + 16) * *(double*)right);
		double z = *(double*)((nint)right + 8) * *(double*)left - *(double*)right * *(double*)((nint)left + 8);
		*(double*)result = 0.0;
		*(double*)((nint)result + 8) = 0.0;
		*(double*)((nint)result + 16) = 0.0;
		*(double*)result = x;
		*(double*)((nint)result + 8) = y;
		*(double*)((nint)result + 16) = z;
		return result;
	}

	/// <summary>
	/// Same squared-length test as IsNearZeroVertexData, applied to three doubles at offset 0. It
	/// returns true when the length is at least Epsilon.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsNearZeroRawVec3(carve.geom.RawVec3* vector)
	{
		double x = *(double*)vector;
		double y = *(double*)((nint)vector + 8);
		double z = *(double*)((nint)vector + 16);
		double lengthSquared = x * x + 0.0 + y * y + z * z;
		double epsilon = Epsilon;
		return !(lengthSquared < epsilon * epsilon);
	}

	/// <summary>
	/// Stores tag 2 at offset 0 and the mesh pointer at offset 4, and returns obj.
	/// </summary>
	internal unsafe static carve.csg.IObj* InitMeshObj(carve.csg.IObj* obj, carve.mesh.MeshItem* mesh)
	{
		*(int*)obj = 2;
		*(int*)((nint)obj + 4) = (int)mesh;
		return obj;
	}

	/// <summary>
	/// Walks the singly linked list whose head and next links sit at offset 0 of each node. For
	/// each node it releases the vertex vector at offset 12 and then deletes the node. The head
	/// field of list is not changed.
	/// </summary>
	internal unsafe static void FreeFaceLoops(carve.csg.FaceLoopList* list)
	{
		carve.csg.FaceLoop* current = (carve.csg.FaceLoop*)*(int*)list;
		if (current != null)
		{
			do
			{
				carve.csg.FaceLoop* loop = current;
				// The next link is read before the node is deleted, since the node's memory cannot
				// be read afterwards.
				current = (carve.csg.FaceLoop*)*(int*)current;
				std.MeshVector* vertices = (std.MeshVector*)((nint)loop + 12);
				if (*(int*)vertices != 0)
				{
					edh((std._Container_base0*)vertices);
					delete((void*)*(int*)vertices);
				}
				*(int*)vertices = 0;
				*(int*)((nint)vertices + 4) = 0;
				*(int*)((nint)vertices + 8) = 0;
				delete((void*)loop);
			}
			while (current != null);
		}
	}

	/// <summary>
	/// Each Dispose method below hands the hash table embedded at offset 16 of its owner to the
	/// matching Clear routine.
	/// </summary>
	internal unsafe static void DisposeCoMap(std.CoMap* map)
	{
		ClearDsBuckets((boost.unordered_detail.DsTable*)((nint)map + 16));
	}

	internal unsafe static void DisposeIntersectionsMap(carve.csg.Intersections* map)
	{
		ClearDuBuckets((boost.unordered_detail.DuTable*)((nint)map + 16));
	}

	internal unsafe static void DisposeCpMap(std.CpMap* map)
	{
		ClearDuBuckets((boost.unordered_detail.DuTable*)((nint)map + 16));
	}

	internal unsafe static void DisposeLdSet(std.LdSet* set)
	{
		ClearPjBuckets((boost.unordered_detail.PjTable*)((nint)set + 16));
	}

	internal unsafe static void DisposeVertexIntersections(carve.csg.VertexIntersections* map)
	{
		ClearKiBuckets((boost.unordered_detail.KiTable*)((nint)map + 16));
	}

	internal unsafe static void DisposeFsMap(std.FsMap* map)
	{
		ClearFcBuckets((boost.unordered_detail.FcTable*)((nint)map + 16));
	}

	internal unsafe static void DisposeLaMap(std.LaMap* map)
	{
		ClearOiBuckets((boost.unordered_detail.OiTable*)((nint)map + 16));
	}

	internal unsafe static void DisposeLgMap(std.LgMap* map)
	{
		ClearOjBuckets((boost.unordered_detail.OjTable*)((nint)map + 16));
	}

	internal unsafe static void DisposeLhMap(std.LhMap* map)
	{
		ClearOkBuckets((boost.unordered_detail.OkTable*)((nint)map + 16));
	}

	internal unsafe static void DisposeLiMap(std.LiMap* map)
	{
		ClearOlBuckets((boost.unordered_detail.OlTable*)((nint)map + 16));
	}

	internal unsafe static void DisposeLjMap(std.LjMap* map)
	{
		ClearOoBuckets((boost.unordered_detail.OoTable*)((nint)map + 16));
	}

	internal unsafe static void DisposeLkMap(std.LkMap* map)
	{
		ClearOsBuckets((boost.unordered_detail.OsTable*)((nint)map + 16));
	}

	/// <summary>
	/// This set is passed whole to DestroyNfTree rather than at an offset.
	/// </summary>
	internal unsafe static void DisposeLnSet(std.LnSet* set)
	{
		DestroyNfTree((std.NfTree*)set);
	}

	internal unsafe static void DisposeLfMap(std.LfMap* map)
	{
		ClearPnBuckets((boost.unordered_detail.PnTable*)((nint)map + 16));
	}

	internal unsafe static void DisposeLeMap(std.LeMap* map)
	{
		ClearPlBuckets((boost.unordered_detail.PlTable*)((nint)map + 16));
	}

	internal unsafe static void DisposeLoopEdges(carve.csg.detail.LoopEdges* edges)
	{
		DestroyTable((boost.unordered_detail.HashTableBase3*)((nint)edges + 16));
	}

	/// <summary>
	/// Tears down three parts of the CSG object in order: the table at offset 16, the table at
	/// offset 52 and the tree at offset 72.
	/// </summary>
	internal unsafe static void DisposeCsgState(carve.csg.CSG* csg)
	{
		RehashDuTable((boost.unordered_detail.DuTable*)((nint)csg + 16));
		RehashKiTable((boost.unordered_detail.KiTable*)((nint)csg + 52));
		DestroyLtTree((std.LtTree*)((nint)csg + 72));
	}

	/// <summary>
	/// Zeroes the three pointers of a face-loop vector without freeing anything.
	/// </summary>
	internal unsafe static std.MeshVector* InitEmptyFaceLoopVector(std.MeshVector* vector)
	{
		*(int*)vector = 0;
		*(int*)((nint)vector + 4) = 0;
		*(int*)((nint)vector + 8) = 0;
		return vector;
	}

	/// <summary>
	/// Releases a face-loop vector the same way FreeFaceLoops releases each node's vertex vector,
	/// leaving it empty.
	/// </summary>
	internal unsafe static void ReleaseFaceLoopVector(std.MeshVector* vector)
	{
		if (*(int*)vector != 0)
		{
			edh((std._Container_base0*)vector);
			delete((void*)*(int*)vector);
		}
		*(int*)vector = 0;
		*(int*)((nint)vector + 4) = 0;
		*(int*)((nint)vector + 8) = 0;
	}

	/// <summary>
	/// Returns an iterator holding the face-loop vector's begin pointer.
	/// </summary>
	internal unsafe static std.FaceLoopRef* CopyBeginFaceLoop(std.MeshVector* vector, std.FaceLoopRef* result)
	{
		*(int*)result = *(int*)vector;
		return result;
	}
}
