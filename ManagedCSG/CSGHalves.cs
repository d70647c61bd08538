using System;
using System.Collections.Generic;
using System.Windows.Media.Media3D;
using static NativeCSG;

namespace ManagedCSG
{
    /// <summary>
    /// The input of a CSG operand: vertices, and faces as lists of vertex indices in
    /// counter-clockwise order seen from outside.
    /// </summary>
    public partial class CSGPolyhedronData
    {
        /// <returns>The index of the new vertex.</returns>
        public unsafe int AddVertex(Point3D point)
        {
            return polyhedron_data_add_vertex(_polyData, point.X, point.Y, point.Z);
        }

        /// <returns>The index of the new face.</returns>
        public unsafe int AddFace(params int[] vertexIndices)
        {
            fixed (int* indices = vertexIndices)
            {
                return polyhedron_data_add_face(_polyData, indices, vertexIndices.Length);
            }
        }
    }

    public partial class CSGPolyhedron
    {
        /// <summary>
        /// The polyhedron the data describes, as an operand of ManagedCSG.Compute.
        /// </summary>
        public unsafe CSGPolyhedron(CSGPolyhedronData data) : this(polyhedron_data_create_mesh(data._polyData))
        {
        }

        private unsafe List<CSGPolyFace> GetFaces()
        {
            List<CSGPolyFace> faces = new List<CSGPolyFace>();
            int count = polyhedron_face_count(_polyhedron);
            for (int i = 0; i < count; i++)
                faces.Add(new CSGPolyFace(polyhedron_face(_polyhedron, i)));
            return faces;
        }
    }

    public partial class CSGPolyFace
    {
        private unsafe List<Point3D> GetVertices()
        {
            List<Point3D> vertices = new List<Point3D>();
            double* xyz = stackalloc double[3];
            int count = GetVertexCount();
            for (int i = 0; i < count; i++)
            {
                face_vertex(_face, i, xyz);
                vertices.Add(new Point3D(xyz[0], xyz[1], xyz[2]));
            }
            return vertices;
        }

        /// <summary>
        /// The edges around the face, each from a vertex to the next.
        /// </summary>
        private List<CSGPolyEdge> GetEdges()
        {
            List<CSGPolyEdge> edges = new List<CSGPolyEdge>();
            for (int i = 0; i < _verts.Count; i++)
                edges.Add(new CSGPolyEdge { _point1 = _verts[i], _point2 = _verts[(i + 1) % _verts.Count] });
            return edges;
        }

        /// <summary>
        /// The unit normal, pointing out of the polyhedron, as a Vector3D.
        /// </summary>
        private unsafe ValueType GetNormalVector()
        {
            double* xyz = stackalloc double[3];
            face_normal(_face, xyz);
            return new Vector3D(xyz[0], xyz[1], xyz[2]);
        }
    }
}
