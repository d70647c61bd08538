// Stand-in for the native carve CSG engine that ManagedCSG (part 001) was built on, which is not
// to be had here. Boolean operations on closed polyhedra are done by CGAL's Polygon Mesh
// Processing (Debian's libcgal-dev). It exports what Managed3DPoly.cs and its other halves call,
// and lays out its mesh sets and faces so that the 32-bit reads in Managed3DPoly.cs hold on a
// 64-bit process. It never aborts: a failed operation gives an empty result.
#include <CGAL/Exact_predicates_exact_constructions_kernel.h>
#include <CGAL/Surface_mesh.h>
#include <CGAL/Polygon_mesh_processing/corefinement.h>
#include <CGAL/Polygon_mesh_processing/orientation.h>
#include <CGAL/Polygon_mesh_processing/polygon_soup_to_polygon_mesh.h>
#include <CGAL/Polygon_mesh_processing/triangulate_faces.h>
#include <cmath>
#include <cstdint>
#include <cstdlib>
#include <vector>

typedef CGAL::Exact_predicates_exact_constructions_kernel Kernel;
typedef CGAL::Surface_mesh<Kernel::Point_3> Mesh;
namespace PMP = CGAL::Polygon_mesh_processing;

// carve's MeshSet: its first two 32-bit words differ by 32 bytes per vertex (0 when empty).
struct MeshSet { int32_t first; int32_t last; Mesh* mesh; };
// carve's poly::Face: after a 32-bit tag, two 32-bit words differ by 4 bytes per vertex.
struct Face { int32_t tag; int32_t vfirst; int32_t vlast; int32_t pad; double normal[3]; std::vector<double> xyz; };
struct Polyhedron { std::vector<Face*> faces; };
// carve's input::PolyhedronData: the 40-byte block holds a pointer to this.
struct PolyhedronData { std::vector<Kernel::Point_3> points; std::vector<std::vector<std::size_t>> faces; };

static MeshSet* make_set(Mesh* mesh)
{
    MeshSet* set = new MeshSet();
    set->first = 0;
    set->last = 32 * (int32_t)mesh->number_of_vertices();
    set->mesh = mesh;
    return set;
}

extern "C" {

void* csg_new(unsigned size) __asm__("new");
void csg_delete(void* block) __asm__("delete");

void* csg_new(unsigned size) { return std::malloc(size); }

void csg_delete(void* block) { std::free(block); }

void* construct_csg(void* memory) { return memory; }

void* construct_polyhedron_data(void* memory)
{
    *(PolyhedronData**)memory = new PolyhedronData();
    return memory;
}

int polyhedron_data_add_vertex(void* data, double x, double y, double z)
{
    PolyhedronData* d = *(PolyhedronData**)data;
    d->points.push_back(Kernel::Point_3(x, y, z));
    return (int)d->points.size() - 1;
}

int polyhedron_data_add_face(void* data, const int* indices, int count)
{
    PolyhedronData* d = *(PolyhedronData**)data;
    d->faces.push_back(std::vector<std::size_t>(indices, indices + count));
    return (int)d->faces.size() - 1;
}

MeshSet* polyhedron_data_create_mesh(void* data)
{
    PolyhedronData* d = *(PolyhedronData**)data;
    Mesh* mesh = new Mesh();
    try
    {
        PMP::polygon_soup_to_polygon_mesh(d->points, d->faces, *mesh);
        PMP::triangulate_faces(*mesh);
        if (CGAL::is_closed(*mesh))
            PMP::orient_to_bound_a_volume(*mesh);
    }
    catch (...)
    {
        mesh->clear();
    }
    return make_set(mesh);
}

// op: 0 union, 1 intersection, 2 A-B, 3 B-A, 4 symmetric difference, 5 all (not served: empty).
MeshSet* csg_compute(void*, MeshSet* a, MeshSet* b, int op, int, int)
{
    Mesh* out = new Mesh();
    try
    {
        // Corefinement changes its operands, so it works on copies.
        Mesh A(*a->mesh), B(*b->mesh);
        bool ok = false;
        switch (op)
        {
        case 0: ok = PMP::corefine_and_compute_union(A, B, *out); break;
        case 1: ok = PMP::corefine_and_compute_intersection(A, B, *out); break;
        case 2: ok = PMP::corefine_and_compute_difference(A, B, *out); break;
        case 3: ok = PMP::corefine_and_compute_difference(B, A, *out); break;
        case 4:
        {
            Mesh A2(*a->mesh), B2(*b->mesh), bMinusA;
            ok = PMP::corefine_and_compute_difference(A, B, *out) && PMP::corefine_and_compute_difference(B2, A2, bMinusA);
            if (ok)
                *out += bMinusA;
            break;
        }
        }
        if (!ok)
            out->clear();
    }
    catch (...)
    {
        out->clear();
    }
    return make_set(out);
}

bool is_closed(MeshSet* set) { return CGAL::is_closed(*set->mesh); }

Polyhedron* mesh_construction_3d(MeshSet* set, int)
{
    Polyhedron* poly = new Polyhedron();
    const Mesh& mesh = *set->mesh;
    for (Mesh::Face_index f : mesh.faces())
    {
        Face* face = new Face();
        for (Mesh::Vertex_index v : CGAL::vertices_around_face(mesh.halfedge(f), mesh))
        {
            const Kernel::Point_3& p = mesh.point(v);
            face->xyz.push_back(CGAL::to_double(p.x()));
            face->xyz.push_back(CGAL::to_double(p.y()));
            face->xyz.push_back(CGAL::to_double(p.z()));
        }
        std::size_t n = face->xyz.size() / 3;
        face->tag = 0;
        face->vfirst = 0;
        face->vlast = 4 * (int32_t)n;
        // Newell's normal, scaled to unit length.
        double nx = 0, ny = 0, nz = 0;
        for (std::size_t i = 0; i < n; i++)
        {
            const double* c = &face->xyz[3 * i];
            const double* d = &face->xyz[3 * ((i + 1) % n)];
            nx += (c[1] - d[1]) * (c[2] + d[2]);
            ny += (c[2] - d[2]) * (c[0] + d[0]);
            nz += (c[0] - d[0]) * (c[1] + d[1]);
        }
        double length = std::sqrt(nx * nx + ny * ny + nz * nz);
        face->normal[0] = length > 0 ? nx / length : 0;
        face->normal[1] = length > 0 ? ny / length : 0;
        face->normal[2] = length > 0 ? nz / length : 0;
        poly->faces.push_back(face);
    }
    return poly;
}

int polyhedron_face_count(Polyhedron* poly) { return (int)poly->faces.size(); }

Face* polyhedron_face(Polyhedron* poly, int index) { return poly->faces[index]; }

void face_vertex(Face* face, int index, double* xyz)
{
    for (int k = 0; k < 3; k++)
        xyz[k] = face->xyz[3 * index + k];
}

void face_normal(Face* face, double* xyz)
{
    for (int k = 0; k < 3; k++)
        xyz[k] = face->normal[k];
}

}
