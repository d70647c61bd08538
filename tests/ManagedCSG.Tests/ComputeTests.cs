/*
 * Checks CSG Compute on two axis-parallel boxes. Box builds each operand from six outward quads,
 * Compute combines the two, and Volume measures the result from its faces, so each operation can
 * be checked against the exact overlap arithmetic. A disjoint pair shows that an intersection with
 * nothing in common comes back as null.
 */
using System;
using System.Linq;
using System.Windows.Media.Media3D;
using ManagedCSG;
using Xunit;

namespace ManagedCSG.Tests
{
    public class ComputeTests
    {
        /// <summary>
        /// An axis-parallel box as six outward quads.
        /// </summary>
        private static CSGPolyhedron Box(double x0, double y0, double z0, double x1, double y1, double z1)
        {
            CSGPolyhedronData data = new CSGPolyhedronData();
            // Vertices 0-3 are the corners at z0 and 4-7 the same corners at z1, so vertex i+4
            // lies above vertex i. The faces below wind counterclockwise seen from outside; for
            // example, the bottom face 0,3,2,1 has its normal along -z.
            foreach (double z in new[] { z0, z1 })
            {
                data.AddVertex(new Point3D(x0, y0, z));
                data.AddVertex(new Point3D(x1, y0, z));
                data.AddVertex(new Point3D(x1, y1, z));
                data.AddVertex(new Point3D(x0, y1, z));
            }
            data.AddFace(0, 3, 2, 1);
            data.AddFace(4, 5, 6, 7);
            data.AddFace(0, 1, 5, 4);
            data.AddFace(1, 2, 6, 5);
            data.AddFace(2, 3, 7, 6);
            data.AddFace(3, 0, 4, 7);
            return new CSGPolyhedron(data);
        }

        /// <summary>
        /// The enclosed volume from the faces (divergence theorem over a fan of each face).
        /// </summary>
        private static double Volume(CSGPolyhedron polyhedron)
        {
            double volume = 0;
            foreach (CSGPolyFace face in polyhedron.Faces)
            {
                Vector3D a = face.Vertices[0] - new Point3D();
                // Fans each face from vertex 0 into triangles and adds each triangle's signed
                // tetrahedron volume with the origin, a·(b×c)/6. On a closed surface wound
                // outward, the parts outside the solid cancel, so the result does not depend on
                // where the origin lies.
                for (int i = 1; i + 1 < face.Vertices.Count; i++)
                    volume += Vector3D.DotProduct(a, Vector3D.CrossProduct(face.Vertices[i] - new Point3D(), face.Vertices[i + 1] - new Point3D())) / 6;
            }
            return volume;
        }

        [Theory]
        [InlineData(CSG_OP.UNION, 14.95)]
        [InlineData(CSG_OP.INTERSECTION, 1.05)]
        [InlineData(CSG_OP.A_MINUS_B, 6.95)]
        [InlineData(CSG_OP.B_MINUS_A, 6.95)]
        [InlineData(CSG_OP.SYMMETRIC_DIFFERENCE, 13.9)]
        public void OverlappingCubesGiveAClosedResultOfTheRightVolume(CSG_OP operation, double volume)
        {
            CSGPolyhedron a = Box(0, 0, 0, 2, 2, 2);
            // A and B are 8 each, and their overlap is 1 × 1.5 × 0.7 = 1.05. So the union is 16 −
            // 1.05 = 14.95, each difference is 8 − 1.05 = 6.95, and the symmetric difference is
            // 13.9.
            CSGPolyhedron b = Box(1, 0.5, 1.3, 3, 2.5, 3.3);
            CSGPolyhedron result = new ManagedCSG().Compute(a, b, operation);
            Assert.True(result.isClosed());
            Assert.Equal(volume, Volume(result), 6);
            CSGPolyFace face = result.Faces[0];
            Assert.Equal(face.Vertices.Count, face.Edges.Count);
            // Edge i runs from vertex i to vertex i+1, so the first edge ends at the second
            // vertex.
            Assert.Equal(face.Vertices[1], (Point3D)face.Edges[0].Point2);
            Assert.Equal(1, ((Vector3D)face.NormalVector).Length, 9);
            // The operands are left as they were.
            Assert.Equal(8, Volume(a), 9);
        }

        [Fact]
        public void DisjointCubesHaveNoIntersection()
        {
            Assert.Null(new ManagedCSG().Compute(Box(0, 0, 0, 1, 1, 1), Box(2, 2, 2, 3, 3, 3), CSG_OP.INTERSECTION));
        }
    }
}
