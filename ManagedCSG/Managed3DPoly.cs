/*
 * Wraps a native CSG library for managed callers, holding native pointers in internal fields. The
 * native objects are allocated with @new and then built by a native construct call, and the memory
 * is deleted if construction throws. ManagedCSG.Compute maps CSG_OP to the native operation, runs
 * csg_compute on the mesh sets of two CSGPolyhedron objects, and wraps a nonempty result in a new
 * CSGPolyhedron. That wrapper builds a native polyhedron from the mesh set and exposes its faces
 * as CSGPolyFace objects, which fill their vertices, edges and normal when constructed.
 */
using System;
using System.Collections.Generic;
using System.Runtime.ExceptionServices;
using System.Windows.Media.Media3D;
using static NativeCSG;

namespace ManagedCSG
{
    public enum CSG_OP
    {
        UNION,
        INTERSECTION,
        A_MINUS_B,
        B_MINUS_A,
        SYMMETRIC_DIFFERENCE,
        ALL
    };

    public partial class CSGPolyhedronData
    {
        internal unsafe carve.input.PolyhedronData* _polyData;

        /// <summary>
        /// Allocates raw native memory and constructs the data in place. If the allocation returns
        /// null, _polyData stays null and no construct call is made.
        /// </summary>
        public unsafe CSGPolyhedronData()
        {
            carve.input.PolyhedronData* memory = (carve.input.PolyhedronData*) @new(40u);
            // The flag is set only after the construct call returns, so the finally block frees
            // the memory only when construction threw.
            bool constructed = false;
            try {
                _polyData = memory != null ? construct_polyhedron_data(memory) : null;
                constructed = true;
            } finally {
                if (!constructed) {
                    delete((void*) memory);
                }
            }
        }
    }

    public class CSGPolyEdge
    {
        internal ValueType _point1;
        internal ValueType _point2;
        /// <summary>
        /// Native pointer that this managed edge object refers to.
        /// </summary>
        internal unsafe carve.poly.FaceBlockN* _edge;

        public ValueType Point1 
        {
          get
          {
            return _point1;
          }
        }

        public ValueType Point2 
        {
          get
          {
            return _point2;
          }
        }
    }

    public partial class CSGPolyFace
    {
        internal ValueType _nVec;
        internal List<Point3D> _verts;
        internal List<CSGPolyEdge> _edges;
        internal unsafe carve.poly.PolyFace* _face;

        public List<Point3D> Vertices
        {
            get
            {
                return _verts;
            }
        }

        public List<CSGPolyEdge> Edges
        {
            get
            {
                return _edges;
            }
        }

        public ValueType NormalVector
        {
            get
            {
                return _nVec;
            }
        }

        /// <summary>
        /// Reads two native ints starting four bytes into the face and returns their difference
        /// shifted right by two, which divides it by four.
        /// </summary>
        private unsafe int GetVertexCount()
        {
            int* vec = (int*) ((byte*) _face + 4);
            return (vec[1] - vec[0]) >> 2;
        }

        /// <summary>
        /// Keeps the native face pointer and then fills the vertex list, the edge list and the
        /// normal once, so the properties later return these stored values.
        /// </summary>
        internal unsafe CSGPolyFace(carve.poly.PolyFace* face)
        {
            _face = face;
            _verts = GetVertices();
            _edges = GetEdges();
            _nVec = GetNormalVector();
        }
    }

    public partial class CSGPolyhedron
    {
        internal unsafe carve.poly.Polyhedron* _polyhedron;
        internal unsafe carve.mesh.em* _meshSet;

        /// <summary>
        /// Stores the mesh set for the closedness check and CSG input, then builds the native
        /// polyhedron from it.
        /// </summary>
        internal unsafe CSGPolyhedron(carve.mesh.em* poly)
        {
            _meshSet = poly;
            _polyhedron = mesh_construction_3d(poly, -1);
        }

        public List<CSGPolyFace> Faces
        {
            get
            {
                // Calls GetFaces again on every access rather than returning a stored list.
                return GetFaces();
            }
        }

        public unsafe bool isClosed()
        {
            // Queries the mesh set, not the polyhedron built from it.
            return is_closed(_meshSet);
        }
    }

    public class ManagedCSG
    {
        internal unsafe carve.csg.CSG* _csgHandle;

        public unsafe ManagedCSG()
        {
            carve.csg.CSG* memory = (carve.csg.CSG*) @new(100u);
            bool constructed = false;
            try {
                _csgHandle = memory != null ? construct_csg(memory) : null;
                constructed = true;
            } finally {
                if (!constructed) {
                    delete((void*) memory);
                }
            }
        }

        /// <summary>
        /// On .NET Framework this attribute lets the catch below also handle corrupted-state
        /// exceptions such as access violations raised in native code.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        public unsafe CSGPolyhedron
        Compute(CSGPolyhedron poly1, CSGPolyhedron poly2, CSG_OP operation)
        {
            // An enum value that matches no case leaves the native default operation in place.
            carve.csg.CSG.OP op = default(carve.csg.CSG.OP);

            switch (operation) {
              case CSG_OP.UNION:
                op = carve.csg.CSG.OP.UNION;
                break;
              case CSG_OP.INTERSECTION:
                op = carve.csg.CSG.OP.INTERSECTION;
                break;
              case CSG_OP.A_MINUS_B:
                op = carve.csg.CSG.OP.A_MINUS_B;
                break;
              case CSG_OP.B_MINUS_A:
                op = carve.csg.CSG.OP.B_MINUS_A;
                break;
              case CSG_OP.SYMMETRIC_DIFFERENCE:
                op = carve.csg.CSG.OP.SYMMETRIC_DIFFERENCE;
                break;
              case CSG_OP.ALL:
                op = carve.csg.CSG.OP.ALL;
                break;
            }

            carve.mesh.em* newMeshSet;
            try {
                newMeshSet = csg_compute(_csgHandle, poly1._meshSet, poly2._meshSet,
                                         op, 0,
                                         carve.csg.CSG.CLASSIFY_TYPE.CLASSIFY_EDGE);
                
                // Takes the difference of the first two native ints of the result and shifts it
                // right by five; a result of zero means the mesh set is treated as empty.
                uint size = (uint) ((((int*) newMeshSet)[1] - ((int*) newMeshSet)[0]) >> 5);
                // Because size is unsigned, this test is true only for zero, and an empty result
                // yields null instead of a wrapper.
                if (size <= 0) {
                    return null;
                } else {
                    return new CSGPolyhedron(newMeshSet);
                }
            } catch (Exception) {
                // Any failure in the native computation is turned into a null result, the same
                // value returned for an empty result.
                return null;
            }
        }
    }
}
